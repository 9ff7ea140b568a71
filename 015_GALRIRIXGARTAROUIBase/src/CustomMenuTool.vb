' A toolbar menu tool that passes its sizing and foreground painting to a CustomToolSettings
' created with the dropdown arrow enabled, and uses the shared text font.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI

Public Class CustomMenuTool
    Inherits MenuTool

    Private Settings As CustomToolSettings

    Public Sub New()
        ' The font is set before the settings are created, because CalculateSize measures the text
        ' with the item's own Font.
        Font = CustomToolSettings.TextFont
        Settings = New CustomToolSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Return Settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Settings.Paint(e)
    End Sub
End Class
