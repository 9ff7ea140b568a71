' Loads a procedure's controlling-person claims from a JSON column once in Init, shows them in a
' WPF list box, and writes the whole list back after each add, edit or delete. Init must run
' before the buttons do anything, because it stores the procedure id and the bridge that every
' handler uses. The in-memory m_subsidiaries list is what the list box binds to and what
' SaveSubsidiaries serialises. For an existing record, the same object is saved back as the dialog
' left it.
Imports WpfControls = System.Windows.Controls
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GARTARO.Data.CS.Subsidiary.Models

Namespace GARTARO.Data.CS.Subsidiary
''' <summary>
''' The procedure card's subsidiary liability tab (WPF, hosted in an ElementHost): the claims
''' against controlling persons, kept as a JSON list of SubsidiaryInfo in ManagerProcedure.subsidiary.
''' SubsidiaryFormOpenning is raised before a record's dialog opens, ContentUpdated after the list
''' is saved. Without a procedure (a card being created) the commands do nothing.
''' </summary>
Public Class UCSubsidiaryTabPage
    Inherits WpfControls.UserControl

    Public Event ContentUpdated()
    Public Event SubsidiaryFormOpenning()

    ''' <summary>
    ''' DisplayMemberPath names the SubsidiaryInfo property whose value becomes each row's text.
    ''' </summary>
    Private ReadOnly lstSubsidiaries As New WpfControls.ListBox() With {.DisplayMemberPath = "КонтролирующееЛицо"}
    Private m_manProcId As Guid
    Private m_bridge As ISubsidiaryBridge
    Private m_subsidiaries As New List(Of SubsidiaryInfo)

    Public Sub New()
        Dim buttons As New WpfControls.StackPanel() With {.Orientation = WpfControls.Orientation.Horizontal}
        ' A fresh record is passed with isNew True, so it joins the list only when the dialog is
        ' confirmed.
        AddButton(buttons, "Добавить", Sub() EditSubsidiary(New SubsidiaryInfo(), True))
        ' With no selection, TryCast gives Nothing and EditSubsidiary returns at once.
        AddButton(buttons, "Изменить", Sub() EditSubsidiary(TryCast(lstSubsidiaries.SelectedItem, SubsidiaryInfo), False))
        AddButton(buttons, "Удалить", AddressOf DeleteSubsidiary)
        ' Before Init, m_manProcId is Guid.Empty and m_bridge is Nothing, so this check also keeps
        ' the bridge from being called unset.
        AddButton(buttons, "Исковое заявление", Sub() If m_manProcId <> Guid.Empty Then m_bridge.OpenDocumentForm(m_manProcId, Form.ActiveForm))
        AddButton(buttons, "Запросы", Sub() If m_manProcId <> Guid.Empty Then m_bridge.OpenPacketRequest(m_manProcId, Form.ActiveForm))
        WpfControls.DockPanel.SetDock(buttons, WpfControls.Dock.Top)
        Dim panel As New WpfControls.DockPanel()
        panel.Children.Add(buttons)
        panel.Children.Add(lstSubsidiaries)
        Content = panel
    End Sub

    ''' <summary>The connection is the data layer's own, which the business objects share.</summary>
    Public Sub Init(ByVal connection As System.Data.Common.DbConnection, ByVal manProcId As Guid, ByVal bridge As ISubsidiaryBridge)
        m_manProcId = manProcId
        m_bridge = bridge
        ' The list is reset so that calling Init again for another procedure, or for none, drops
        ' the earlier records.
        m_subsidiaries = New List(Of SubsidiaryInfo)
        If manProcId <> Guid.Empty Then
            Dim ds = ManagerProcedureBO.GetByManProcId(manProcId)
            If ds.ManagerProcedure.Count > 0 AndAlso Not ds.ManagerProcedure(0).IssubsidiaryNull Then
                m_subsidiaries = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of SubsidiaryInfo))(ds.ManagerProcedure(0).subsidiary)
            End If
        End If
        ShowSubsidiaries()
    End Sub

    Private Sub AddButton(ByVal panel As WpfControls.StackPanel, ByVal text As String, ByVal action As Action)
        Dim btn As New WpfControls.Button() With {.Content = text, .Margin = New System.Windows.Thickness(2)}
        AddHandler btn.Click, Sub() action()
        panel.Children.Add(btn)
    End Sub

    Private Sub EditSubsidiary(ByVal subsidiary As SubsidiaryInfo, ByVal isNew As Boolean)
        ' This also covers Init never having run, since the id then defaults to Guid.Empty.
        If subsidiary Is Nothing OrElse m_manProcId = Guid.Empty Then Return
        RaiseEvent SubsidiaryFormOpenning()
        ' The declaration date is asked for before every record dialog, both new and existing.
        m_bridge.SetProcedureDeclarationDateByDialog(m_manProcId, Form.ActiveForm)
        ' A Nothing result ends the edit with nothing saved, and a new record is discarded.
        If m_bridge.OpenOldSubsidiaryForm(m_manProcId, subsidiary, Form.ActiveForm) Is Nothing Then Return
        If isNew Then m_subsidiaries.Add(subsidiary)
        SaveSubsidiaries()
    End Sub

    Private Sub DeleteSubsidiary()
        Dim subsidiary = TryCast(lstSubsidiaries.SelectedItem, SubsidiaryInfo)
        If subsidiary Is Nothing OrElse Not Global.GALRIRIX.GARTARO.Common.Alert.YesNo(Form.ActiveForm, "Удалить запись?") Then Return
        m_subsidiaries.Remove(subsidiary)
        SaveSubsidiaries()
    End Sub

    Private Sub SaveSubsidiaries()
        ManagerProcedureBO.UpdateSubsidiaryByManProcId(Newtonsoft.Json.JsonConvert.SerializeObject(m_subsidiaries), m_manProcId)
        ShowSubsidiaries()
        RaiseEvent ContentUpdated()
    End Sub

    Private Sub ShowSubsidiaries()
        ' List(Of T) raises no change notifications, so ItemsSource is cleared and set again to
        ' make the list box re-read the same list.
        lstSubsidiaries.ItemsSource = Nothing
        lstSubsidiaries.ItemsSource = m_subsidiaries
    End Sub
End Class
End Namespace
