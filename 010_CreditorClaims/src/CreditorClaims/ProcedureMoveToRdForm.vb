' Runs a browser-based dialog for moving a manager procedure from RI to RD. The caller supplies
' the procedure id and the candidate list, and the embedded page reads that list through
' GetContentForForm. The page can show the move conditions warning or open the instruction. On OK,
' a statistic is sent and the page's selection is stored in MoveProcedureData. OK and Cancel only
' set DialogResult, which ends a modally shown form.
Imports Interop.Datamart
Imports System.Text
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
''' <summary>
''' Page script calls the public members of this form, so it must be COM-visible.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureMoveToRdForm
    Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase
    Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure)
    Implements IManagerProcedureMoveToRDExternal

    Private _procedures As List(Of ItemList)
    Private _managerProcedureId As Guid
    Private Shared _log As ILog = LogManager.GetLogger(GetType(ProcedureMoveToRdForm))
    Private _moveProcedureData As ManProcMoveProcedure
    ''' <summary>
    ''' Unlike the plain move form, this setter is public. OkButton fills it from the page, and it
    ''' stays Nothing on cancel.
    ''' </summary>
    Public Property MoveProcedureData As ManProcMoveProcedure Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).MoveProcedureData
        Get
            Return _moveProcedureData
        End Get
        Set(value As ManProcMoveProcedure)
            _moveProcedureData = value
        End Set
    End Property

    ''' <summary>
    ''' The candidate list is passed in as given, not queried, so the caller decides which
    ''' procedures can be chosen.
    ''' </summary>
    Public Sub New(managerProcedureId As Guid, procedures As List(Of ItemList))
        MyBase.New()
        _managerProcedureId = managerProcedureId
        _procedures = procedures
        InitializeComponent()
    End Sub

    Private Sub SetFormAutoScale()
        Dim dpiScale As Single = GetCurrentDpi()
        ' Scales only when the factor is above 1, so normal or lower DPI keeps the designed size.
        ' If the scaled form would be taller than the screen's working area, it is maximized so it
        ' still fits.
        If dpiScale <> 1 AndAlso dpiScale > 1 Then
            Scale(New SizeF(dpiScale, dpiScale))
            If Screen.FromControl(Me).WorkingArea.Height < ClientSize.Height Then
                MaximizeBox = True
                WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub
    Private Function GetCurrentDpi() As Single
        Dim scaleFactor As Single
        Using graphics As System.Drawing.Graphics = CreateGraphics()
            ' 96 DPI is the baseline. At 144 DPI, for example, the factor is 144 / 96 = 1.5.
            scaleFactor = graphics.DpiX / 96.0F
        End Using
        Return scaleFactor
    End Function

    ''' <summary>
    ''' Navigates to the move page, then sets up the context menu for input elements and sends the
    ''' screen name using the form's title.
    ''' </summary>
    Private Sub FormMoveToRd_Load(sender As Object, e As EventArgs)
        WebBrowser.Navigate(PathHelper.ManagerProcedureMoveRItoRD)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    ''' <summary>
    ''' The statistic is sent before the page content is parsed. No Close call is needed, because
    ''' assigning DialogResult to a modally shown form ends it.
    ''' </summary>
    Public Sub OkButton() Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).OkButton, IManagerProcedureMoveToRDExternal.OkButton
        Dim elementValue = WebBrowser.InvokeScript("return window.getContentFromForm();")
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.ManagerProcedureToRdMovedFromRi)
        MoveProcedureData = JsonConvert.DeserializeObject(Of ManProcMoveProcedure)(CStr(elementValue))
        DialogResult = DialogResult.OK
    End Sub

    Public Sub CloseButton() Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).CloseButton, IManagerProcedureMoveToRDExternal.CloseButton
        DialogResult = DialogResult.Cancel
    End Sub

    Public Overrides Function GetFormName() As String
        Return "procedureMoveToRd"
    End Function

    ''' <summary>
    ''' The base class's close request is routed to Cancel, so closing this way never produces move
    ''' data.
    ''' </summary>
    Public Overrides Sub CloseForm()
        CloseButton()
    End Sub

    Public Function GetContentForForm() As String Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).GetContentForForm, IManagerProcedureMoveToRDExternal.GetContentForForm
        Return JsonConvert.SerializeObject(_procedures)
    End Function

    ''' <summary>
    ''' Shows fixed warning text about the move's consequences, built by GetMessageToUser, with its
    ''' own caption.
    ''' </summary>
    Public Sub AlertManProcMoveAgreement() Implements IManagerProcedureMoveToRDExternal.AlertManProcMoveAgreement
        Alert.Warning(Me, GetMessageToUser(), "Условия перевода процедуры")
    End Sub

    Private Function GetMessageToUser() As String
        Dim message As New System.Text.StringBuilder()
        message.AppendLine("Перевод в процедуру РД повлечёт полное удаление текущей процедуры РИ из ПАУ.")
        message.AppendLine("(При необходимости сохранения процедуры РИ в ПАУ, нужно создавать новую процедуру РД, переводить РИ в РД не нужно)")
        message.AppendLine()
        message.AppendLine("Обратите внимание, что в перенесённых из РИ собраниях, формулировки вопросов могут не соответствовать процедуре РД.")
        message.AppendLine()
        message.Append("Если в разделе Планирование была настроена синхронизация с Google календарём, ")
        message.Append("то при следующей синхронизации в ПАУ могут появиться задачи предыдущей процедуры.")
        Return message.ToString()
    End Function

    ''' <summary>
    ''' Opens the instruction through the shell first and falls back to Internet Explorer. Both
    ''' failures are logged with the URL and the error message, and the user is warned only when the
    ''' fallback also fails.
    ''' </summary>
    Public Sub OpenInstructionURL() Implements IManagerProcedureMoveToRDExternal.OpenInstructionURL
        Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.FormMoveManagerProcedureRIToRD)
        Try
            WinAPIWrapper.ShellExecute(url)
            Return
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии инструкции в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
        End Try
        Try
            Process.Start("iexplore.exe", url)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии инструкции в Internet Explorer. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            Dim message As New StringBuilder()
            message.Append("Произошла ошибка при открытии инструкции в браузере. ")
            message.Append("Попробуйте открыть инструкцию снова или попробуйте выбрать другой браузер ")
            message.Append("в Приложениях по умолчанию.")
            Alert.Warning(Me, message.ToString())
        End Try
    End Sub
End Class
End Namespace
