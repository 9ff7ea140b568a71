' Runs a two-step wizard that imports a procedure from an XML export file. On load the user picks
' a file. SectionInExportFile then scans it and disables the section checkboxes whose elements
' carry a marker namespace, and IsCheckBoxNotes disables the notes option when no section is left
' checked. The manager is either fixed from the constructor or chosen through the lookup, and this
' choice gates the Next button. Next shows the progress panel and builds an ImportProcedure from
' the path, the manager and the checkbox states; the import runs only when the file's version
' equals the one passed to the constructor. Its Change events drive the progress bar, and closing
' the form before completion cancels the import and deletes its data.
Imports Microsoft.Office.Interop
Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports System.ComponentModel
Imports GALRIRIX.Common.Sys
Imports log4net
Imports GALRIRIX.GARTARO.Data
Imports System.Xml

Namespace GALRIRIX.GARTARO.Interop
Public Class FormImportProcedure

    ''' <summary>
    ''' Compared by plain string equality with ImportGARTAROVersion of the chosen file in
    ''' btnNext_Click; the import runs only when they match.
    ''' </summary>
    Private _version As String
    ''' <summary>
    ''' Decides how the manager is set: for "Лайт" or "Про" the name from the constructor is shown
    ''' and the lookup link is blanked; for "Упр" a lookup selection sets manager_id.
    ''' </summary>
    Private _pack As String
    ''' <summary>
    ''' Stored from the constructor but not read anywhere in this class.
    ''' </summary>
    Private deptor_id As Guid
    ''' <summary>
    ''' Starts with the constructor value, is replaced in SelectManager for the "Упр" pack, and is
    ''' passed to the ImportProcedure constructor.
    ''' </summary>
    Private manager_id As Guid
    Private manaager_Name As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until Next is pressed; ProgresBar_Change and FormClosing both test it before
    ''' using it.
    ''' </summary>
    Public ImportProcedure As ImportProcedure = Nothing 'объявление класса
    Private _error As System.Exception = Nothing 'ошибка в классе
    ''' <summary>
    ''' Index into m_StepPanels and m_StepSubDescs: 0 is the checkbox panel, 1 the progress panel.
    ''' </summary>
    Protected m_CurrentStep As Integer = 0 'шаги в отображении
    Protected m_StepPanels As New ArrayList
    Protected m_StepSubDescs() As String = {"", "Сейчас идет загрузка данных по выбранной процедуре.", ""}
    Private LogImport As ILog = LogManager.GetLogger(GetType(FormImportProcedure))

    Public Sub New()
        MyBase.New()
        'Этот вызов обязателен для конструктора форм Windows Forms.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal productRelease As String, ByVal deptorID As Guid, ByVal managerID As Guid, ByVal version As String, ByVal nameManager As String)
        MyBase.New()

        'Этот вызов обязателен для конструктора форм Windows Forms.
        InitializeComponent()
        '
        _version = version
        _pack = productRelease
        deptor_id = deptorID
        manager_id = managerID
        manaager_Name = nameManager

        ' Left unchecked here and not touched by select-all or by the file scan, so properties are
        ' imported only if the user ticks this box.
        CheckBoxProperties.Checked() = False

    End Sub

    ''' <summary>
    ''' If the file dialog is cancelled, the form closes before any panel is set up.
    ''' </summary>
    Private Sub FormImportProcedure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If OpenDialog.ShowDialog(Me) = DialogResult.OK Then
            TextBoxPath.Text = OpenDialog.FileName

            ' The scan must come first, because IsCheckBoxNotes reads checked states that the scan
            ' may clear.
            SectionInExportFile(TextBoxPath.Text)
            IsCheckBoxNotes()

            If _pack = "Лайт" OrElse _pack = "Про" Then
                Me.linkChooseManager.lnkOpen.Text() = String.Empty
                Me.linkChooseManager.lnkOpen.Enabled = False
                Me.linkChooseManager.txtText.Text = manaager_Name
            Else
                ' For any other pack value Next stays disabled and the field shows the bad-value
                ' colour until SelectManager accepts a row.
                Me.linkChooseManager.txtText.BackColor = GALRIRIX.GARTARO.Common.Validation.ValidationContext.GetBadValueColor
                Me.btnNext.Enabled = False
            End If

            Me.linkChooseManager.Init(New LookupSettings("Выбор АУ", New LookupFilter() {LFilters.Managers}, TypeLookup.Lookup), True)

            ' The order of adding fixes the step index: 0 is the options panel, 1 the progress
            ' panel. ArrayList items are Object, hence the CType casts below.
            m_StepPanels.Add(Me.pnlWithCheckBox)

            m_StepPanels.Add(Me.pnlWithProgressbar)

            Dim p As Panel
            For Each p In m_StepPanels
                p.Visible = False
                p.Enabled = False
            Next
            p = CType(m_StepPanels(0), Panel)
            p.Visible = True
            p.Enabled = True
            p = Nothing

            m_CurrentStep = 0
        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Back and Next are disabled so the file can't change and a second import can't start. Because
    ''' m_CurrentStep is set to 1 just before the Select Case, only the step 1 branch ever runs.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        btnBack.Enabled = False
        Me.btnNext.Enabled = False
        Dim p As Panel
        For Each p In m_StepPanels
            p.Visible = False
            p.Enabled = False
        Next
        p = CType(m_StepPanels(1), Panel)
        p.Visible = True
        p.Enabled = True
        p = Nothing
        m_CurrentStep = 1

        lblStepDesc.Text = "Импорт процедуры"
        lblSubStepDesc.Text = m_StepSubDescs(1)

        Try
            Select Case m_CurrentStep
                Case 0
                    ' Выбор процедуры
                Case 1
                    Me.ImportProcedure = New ImportProcedure(manager_id, Me.TextBoxPath.Text, CheckBoxProperties.Checked, CheckBoxNote.Checked, checkBoxCurrentRequest.Checked, Me.checkBoxRegistryCreditor.Checked, Me.checkBoxFinAnaliz.Checked, Me.checkBoxMassa.Checked, Me.checkBoxIncome.Checked)

                    ' The handler is attached before Import is called, so the Change events it
                    ' raises reach the progress bar.
                    AddHandler ImportProcedure.ProcArgs.Change, AddressOf ProgresBar_Change
                    ' The version is read from the file again. On a mismatch the form closes
                    ' without importing, and ImportProcedure is already set at that point, so
                    ' FormClosing goes on to call ImportCancel and DeleteImportData.
                    If _version = ImportProcedure.ImportGARTAROVersion(TextBoxPath.Text) Then
                        ImportProcedure.Import()
                    Else
                        Me.Close()
                        GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Версия импортируемой базы не совпадает с текущей версией программы")
                    End If

            End Select
        Catch ex As Exception
            ' Errors are logged and shown; the form stays on the progress panel with Back and Next
            ' still disabled.
            LogImport.Error(ex.Message, ex)
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only enabled boxes are touched, so sections the scan marked as not exported stay unchecked.
    ''' CheckBoxProperties is not part of this group.
    ''' </summary>
    Private Sub CheckBoxSelectAll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSelectAll.LinkClicked
        If checkBoxCurrentRequest.Enabled Then
            checkBoxCurrentRequest.Checked = True
        End If
        If checkBoxFinAnaliz.Enabled Then
            checkBoxFinAnaliz.Checked = True
        End If
        If checkBoxIncome.Enabled Then
            checkBoxIncome.Checked = True
        End If
        If checkBoxMassa.Enabled Then
            checkBoxMassa.Checked = True
        End If
        If checkBoxRegistryCreditor.Enabled Then
            checkBoxRegistryCreditor.Checked = True
        End If
        If checkBoxNote.Enabled Then
            checkBoxNote.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Disabled boxes keep their state, which the scan has already set to unchecked.
    ''' </summary>
    Private Sub CheckBoxUnSelectAll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkUnselectAll.LinkClicked
        If checkBoxCurrentRequest.Enabled Then
            checkBoxCurrentRequest.Checked = False
        End If
        If checkBoxFinAnaliz.Enabled Then
            checkBoxFinAnaliz.Checked = False
        End If
        If checkBoxIncome.Enabled Then
            checkBoxIncome.Checked = False
        End If
        If checkBoxMassa.Enabled Then
            checkBoxMassa.Checked = False
        End If
        If checkBoxRegistryCreditor.Enabled Then
            checkBoxRegistryCreditor.Checked = False
        End If
        If checkBoxNote.Enabled Then
            checkBoxNote.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Acts only for the "Упр" pack. The cast relies on the lookup being initialised with the
    ''' Managers filter. A valid pick clears the bad-value colour and enables Next.
    ''' </summary>
    Private Sub SelectManager(ByVal sender As UIBase.UCObjectPicker, ByVal row As System.Data.DataRow) Handles linkChooseManager.Selected
        If _pack = "Упр" Then
            Dim r = CType(row, ManagerDS.ManagerRow)
            Me.linkChooseManager.txtText.Text = StringUtils.FullName(r.firstname, r.middlename, r.lastname)
            Me.linkChooseManager.txtText.BackColor = Color.White
            btnNext.Enabled = True
            manager_id = r.manager_id
        End If
    End Sub

    ''' <summary>
    ''' The Back button picks another file; the FileOk handler updates the path and the section
    ''' checkboxes are then set again for the new file.
    ''' </summary>
    Private Sub CheckedChangedSelectfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If OpenDialog.ShowDialog() = DialogResult.OK Then
            ' The scan only ever disables boxes, so all of them are re-enabled first; otherwise a
            ' box disabled for the previous file would stay disabled. Checked states are not
            ' restored here.
            checkBoxCurrentRequest.Enabled = True
            checkBoxRegistryCreditor.Enabled = True
            checkBoxIncome.Enabled = True
            checkBoxFinAnaliz.Enabled = True
            checkBoxMassa.Enabled = True
            checkBoxNote.Enabled = True
            SectionInExportFile(TextBoxPath.Text)
            IsCheckBoxNotes()
        End If
    End Sub


    Private Sub OpenDialog_CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenDialog.FileOk
        ' FileOk fires before ShowDialog returns, so TextBoxPath already holds the new path when
        ' the caller scans it.
        TextBoxPath.Text = OpenDialog.FileName
    End Sub

    ''' <summary>
    ''' Walks the whole file. For each start element named CreditorCurRegistry, CreditorRegistry,
    ''' AccountTransaction, Finanaliz or ItemList whose namespace URI equals the marker text, it
    ''' unchecks and disables the current-request, registry, income, fin-analysis or mass box
    ''' respectively. It never enables a box and leaves the notes box alone. Read errors propagate
    ''' to the caller.
    ''' </summary>
    Public Sub SectionInExportFile(ByVal fileName As String)

        Dim obj As XmlReader
        ' Fragment conformance lets the reader accept a file with more than one top-level element.
        Dim rs As New XmlReaderSettings With {.ConformanceLevel = ConformanceLevel.Fragment}
        obj = XmlReader.Create(fileName, rs)

        Try
        While obj.Read
            Select Case obj.NodeType
                Case XmlNodeType.Element
                    If obj.IsStartElement("CreditorCurRegistry") Then
                        If obj.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxCurrentRequest.Enabled = False
                            checkBoxCurrentRequest.Checked = False
                        End If
                    End If

                    If obj.IsStartElement("CreditorRegistry") Then
                        If obj.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxRegistryCreditor.Enabled = False
                            checkBoxRegistryCreditor.Checked = False
                        End If
                    End If

                    If obj.IsStartElement("AccountTransaction") Then
                        If obj.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxIncome.Checked = False
                            checkBoxIncome.Enabled = False
                        End If
                    End If

                    If obj.IsStartElement("Finanaliz") Then
                        If obj.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxFinAnaliz.Checked = False
                            checkBoxFinAnaliz.Enabled = False
                        End If
                    End If

                    If obj.IsStartElement("ItemList") Then
                        If obj.NamespaceURI = "Раздел не экспортировался" Then
                            checkBoxMassa.Checked = False
                            checkBoxMassa.Enabled = False
                        End If
                    End If

            End Select
        End While
        Finally
            ' Closes the reader even if parsing throws partway through.
            obj.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The empty branches do nothing. The notes box is unchecked and disabled only when all five
    ''' section boxes are unchecked, for example when the scan disabled every section. This method
    ''' never re-enables it; only the Back handler does.
    ''' </summary>
    Public Sub IsCheckBoxNotes()
        If checkBoxIncome.Checked Then

        ElseIf checkBoxCurrentRequest.Checked Then

        ElseIf checkBoxFinAnaliz.Checked Then

        ElseIf checkBoxMassa.Checked Then

        ElseIf checkBoxRegistryCreditor.Checked Then
        Else
            checkBoxNote.Checked = False
            checkBoxNote.Enabled = False
        End If

    End Sub

    Private Sub FormImportProcedure_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing


        ' Cancelling happens only while an import object exists and the button text is not
        ' "Закрыть". ProgresBar_Change sets that text on completion, so closing after a finished
        ' import keeps the data.
        If Not Me.ImportProcedure Is Nothing Then
            If btnCancel.Text() <> "Закрыть" Then 'при остановки в ходе импорта
                Try
                    ImportProcedure.ImportCancel() 'разрываем соединение
                    ImportProcedure.DeleteImportData() 'высвобождаем все используемые ресурсы
                    Me.ImportProcedure = Nothing 'класс не пренадлежит ни кому
                Catch ex As Exception
                    LogImport.Error(ex.Message, ex)
                    GALRIRIX.GARTARO.Common.Alert.Warning(Me, ex.Message)
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Each event adds the larger of Position and Count to the bar, capped at Maximum. For example,
    ''' with Value 40, Maximum 100, Position 5 and Count 10, Position is raised to 10 and Value
    ''' becomes 50.
    ''' </summary>
    Private Sub ProgresBar_Change(ByVal sender As Object, ByVal e As ThreadProcEventArgs)

        If Not Me.ImportProcedure Is Nothing Then

            If e.Position < e.Count Then
                e.Position = e.Count
            End If

            If ProgressBar.Value < ProgressBar.Maximum Then
                ProgressBar.Value = Math.Min(ProgressBar.Value + e.Position, ProgressBar.Maximum)
            End If

            Select Case e.State

                ' On completion the bar is filled and the cancel button becomes "Закрыть", which
                ' tells FormClosing not to cancel or delete the import.
                Case State.Complete

                    If ProgressBar.Value < ProgressBar.Maximum Then
                        ProgressBar.Value = ProgressBar.Maximum
                    End If
                    Me.lblInfo.Text() = "Импорт успешно завершен"
                    Me.btnCancel.Text() = "Закрыть"
                    btnCancel.Enabled = True
                    btnNext.Enabled = False
            End Select

        End If
    End Sub

End Class
End Namespace
