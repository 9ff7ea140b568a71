' Builds its controls by hand in the constructor. Callers normally use the shared Show, which sets
' the caption, the initial text, the checkbox, the empty-name rule and the refused names before
' showing the dialog modally. btnOk closes it with OK only after its checks pass, and Show then
' reads back the trimmed text and the checkbox.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Asks for one name (of a kind, a group, a document). The names already in use (SetListValues)
''' are refused; for a commitment the non-voting flag is asked as well.
''' </summary>
Public Class FormPromptParam
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtParam As TextBox
    Friend WithEvents cbNonVoting As CheckBox
    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
    Private _names As New List(Of String)
    ''' <summary>
    ''' Only the seven-argument Show sets this, so a form built directly refuses empty names.
    ''' </summary>
    Private _allowEmpty As Boolean

    Public Sub New()
        Me.txtParam = New TextBox()
        Me.cbNonVoting = New CheckBox()
        Me.btnOk = New Button()
        Me.btnCancel = New Button()
        Me.SuspendLayout()
        Me.txtParam.Location = New System.Drawing.Point(12, 12)
        Me.txtParam.Size = New System.Drawing.Size(360, 20)
        Me.cbNonVoting.Location = New System.Drawing.Point(12, 40)
        Me.cbNonVoting.Size = New System.Drawing.Size(360, 20)
        Me.cbNonVoting.Text = "Не учитывается при голосовании"
        Me.cbNonVoting.Visible = False
        Me.btnOk.Location = New System.Drawing.Point(216, 68)
        Me.btnOk.Text = "OK"
        Me.btnCancel.Location = New System.Drawing.Point(297, 68)
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 103)
        Me.Controls.AddRange(New Control() {Me.txtParam, Me.cbNonVoting, Me.btnOk, Me.btnCancel})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The names already in use, which the dialog refuses.</summary>
    Public Sub SetListValues(ByVal names As List(Of String))
        ' A null list is replaced with an empty one, so btnOk_Click can enumerate _names.
        _names = If(names, New List(Of String))
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim value = txtParam.Text.Trim()
        ' When empty names are not allowed, an empty or whitespace-only entry is ignored silently
        ' and the dialog stays open.
        If value = String.Empty AndAlso Not _allowEmpty Then Return
        ' Both sides are trimmed and compared ignoring case in the current culture, so " склад"
        ' matches "Склад".
        If _names.Any(Function(name) String.Equals(name.Trim(), value, StringComparison.CurrentCultureIgnoreCase)) Then
            Alert.Warning(Me, String.Format("Наименование ""{0}"" уже есть в списке.", value))
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Asks for a name; returns it, or an empty string when cancelled. nonVoting is shown (and
    ''' given back) only for a commitment.
    ''' </summary>
    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal caption As String, ByVal value As String, ByRef nonVoting As Boolean,
                                          ByVal allowEmpty As Boolean, ByVal names As List(Of String), ByVal isCommitment As Boolean) As String
        Using form As New FormPromptParam()
            form.Text = caption
            form.txtParam.Text = value
            form.cbNonVoting.Visible = isCommitment
            form.cbNonVoting.Checked = nonVoting
            form._allowEmpty = allowEmpty
            form.SetListValues(names)
            ' A cancel returns an empty string and leaves nonVoting unchanged. An accepted empty
            ' name also returns an empty string.
            If form.ShowDialog(owner) <> DialogResult.OK Then Return String.Empty
            nonVoting = form.cbNonVoting.Checked
            Return form.txtParam.Text.Trim()
        End Using
    End Function

    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal caption As String, ByVal value As String, ByVal nonVoting As Boolean,
                                          ByVal names As List(Of String), ByVal isCommitment As Boolean) As String
        ' nonVoting is passed ByVal here, so the checkbox's final state is not returned to the
        ' caller. Empty names are refused.
        Return Show(owner, caption, value, nonVoting, False, names, isCommitment)
    End Function

End Class
End Namespace
