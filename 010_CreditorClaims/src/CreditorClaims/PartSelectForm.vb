' Lets the user pick a part with radio buttons and keeps the result in the public field
' _partChoice as 1, 2 or 4, with the starting state set by the queue.
Namespace CreditorClaims
Public Class PartSelectForm

    Public _partChoice As Byte
    Public Sub New(ByVal QueueAddTo As Byte, Optional ByVal canSelect As Boolean = False)
        Me._partChoice = 2

        Me.InitializeComponent()

        ' Queue 1 disables rbPawn and checks rbNotPawn; queue 2 disables rbNotPawn, checks rbPawn
        ' and sets 1; queue 4 disables rbFine and keeps 2; any other queue leaves every button
        ' enabled. Passing canSelect True keeps the named button usable.
        Select Case QueueAddTo
            Case 1
                rbPawn.Enabled = canSelect
                rbNotPawn.Checked = True
            Case 2
                rbNotPawn.Enabled = canSelect
                rbPawn.Checked = True

                Me._partChoice = 1
            Case 4
                rbFine.Enabled = canSelect
                rbNotPawn.Checked = True
        End Select
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' These handlers are bound to Click rather than CheckedChanged, so only user clicks change
    ''' _partChoice, which is why the constructor sets it directly.
    ''' </summary>
    Private Sub rbPawn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPawn.Click
        Me._partChoice = 1
    End Sub
    Private Sub rbNotPawn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNotPawn.Click
        Me._partChoice = 2
    End Sub
    Private Sub rbFine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFine.Click
        Me._partChoice = 4
    End Sub
End Class
End Namespace
