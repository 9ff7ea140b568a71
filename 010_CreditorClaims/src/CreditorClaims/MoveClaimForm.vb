' Collects a reason and a date for moving a claim. OK stays disabled until both text boxes pass
' validation. Pressing OK copies the text into the public fields and returns OK for the caller to
' read.
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Analytics
Imports log4net

Namespace CreditorClaims
Public Class MoveClaimForm

    Private Shared _log As ILog = LogManager.GetLogger(GetType(MoveClaimForm))

    ''' <summary>
    ''' Only btnOk_Click fills these, so they stay Nothing if the dialog closes any other way.
    ''' </summary>
    Public MoveReason, IncludeDate As String

    Public Sub New(ByVal msg As String, Optional txt As String = "")
        InitializeComponent()
        txtReasonIncludeDate.Text = Date.Now.ToShortDateString
        btnOk.Enabled = False
        Text = msg
        txtReasonMove.Text = txt

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        MoveReason = txtReasonMove.Text
        IncludeDate = txtReasonIncludeDate.Text
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Both text boxes share this handler, so any edit re-runs the full validation. An exception is
    ''' logged and leaves the button state unchanged.
    ''' </summary>
    Private Sub txtReasonMove_TextChanged(sender As Object, e As EventArgs) Handles txtReasonIncludeDate.TextChanged, txtReasonMove.TextChanged
        Try
            btnOk.Enabled = ValidateInput()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Function ValidateInput() As Boolean
        Dim context As New ValidationContext(Me.tipValidation)
        context.ValidateRequired(txtReasonMove, -1, False)
        context.ValidateRequired(txtReasonIncludeDate, -1, False)
        context.ValidateDate(txtReasonIncludeDate, False)
        Return context.Validated
    End Function

End Class
End Namespace
