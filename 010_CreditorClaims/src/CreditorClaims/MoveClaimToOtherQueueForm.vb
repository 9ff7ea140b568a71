' A dialog that collects a reason and an inclusion date for moving a claim to another queue. The
' constructor puts today's date in the date box, shows a Russian description of the target queue
' and starts with OK disabled. Every edit of either text box reruns validation, which decides
' whether OK is enabled. On OK the two texts are copied into the public fields and DialogResult
' becomes OK, so a caller reads ReasonText and IncludeDateText after the dialog closes.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class MoveClaimToOtherQueueForm
    Inherits System.Windows.Forms.Form

    Public ReasonText As String
    Public IncludeDateText As String

    Public Sub New(ByVal queue As Byte, ByVal part As Byte, ByVal isBuilder As Boolean, Optional ByVal reason As String = "")
        InitializeComponent()

        txtReasonIncludeDate.Text = Date.Now.ToShortDateString
        lblQueue.Text = GetQueue(queue, part, isBuilder)
        ' A non-empty reason changes the reason text on the next line, so TextChanged reruns
        ' validation and can enable OK again.
        btnOk.Enabled = False
        txtReasonMove.Text = reason
    End Sub

    Private Function GetQueue(ByVal queue As Byte, ByVal part As Byte, ByVal isBuilder As Boolean) As String
        Dim output As String = String.Empty

        ' Queue 50 returns early, so it never gets the " за реестром" suffix. A part other than 1,
        ' 2 or 4 leaves the text ending in ", ".
        If queue = 50 Then
            output = "В очередь предшествующую выплате ликвидационной квоты, "
            Select Case part
                Case 1
                    output &= "обеспеченное залогом"
                Case 2
                    output &= "не обеспеченное залогом"
                Case 4
                    output &= "штрафные санкции"

            End Select
            Return output
        End If

        Select Case queue
            Case 1, 41
                output = "В первую очередь"
            Case 2, 42
                output = "Во вторую очередь"
            Case 3, 10, 43, 44
                Select Case queue
                    Case 3
                        ' Only code 3 depends on isBuilder. For example, queue 3 with isBuilder
                        ' True and part 1 gives "В четвёртую очередь, обеспеченное залогом".
                        output = String.Format("В {0} очередь, ", IIf(isBuilder, "четвёртую", "третью"))
                    Case 10, 43
                        output = "В третью очередь, "
                    Case 44
                        output = "В четвёртую очередь, "
                End Select
                ' An part value other than 1, 2 or 4 leaves the text ending in ", ".
                Select Case part
                    Case 1
                        output &= "обеспеченное залогом"
                    Case 2
                        output &= "не обеспеченное залогом"
                    Case 4
                        output &= "штрафные санкции"
                End Select
        End Select

        ' Codes 41–44 get a suffix. For example, 43 with part 2 gives "В третью очередь, не
        ' обеспеченное залогом за реестром". An unlisted queue returns an empty string.
        If queue >= 41 AndAlso queue <= 44 Then output &= " за реестром"
        Return output
    End Function

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MoveClaimToOtherQueueForm))


    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.ReasonText = txtReasonMove.Text

        Me.IncludeDateText = txtReasonIncludeDate.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Input_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReasonMove.TextChanged, txtReasonIncludeDate.TextChanged
        ' An exception during validation is logged, and OK keeps its previous enabled state.
        Try
            btnOk.Enabled = ValidateFm()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Function ValidateFm() As Boolean
        Dim context As New Validation.ValidationContext(tipValidation)

        With context
            ' Both boxes must be filled, and the date box must also pass the date check, before
            ' Validated is True.
            .ValidateRequired(txtReasonMove, -1, False)
            .ValidateRequired(txtReasonIncludeDate, -1, False)
            .ValidateDate(txtReasonIncludeDate, False)
        End With
        Return context.Validated
    End Function


End Class
End Namespace
