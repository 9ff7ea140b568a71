' Shows a modal warning for one procedure and reports the user's choice through DialogResult and
' IsAccepted. Both the editor link and the proceed button can close it with OK, so callers tell
' them apart by IsAccepted.
Namespace CreditorClaims

    Partial Public Class ManagerInnWarningForm
        Inherits System.Windows.Forms.Form
        Private _proc_guid As Guid


        ''' <summary>
        ''' Stays False when the OK comes from the editor link.
        ''' </summary>
        Public IsAccepted As Boolean = False

        Public Sub New(procID As Guid)
            _proc_guid = procID
            InitializeComponent()
            Text = Application.ProductName
        End Sub

        Private Sub linkToFormManager_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkToFormManager.LinkClicked
            Dim frm As New ManagerEditForm(_proc_guid, False)
            Using frm
                If frm.ShowDialog = DialogResult.OK Then
                    Me.DialogResult = DialogResult.OK
                End If
            End Using
        End Sub

        Private Sub btnToRegProcedure_Click(sender As Object, e As System.EventArgs) Handles btnToRegProcedure.Click
            IsAccepted = True
            Me.DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
