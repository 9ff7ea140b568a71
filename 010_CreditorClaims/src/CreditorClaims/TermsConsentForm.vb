' Shows an HTML terms page for procedure search in an embedded browser. The form is COM-visible
' and implements IExternalTermsCaseBook, whose methods open a site and close the dialog with OK.
' The constructor builds the layout, fits the height to small screens and defers navigation to the
' Load event.
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization
Imports App.Mail
Imports CardIndex
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures

Namespace CreditorClaims
    <ComVisible(True)>
    Partial Public Class TermsConsentForm
        Implements IExternalTermsCaseBook

        Public ManagerId As Guid

        Private Declare Auto Function MoveWindow Lib "user32.dll" (
                                            ByVal hWnd As System.IntPtr,
                                            ByVal X As Integer,
                                            ByVal Y As Integer,
                                            ByVal nWidth As Integer,
                                            ByVal nHeight As Integer,
                                            ByVal bRepaint As Boolean
                                            ) As Boolean

        Public Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureExchangeForm))

        Private ReadOnly Property GARTAROState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Public Sub New(managerGuid As Guid)
            MyBase.New()

            Me.InitializeLayout()

            Me.ManagerId = managerGuid

            Text = "Согласие с офертой для поиска процедур"
            ShowInTaskbar = True

            ' On a working area of 700 pixels the form is set to 700 high and made 20 pixels
            ' wider.
            If Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Height = Screen.FromControl(Me).WorkingArea.Height
                Width += 20
            End If

            AddHandler Me.Load, AddressOf OnFormLoad
        End Sub

        Public Sub OnFormLoad(sender As Object, e As EventArgs)
            WebBrowser.Navigate(Helpers.PathHelper.TermsNewProcedureHtmlPath)
            SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

        ''' <summary>
        ''' Closing without setting OK leaves a modal caller with Cancel.
        ''' </summary>
        Private Sub OnPreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            If e.KeyValue = Keys.Escape Then
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' Returns JSON. Success is a SingleResult with True; any exception, including one from the
        ''' fallback browser start, becomes an Outcome with False and the exception message.
        ''' </summary>
        Public Function OpenSite(url As String) As String Implements IExternalTermsCaseBook.OpenSite
            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
            Dim exMessage As String = String.Empty
            Try
                ShellHelper(url)
            Catch ex As Exception
                exMessage = ex.Message
            End Try

            If String.IsNullOrEmpty(exMessage) Then
                Return serializer.Serialize(New SingleResult(Of Boolean)(True))
            Else
                Return serializer.Serialize(New Outcome(Of Boolean, String)(False, exMessage))
            End If

        End Function

        ''' <summary>
        ''' Sets OK before closing so a caller of ShowDialog sees the terms as accepted.
        ''' </summary>
        Public Sub OkCloseForm() Implements IExternalTermsCaseBook.CloseForm
            DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Public Overrides Function GetFormName() As String
            Return "termsNewProcedure"
        End Function

        Public Overrides Sub CloseForm()
            OkCloseForm()
        End Sub

        ''' <summary>
        ''' Tries the system shell first; on failure it logs and starts iexplore.exe with the same
        ''' URL. Exit Sub keeps a successful shell call from also reaching the fallback.
        ''' </summary>
        Private Sub ShellHelper(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии сайта vendor.example. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                GoTo tryIExplorer
            End Try

            Exit Sub

tryIExplorer:
            System.Diagnostics.Process.Start("iexplore.exe", url)

        End Sub
    End Class

End Namespace
