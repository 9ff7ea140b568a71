' A toolbar mixed tool, with a clickable body and a dropdown part, that passes sizing and painting
' to a CustomToolSettings with the arrow enabled. It splits clicks between the body and the
' dropdown by the horizontal position of the point.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI


Public Class CustomMixedTool
    Inherits MixedTool

    Private Settings As CustomToolSettings

    Public Sub New()
        Font = CustomToolSettings.TextFont
        Settings = New CustomToolSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Return Settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Settings.Paint(e)
    End Sub

    Public Overrides Function HitTest(ByVal point As System.Drawing.Point) As Xceed.SmartUI.SmartItemSection
        ' Anything left of the arrow area plus an 8 px margin counts as Body. For example, with
        ' width 100 and ImageClipWidth 14, X up to 78 is Body and X from 79 on is Dropdown.
        If point.X <= Bounds.Width - Settings.ImageClipWidth - 8 Then
            Return SmartItemSection.Body
        Else
            Return SmartItemSection.Dropdown
        End If
    End Function
End Class
