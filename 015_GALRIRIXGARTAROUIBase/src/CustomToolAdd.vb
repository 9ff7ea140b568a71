' Three "add" buttons, a plain tool, a menu tool and a mixed tool, all hand sizing and painting to
' a CustomToolAddSettings. On each paint the tool picks a background image from its mouse state
' and passes it to the settings, which draw that image with the text, the "+" and the arrow over
' it. Only the plain tool lets the caller turn off the "+", and it never reserves arrow space. The
' menu and mixed variants keep the default "+" and the dropdown arrow.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI


Public Class CustomToolAdd
    Inherits Tool

    ''' <summary>
    ''' The public property wraps the private Settings field, and the class reads and writes the
    ''' settings through it.
    ''' </summary>
    Public Property _settings() As CustomToolAddSettings
        Get
            Return Settings
        End Get
        Set(ByVal value As CustomToolAddSettings)
            Settings = value
        End Set
    End Property
    Private Settings As CustomToolAddSettings

    Public Sub New(ByVal isPrintPlus As Boolean)
        Me.Font = CustomToolSettings.TextFont
        ' With is_clip set to False, ImageClipWidth is 0, so no arrow width is reserved or
        ' painted. isPrintPlus decides whether the "+" is drawn and where the text starts.
        _settings = New CustomToolAddSettings(Me, False, isPrintPlus)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Dim _view_img As Image = _settings.ImgActive

        ' Press is checked after hover, so while the button is held the pressed image wins over
        ' the hover image. With neither state, the active image is used.
        If Me.HasMouseOver Then _view_img = _settings.ImgHover
        If Me.HasMouseDown Then _view_img = _settings.ImgPress

        OnPaint(e, _view_img)
    End Sub

    ''' <summary>
    ''' Paints with the background image already chosen by PaintForeground.
    ''' </summary>
    Protected Sub OnPaint(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub
End Class

Public Class CustomMenuAdd
    Inherits MenuTool

    Public Property _settings() As CustomToolAddSettings
        Get
            Return Settings
        End Get
        Set(ByVal value As CustomToolAddSettings)
            Settings = value
        End Set
    End Property
    Private Settings As CustomToolAddSettings

    Public Sub New()
        Font = CustomToolSettings.TextFont
        ' isPrintPlus is left at its default of True, so the "+" is drawn and the text starts 22
        ' px in.
        _settings = New CustomToolAddSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Dim _view_img As Image = _settings.ImgActive

        If Me.HasMouseOver Then _view_img = _settings.ImgHover
        If Me.HasMouseDown Then _view_img = _settings.ImgPress

        OnPaint(e, _view_img)
    End Sub

    Protected Sub OnPaint(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub
End Class

Public Class CustomMixedAdd
    Inherits MixedTool

    Public Property _settings() As CustomToolAddSettings
        Get
            Return Settings
        End Get
        Set(ByVal value As CustomToolAddSettings)
            Settings = value
        End Set
    End Property
    Private Settings As CustomToolAddSettings

    Public Sub New()
        Font = CustomToolSettings.TextFont
        _settings = New CustomToolAddSettings(Me, True)
    End Sub

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Return _settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Dim _view_img As Image = _settings.ImgActive

        If Me.HasMouseOver Then _view_img = _settings.ImgHover
        If Me.HasMouseDown Then _view_img = _settings.ImgPress

        OnPaint(e, _view_img)
    End Sub

    Protected Sub OnPaint(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs, ByVal view_img As Image)
        _settings.Paint(e, view_img)
    End Sub

    Public Overrides Function HitTest(ByVal point As System.Drawing.Point) As Xceed.SmartUI.SmartItemSection
        ' The margin here is 15 px, not the 8 used by CustomMixedTool. For example, with width
        ' 120, X up to 91 is Body (120 - 14 - 15).
        If point.X <= Bounds.Width - _settings.ImageClipWidth - 15 Then
            Return SmartItemSection.Body
        Else
            Return SmartItemSection.Dropdown
        End If
    End Function
End Class
