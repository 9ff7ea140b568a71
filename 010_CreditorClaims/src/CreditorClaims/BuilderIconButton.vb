Namespace CreditorClaims
Public Class BuilderIconButton
  Inherits Button

  Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
    MyBase.OnPaint(pevent)
    Dim img = GALRIRIX.GARTARO.UIBase.IconList.GetImage("builder.png")
    ' Icon centred over base painting: 24 wide, 16 image gives x 4.
    pevent.Graphics.DrawImage(img, (pevent.ClipRectangle.Width - img.Width) \ 2, (pevent.ClipRectangle.Height - img.Height) \ 2)
  End Sub
End Class
End Namespace
