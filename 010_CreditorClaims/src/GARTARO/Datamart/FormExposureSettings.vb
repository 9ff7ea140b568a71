' The caller sets Settings, ProcedureName and CountOfSelectedObjects before showing the form, and
' OnLoad copies them into the controls. After OK, the caller reads IsSelectedAllObjects and passes
' a recipients object to DataSave, which fills it from the control.
Namespace gartaro.datamart
''' <summary>
''' Before objects go to the data service: which objects (the selected ones or all of the list) and
''' who may see them (the organisers of Settings). DataSave gives the recipients chosen.
''' </summary>
Public Class FormExposureSettings
    Inherits Form

    Private ReadOnly ProcedureLabel As New Label With {.AutoSize = True, .Dock = DockStyle.Top, .Padding = New Padding(8)}
    ''' <summary>
    ''' "Selected objects" is the default scope, so leaving the radios untouched gives
    ''' IsSelectedAllObjects False.
    ''' </summary>
    Private ReadOnly SelectedRadio As New RadioButton With {.AutoSize = True, .Dock = DockStyle.Top, .Checked = True}
    Private ReadOnly AllRadio As New RadioButton With {.Text = "Все объекты списка", .AutoSize = True, .Dock = DockStyle.Top}
    Private ReadOnly Recipients As New UCExposureRecipients With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Подготовка к торгам"
        Size = New Size(520, 420)
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Dim okButton As New Button With {.Text = "Передать", .DialogResult = DialogResult.OK}
        Global.CreditorClaims.DialogLayout.AddButtons(Me, okButton, Recipients, AllRadio, SelectedRadio, ProcedureLabel)
    End Sub

    ''' <summary>
    ''' The value passes straight through to the recipients control; it must be set before the form
    ''' loads, because OnLoad builds the organiser list from it.
    ''' </summary>
    Public Property Settings As Exposure_settings
        Get
            Return Recipients.Settings
        End Get
        Set(ByVal value As Exposure_settings)
            Recipients.Settings = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in OnLoad, so a change made after the form is shown is not displayed.
    ''' </summary>
    Public Property ProcedureName As String

    Public Property CountOfSelectedObjects As Integer

    Public ReadOnly Property IsSelectedAllObjects As Boolean
        Get
            Return AllRadio.Checked
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ProcedureLabel.Text = ProcedureName
        ' For example, a count of 3 gives "Выбранные объекты (3)".
        SelectedRadio.Text = String.Format("Выбранные объекты ({0})", CountOfSelectedObjects)
        ' Every showing starts with "all users" ticked and no organiser checked; no earlier choice
        ' is restored.
        Recipients.DataLoad(New ExposureRecipients With {.ToAll = True})
    End Sub

    Public Sub DataSave(ByVal recipients As ExposureRecipients)
        Me.Recipients.DataSave(recipients)
    End Sub
End Class
End Namespace
