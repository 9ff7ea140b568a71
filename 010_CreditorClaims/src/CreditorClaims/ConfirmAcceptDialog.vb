' Confirmation dialog that returns DialogResult.OK only through its accept button, which the
' checkbox enables while ticked; on load it shows the system question icon, and its constructor
' reports the form's caption to analytics as a screen name.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Drawing
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class ConfirmAcceptDialog


    Public Sub New(ByVal owner As System.Windows.Forms.Form)
        MyBase.New()
        Me.Owner = owner
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.Label1.Font = System.Drawing.SystemFonts.MenuFont
        Me.CheckBox1.Font = System.Drawing.SystemFonts.MenuFont
        Me.btnAccept.Font = System.Drawing.SystemFonts.MenuFont
        Me.btnCancel.Font = System.Drawing.SystemFonts.MenuFont

        ' This runs after InitializeComponent, so Me.Text already holds the caption the designer
        ' code assigns.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Sub ShowQuestionIcon()
        Me.ctlImage.Image = System.Drawing.SystemIcons.Question.ToBitmap
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' The button follows the tick both ways, so unticking disables accept again.
        Me.btnAccept.Enabled = CheckBox1.Checked
    End Sub

    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FormMessageAccept_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ShowQuestionIcon()
    End Sub
End Class
End Namespace
