' Wraps MessageBox.Show for the program's information, warning, question and error boxes, titled
' with the product name unless a title is given. Error logs the text and exception through log4net
' and raises SendError with an ErrorEventArgs. Only then does it show the modal box, so the log
' and the listeners get the error before the user answers. ErrorMessage and ShowErrorBox build the
' text from the exception chain and pass it through Error.
Namespace GALRIRIX.GARTARO.Common

    ''' <summary>The program's message boxes; every error shown is also logged and raised as SendError.</summary>
    Public NotInheritable Class Alert

        ''' <summary>
        ''' The logger is named after the Alert type, so its level and output are set by that name
        ''' in the log4net configuration.
        ''' </summary>
        Private Shared ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Alert))

        ''' <summary>Raised for every error shown, with the error (ErrorEventArgs) for the diagnostics.</summary>
        Public Shared Event SendError As EventHandler

        ''' <summary>
        ''' SendError is declared As EventHandler, so a handler receives this as EventArgs and casts
        ''' it to read Message and Exception.
        ''' </summary>
        Public Class ErrorEventArgs
            Inherits EventArgs

            Public ReadOnly Property Message As String
            Public ReadOnly Property Exception As Exception

            Public Sub New(ByVal message As String, ByVal exception As Exception)
                Me.Message = message
                Me.Exception = exception
            End Sub

            Public Overrides Function ToString() As String
                ' Without an exception this is the message alone; with one, it is the message, a
                ' line break and the exception's full ToString, stack trace included.
                Return If(Exception Is Nothing, Message, Message & vbCrLf & Exception.ToString())
            End Function
        End Class

        Private Sub New()
        End Sub

        Private Shared ReadOnly Property Caption As String
            Get
                Return Application.ProductName
            End Get
        End Property

        ''' <summary>An empty title gives the program's.</summary>
        Private Shared Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal title As String = Nothing) As DialogResult
            ' A null or an empty title both fall back to Caption.
            Return MessageBox.Show(owner, text, If(String.IsNullOrEmpty(title), Caption, title), buttons, icon)
        End Function

        Public Shared Sub Info(ByVal owner As IWin32Window, ByVal text As String)
            Show(owner, text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        Public Shared Sub Warning(ByVal owner As IWin32Window, ByVal text As String)
            Show(owner, text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Sub

        ''' <summary>The warning under its own title.</summary>
        Public Shared Sub Warning(ByVal owner As IWin32Window, ByVal text As String, ByVal title As String)
            Show(owner, text, MessageBoxButtons.OK, MessageBoxIcon.Warning, title)
        End Sub

        Public Shared Function YesNo(ByVal owner As IWin32Window, ByVal text As String) As Boolean
            ' Any result but Yes gives False.
            Return Show(owner, text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        End Function

        ''' <summary>The question under its own title.</summary>
        Public Shared Function YesNo(ByVal owner As IWin32Window, ByVal text As String, ByVal title As String) As Boolean
            Return Show(owner, text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, title) = DialogResult.Yes
        End Function

        Public Shared Function YesNoWarning(ByVal owner As IWin32Window, ByVal text As String) As Boolean
            Return Show(owner, text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes
        End Function

        Public Shared Function OkCancel(ByVal owner As IWin32Window, ByVal text As String) As Boolean
            ' Cancel, or closing the box, gives False.
            Return Show(owner, text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK
        End Function

        Public Shared Sub [Error](ByVal text As String, ByVal ex As Exception)
            ' With no owner, the box is shown without an owner window.
            [Error](Nothing, text, ex)
        End Sub

        Public Shared Sub [Error](ByVal owner As IWin32Window, ByVal text As String, ByVal ex As Exception)
            _log.Error(text, ex)
            ' The sender is Nothing because the event is Shared.
            RaiseEvent SendError(Nothing, New ErrorEventArgs(text, ex))
            Show(owner, text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        ''' <summary>The exception's own message (and its causes') in an error box.</summary>
        Public Shared Sub ErrorMessage(ByVal owner As IWin32Window, ByVal ex As Exception)
            ' Example: a message "A" wrapping "B", which wraps "C", shows the three lines A, B and
            ' C, while the log and SendError get the whole outer exception.
            Dim text As New StringBuilder(ex.Message)
            Dim inner = ex.InnerException
            While inner IsNot Nothing
                text.AppendLine().Append(inner.Message)
                inner = inner.InnerException
            End While
            [Error](owner, text.ToString(), ex)
        End Sub

        Public Shared Sub ShowErrorBox(ByVal ex As Exception, Optional ByVal owner As IWin32Window = Nothing)
            ErrorMessage(owner, ex)
        End Sub

        Public Shared Sub NotImplemented()
            Info(Nothing, "Эта возможность пока не реализована.")
        End Sub

        Public Shared Sub ShowAccessDenyMessage()
            Warning(Nothing, "Недостаточно прав для выполнения действия.")
        End Sub

    End Class

End Namespace
