' Shows a modal notice, titled with the product name and marked with the system exclamation icon,
' whose text comes from Settings.ProcedureReadOnlyMessage. If the support e-mail address appears
' inside that text, that span becomes a link that opens a mailto address. The shared Show and
' ShowOwned methods create, show and dispose the form in one call.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class ReadOnlyMessageForm

#Region "Static Methods"

    ''' <summary>
    ''' Shadows the inherited instance Show, so ReadOnlyMessageForm.Show() always opens a new modal
    ''' copy.
    ''' </summary>
    Public Shared Shadows Sub Show()
        Using form As New ReadOnlyMessageForm()
            form.ShowDialog()
        End Using
    End Sub

    Public Shared Sub ShowOwned(ByVal owner As IWin32Window)
        Using form As New ReadOnlyMessageForm()
            form.ShowDialog(owner)
        End Using
    End Sub

#End Region

#Region "Methods"

    Public Sub New()
        InitializeComponent()
        Text = Application.ProductName
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        linkMessageText.Text = Settings.Instance.ProcedureReadOnlyMessage
        Dim linkText As String = Settings.Instance.SupportEmail
        ' IndexOf finds only the first occurrence of the address; if it is absent, the text is
        ' shown with no link.
        Dim linkStart As Integer = linkMessageText.Text.IndexOf(linkText)
        If linkStart <> -1 Then
            linkMessageText.Links.Add(New LinkLabel.Link(Start:=linkStart, _
                                                        Length:=linkText.Length, _
                                                        LinkData:=linkText))
        End If

        ' StretchImage fits the icon to pbIcon however large the picture box becomes after
        ' scaling.
        pbIcon.Image = WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Exclamation).ToBitmap()
        pbIcon.SizeMode = PictureBoxSizeMode.StretchImage

        ConfigureDPIScalingSupport()

        Me.ActiveControl = btnOK
    End Sub

    ''' <summary>
    ''' Divides the horizontal DPI by 96 to get the factor, so 120 DPI gives 1.25 and every control
    ''' is scaled by that amount.
    ''' </summary>
    Private Sub ConfigureDPIScalingSupport()

        Dim scaleFactor As Single = 1.0F

        Using g As Graphics = Me.CreateGraphics()
            scaleFactor = g.DpiX / 96.0F
        End Using

        'Prevent form shrink which is not supported by Windows Forms scaling strategy
        If scaleFactor > 1.0F Then
            Scale(New SizeF(scaleFactor, scaleFactor))
        End If
    End Sub

    ' let email be clicked
    Private Sub linkMessageText_LinkClicked(ByVal sender As System.Object, _
                                            ByVal e As LinkLabelLinkClickedEventArgs) _
                                            Handles linkMessageText.LinkClicked
        ' LinkData holds the e-mail address stored when the link was added in the constructor.
        Dim linkData As String = CType(e.Link.LinkData, String)

        If Not String.IsNullOrEmpty(linkData) Then
            Try
                System.Diagnostics.Process.Start("mailto:" + linkData)
            Catch ex As Exception
                ' nothing needed to do
            End Try
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Sets OK before closing, so ShowDialog returns OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

#End Region

End Class
End Namespace
