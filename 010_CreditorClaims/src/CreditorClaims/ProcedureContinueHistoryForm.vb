' Hosts an HTML editor for a procedure's history of continuations and keeps the edited entries as
' JSON-serializable objects. The constructor parses the incoming JSON and works out the current
' continue date. The page loads the entries through GetContent and opens a native dialog for each
' add or edit. It writes the whole list back through SetContent, which recomputes the date and
' sets a saved flag. If the form closes before that flag is set, the closing handler asks the page
' to save first, so the saved state depends on SetContent running.
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Browsers

Namespace CreditorClaims
''' <summary>
''' COM visibility is required because the form is the browser's ObjectForScripting, which lets page
''' script call its public members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureContinueHistoryForm
    Implements IManagerProcedureContinueHistory

    Private Shared _log As ILog = LogManager.GetLogger(GetType(ProcedureContinueHistoryForm))
    Private _continueInfos As IEnumerable(Of ProcedureContinueInfo)
    Private _continueDate As Date?
    ''' <summary>
    ''' Set only by SetContent. FormClosing reads it to decide whether the page still has to be
    ''' asked to save.
    ''' </summary>
    Private _contentSaved As Boolean = False

    Public ReadOnly Property ProcedureContinueDatesJson As String Implements IManagerProcedureContinueHistory.ProcedureContinueDatesJson
        Get
            Return JsonConvert.SerializeObject(_continueInfos)
        End Get
    End Property

    Public ReadOnly Property ProcedureContinueDate As Date? Implements IManagerProcedureContinueHistory.ProcedureContinueDate
        Get
            Return _continueDate
        End Get
    End Property

    ''' <summary>
    ''' A null argument, malformed JSON, a cast failure, or the literal JSON null all leave an empty
    ''' list. Later code can therefore enumerate _continueInfos without a null check.
    ''' </summary>
    Public Sub New(continueDatesJson As String)
        InitializeComponent()
        If continueDatesJson IsNot Nothing Then
            Try
                _continueInfos = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(continueDatesJson)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is JsonException
                _continueInfos = New List(Of ProcedureContinueInfo)
            End Try
            If _continueInfos Is Nothing Then
                _continueInfos = New List(Of ProcedureContinueInfo)
            End If
        Else
            _continueInfos = New List(Of ProcedureContinueInfo)
        End If
        _continueDate = GetCurrentProcedureContinueDate()
    End Sub

    ''' <summary>
    ''' Puts entries without a court document date first, in their original order, followed by dated
    ''' entries from newest to oldest, and returns the first one's continue date. For example, with
    ''' entries dated 1 and 3 and one undated entry, the undated entry wins. If all entries are
    ''' dated, the one dated 3 wins. An empty list gives Nothing.
    ''' </summary>
    Private Function GetCurrentProcedureContinueDate() As Date?
        Return _continueInfos.Where(Function(info As ProcedureContinueInfo)
                                        Return Not info.CourtDocDate.HasValue
                                    End Function).Concat(_continueInfos.Where(Function(info As ProcedureContinueInfo)
                                                                                  Return info.CourtDocDate.HasValue
                                                                              End Function).OrderByDescending(Function(info As ProcedureContinueInfo)
                                                                                                                  Return info.CourtDocDate
                                                                                                              End Function)).FirstOrDefault()?.ProcedureContinueDate
    End Function

    Private Sub LoadContent()
        WebBrowser.ObjectForScripting = Me
        WebBrowser.Navigate(PathHelper.ProcedureContinueHistory)
    End Sub

    Public Function GetContent() As String Implements IManagerProcedureContinueHistory.GetContent
        Return JsonConvert.SerializeObject(_continueInfos)
    End Function

    Public Sub CloseForm() Implements IManagerProcedureContinueHistory.CloseForm
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Opens the dialog on a blank entry and returns it as JSON on OK. On cancel it returns
    ''' Nothing, and the page gets no new entry.
    ''' </summary>
    Public Function AddProcedureContinueDate() As String Implements IManagerProcedureContinueHistory.AddProcedureContinueDate
        Using formAddProcedureContinueDate As New ProcedureContinueInfoDialog(New ProcedureContinueInfo)
            If formAddProcedureContinueDate.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(formAddProcedureContinueDate.CurrentProcedureContinueInfo)
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' The page passes the entry it is editing as JSON. The dialog works on the deserialized copy,
    ''' and the edited copy is returned as JSON only on OK.
    ''' </summary>
    Public Function EditProcedureContinueDate(continueInfoJson As String) As String Implements IManagerProcedureContinueHistory.EditProcedureContinueDate
        Dim continueInfo As ProcedureContinueInfo = JsonConvert.DeserializeObject(Of ProcedureContinueInfo)(continueInfoJson)
        Dim form As New ProcedureContinueInfoDialog(continueInfo)
        Using form
            If form.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(form.CurrentProcedureContinueInfo)
            End If
        End Using
        Return Nothing
    End Function

    Public Function ShowConfirmItemDelete() As Boolean Implements IManagerProcedureContinueHistory.ShowConfirmItemDelete
        Return Alert.YesNo(Me, "Вы уверены что хотите удалить запись?")
    End Function

    ''' <summary>
    ''' Replaces the whole list with the page's JSON and recomputes the current date. Only
    ''' InvalidCastException is caught here; in that case the user is warned and the previous list
    ''' and date remain.
    ''' </summary>
    Public Sub SetContent(content As String) Implements IManagerProcedureContinueHistory.SetContent
        Try
            _continueInfos = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(content)
            _continueDate = GetCurrentProcedureContinueDate()
        Catch ex As InvalidCastException
            _log.Error("Ошибка при десериализации данных о продлении процедуры", ex)
            Alert.Warning(Me, "Произошла ошибка при попытке сохранить данные формы, попробуйте повторить операцию.")
        End Try
        ' The flag is set even after a caught cast failure, so closing does not ask the page to
        ' save a second time.
        _contentSaved = True
    End Sub

    ''' <summary>
    ''' Tries the system default handler for the instruction URL first and falls back to Internet
    ''' Explorer. The user sees a warning only when both attempts fail.
    ''' </summary>
    Public Sub OpenInstruction() Implements IManagerProcedureContinueHistory.OpenInstruction
        Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.ManagerProcedureContinueInfoHistory)
        Try
            Process.Start(url)
            Return
        Catch ex As Exception
            _log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере по умолчанию")
        End Try
        Try
            Process.Start("iexplore.exe", url)
        Catch ex As Exception
            _log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
            Alert.Warning(Me, "Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
        End Try
    End Sub

    ''' <summary>
    ''' When the page has not saved yet, the close asks its script to save, which lets edits survive
    ''' closing by the window button or Esc.
    ''' </summary>
    Private Sub FormProcedureContinueHistory_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Not _contentSaved Then
            WebBrowser.InvokeScript("window.externalObj.saveAndClose();")
        End If
    End Sub

    ''' <summary>
    ''' Plain Esc, with no modifier keys held, closes the form and so goes through the save-on-close
    ''' path. Other keys, and Esc with a modifier, get the default dialog handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Dim handled As Boolean
        If Control.ModifierKeys = Keys.None AndAlso keyData = Keys.Escape Then
            Close()
            handled = True
        Else
            handled = MyBase.ProcessDialogKey(keyData)
        End If
        Return handled
    End Function

    Private Sub FormProcedureContinueHistory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadContent()
    End Sub
End Class
End Namespace
