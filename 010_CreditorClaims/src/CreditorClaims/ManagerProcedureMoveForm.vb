' Shows an HTML page in the form's browser control so the user can choose a target procedure for
' moving the given manager procedure. Both constructors fix the source procedure row and load the
' candidate list for its manager, debtor and procedure type before the page starts. The Load
' handler exposes the form to page script and navigates. The page then pulls the candidates with
' GetContentForForm and ends the dialog through OkButton or CloseButton. After the dialog returns,
' callers read the choice from MoveProcedureData.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.ManagerProcedureDS
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
''' <summary>
''' COM visibility is required because the form itself is assigned as the browser's
''' ObjectForScripting, so page script calls these public members directly.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ManagerProcedureMoveForm
    Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure)

    Private ReadOnly _procedure As ManagerProcedureRow
    Private ReadOnly _proceduresForMove As List(Of ItemList)
    Private _moveProcedureData As ManProcMoveProcedure
    ''' <summary>
    ''' Only OkButton sets this, through the private setter, so it stays Nothing when the dialog is
    ''' cancelled.
    ''' </summary>
    Public Property MoveProcedureData As ManProcMoveProcedure Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).MoveProcedureData
        Private Set(value As ManProcMoveProcedure)
            _moveProcedureData = value
        End Set
        Get
            Return _moveProcedureData
        End Get
    End Property

    Public Sub New(managerProcedureId As Guid)
        InitializeComponent()
        ' Takes the first row of the lookup, so the id must match an existing procedure or
        ' indexing fails.
        _procedure = BO.ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure(0)
        ' Candidates are limited to the same manager and debtor, using the current procedure's
        ' procedure_id.
        _proceduresForMove = BO.ManagerProcedureBO.GetProceduresForMove(_procedure.manager_id, _procedure.deptor_id, _procedure.procedure_id)
    End Sub

    Public Sub New(managerProcedure As ManagerProcedureRow)
        InitializeComponent()
        _procedure = managerProcedure
        _proceduresForMove = BO.ManagerProcedureBO.GetProceduresForMove(_procedure.manager_id, _procedure.deptor_id, _procedure.procedure_id)
    End Sub

    Public Function GetContentForForm() As String Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).GetContentForForm
        Return JsonConvert.SerializeObject(_proceduresForMove)
    End Function

    Public Sub OkButton() Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).OkButton
        ' The page returns its selection as a JSON string, which is deserialized here.
        ' DialogResult is set to OK before Close so the caller sees the dialog as accepted.
        Dim content = wbMoveProcedure.InvokeScript("return window.getContentFromForm();")
        MoveProcedureData = JsonConvert.DeserializeObject(Of ManProcMoveProcedure)(CStr(content))
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Sub CloseButton() Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).CloseButton
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FormMoveProcedure_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The scripting object is assigned before Navigate so the page can call back into the form
        ' as soon as it loads.
        wbMoveProcedure.ObjectForScripting = Me
        wbMoveProcedure.Navigate(PathHelper.ManagerProcedureMove)
    End Sub
End Class
End Namespace
