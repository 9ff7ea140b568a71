' Paints the normal button, then draws the builder icon from the shared icon list centred on it,
' using integer division for the offsets.
Namespace CreditorClaims
Public Class BuilderIconButton
  Inherits Button

  Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
    MyBase.OnPaint(pevent)
    Dim img = GALRIRIX.GARTARO.UIBase.IconList.GetImage("builder.png")
    pevent.Graphics.DrawImage(img, (Me.ClientRectangle.Width - img.Width) \ 2, (Me.ClientRectangle.Height - img.Height) \ 2)
  End Sub
End Class
End Namespace
