' Measures and paints "add" buttons. Each button is a state image stretched as a background, white
' text, an optional bold "+" at the left and an optional down arrow with a two-tone divider. The
' width is the text width plus 38, plus 14 when the arrow is on, and the height is
' CustomToolSettings.HEIGHT. State images are loaded by name from IconList on first use and kept
' in fields. The owning tool chooses which state image to hand to Paint. Paint draws the
' background first, so the text, the "+" and the arrow land on top of it.
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

Public Class CustomToolAddSettings
    ''' <summary>
    ''' The text offset used when the "+" is drawn. The "+" box is this value plus 4 px wide.
    ''' </summary>
    Private Const HORIZONTAL_ALIGMENT_ADD As Integer = 22
    ''' <summary>
    ''' The downward shift applied to the background image rectangle.
    ''' </summary>
    Private Const VERTICAL_ALIGMENT_IMAGE_ADD As Integer = 3
    ''' <summary>
    ''' The width added to the measured text to make room for the "+", the padding and the
    ''' background edges.
    ''' </summary>
    Private Const WIDTH_BUTTON_ADD As Integer = 38

    Private AddTextFont As Font = New Font("Segoe UI", 11, FontStyle.Bold)

    Private SmartCtrl As SmartItem
    Private ImageClipDropdown As Boolean
    Private ImagePrintPlus As Boolean

    Public Sub New(ByVal smart As SmartItem, ByVal is_clip As Boolean, Optional ByVal isPrintPlus As Boolean = True)
        SmartCtrl = smart
        ImageClipDropdown = is_clip
        ImagePrintPlus = isPrintPlus
    End Sub

    Protected ReadOnly Property Action() As GALRIRIX.Common.UI.Base.Action
        Get
            Return SmartCtrl.Tag
        End Get
    End Property

    Public ReadOnly Property ImageClipWidth() As Integer
        Get
            Return IIf(ImageClipDropdown, 14, 0)
        End Get
    End Property

    Public ReadOnly Property ImgClip As Image
        Get
            ' A Nothing result is not stored, so the lookup is tried again on the next read.
            If _img_clip Is Nothing Then
                _img_clip = IconList.GetImage("TClip.png")
            End If
            Return _img_clip
        End Get
    End Property
    Protected _img_clip As Image

    ''' <summary>
    ''' Image showing in active state 
    ''' </summary>
    Public ReadOnly Property ImgActive As Image
        Get
            If _img_active Is Nothing Then
                _img_active = IconList.GetImage("TAddButton.png")
            End If
            Return _img_active
        End Get
    End Property
    Protected _img_active As Image

    ''' <summary>
    ''' Image showing in hover state 
    ''' </summary>
    Public ReadOnly Property ImgHover As Image
        Get
            If _img_hover Is Nothing Then
                _img_hover = IconList.GetImage("TAddButtonHover.png")
            End If
            Return _img_hover
        End Get
    End Property
    Protected _img_hover As Image

    ''' <summary>
    ''' Image showing in inactive state 
    ''' </summary>
    Public ReadOnly Property ImgInactive As Image
        Get
            If _img_inactive Is Nothing Then
                _img_inactive = IconList.GetImage("TAddButtonInactive.png")
            End If
            Return _img_inactive
        End Get
    End Property
    Protected _img_inactive As Image

    ''' <summary>
    ''' Image showing in pressed state
    ''' </summary>
    Public ReadOnly Property ImgPress As Image
        Get
            If _img_press Is Nothing Then
                _img_press = IconList.GetImage("TAddButtonOn.png")
            End If
            Return _img_press
        End Get
    End Property
    Protected _img_press As Image

    Public Function CalculateSize(ByVal graphics As System.Drawing.Graphics) As Size
        Dim stringSize As SizeF = graphics.MeasureString(SmartCtrl.Text, SmartCtrl.Font)

        ' Example: text 60 px wide with the arrow on gives 60 + 38 + 14 = 112 by 36.
        Return New Size(stringSize.Width + WIDTH_BUTTON_ADD + ImageClipWidth, CustomToolSettings.HEIGHT)
    End Function

    Private Function BoundsMimicFill(ByVal bounds As Rectangle) As Rectangle
        If ImagePrintPlus Then
            ' With the "+", the text starts at X = 22; without it, at 16 with the full width.
            ' Both are measured from bounds.X.
            Return New Rectangle(bounds.X + HORIZONTAL_ALIGMENT_ADD, bounds.Y + 1, bounds.Width - HORIZONTAL_ALIGMENT_ADD, bounds.Height)
        End If
        Return New Rectangle(bounds.X + 16, bounds.Y + 1, bounds.Width, bounds.Height)
    End Function

    Private Function BoundsText(ByVal bounds As Rectangle) As Rectangle
        ' The background is moved 3 px down and made 7 px narrower. It keeps the full height, so
        ' it reaches 3 px below the item bounds.
        Return New Rectangle(bounds.X, bounds.Y + VERTICAL_ALIGMENT_IMAGE_ADD, bounds.Width - 7, bounds.Height)
    End Function

    Private Function BoundsImgClip(ByVal bounds As Rectangle) As Rectangle
        ' The arrow sits 8 px inside the reserved area and is centred vertically plus 3 px, so
        ' an 8 px arrow in 36 px gets Y = 17 below the top.
        Return New Rectangle(bounds.X + bounds.Width - ImageClipWidth - 8,
                            bounds.Y + (((bounds.Height - Me.ImgClip.Height) / 2) + 3),
                            Me.ImgClip.Width,
                            Me.ImgClip.Height)
    End Function

    ''' <summary>
    ''' Returns a new StringFormat on each call, and PaintText disposes it with Using.
    ''' </summary>
    Private Function StringFormat() As StringFormat
        Dim sf As New StringFormat
        sf.LineAlignment = StringAlignment.Center
        sf.Alignment = StringAlignment.Near
        Return sf
    End Function

    ''' <summary>
    ''' The order sets the layering: the background first, then the text, the "+" and the arrow over
    ''' it.
    ''' </summary>
    Public Sub Paint(ByVal e As SmartItemPaintEventArgs, ByVal image_background As Image)
        PaintImageBackground(e, image_background)
        PaintText(e)
        If ImagePrintPlus Then
            PaintPrintPlus(e)
        End If
        If ImageClipDropdown Then
            PaintImgClip(e)
        End If
    End Sub

    Private Sub PaintImageBackground(ByVal e As SmartItemPaintEventArgs, ByVal image_background As Image)
        e.Graphics.DrawImage(image_background, BoundsText(e.Bounds))
    End Sub

    Private Sub PaintText(ByVal e As SmartItemPaintEventArgs)
        Dim boundsText As Rectangle = BoundsMimicFill(e.Bounds)
        Using sf As StringFormat = Me.StringFormat()
            e.Graphics.DrawString(SmartCtrl.Text, SmartCtrl.Font, Brushes.White, boundsText, sf)
        End Using
    End Sub

    Private Sub PaintPrintPlus(ByVal e As SmartItemPaintEventArgs)
        Using StringFormat As New StringFormat()
            StringFormat.LineAlignment = StringAlignment.Center
            StringFormat.Alignment = StringAlignment.Center
            ' A 26 px box from the left edge, centred both ways, so the "+" sits in the strip
            ' before the text start at 22 px.
            Dim boundsPlus As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y, HORIZONTAL_ALIGMENT_ADD + 4, e.Bounds.Height)
            e.Graphics.DrawString("+", AddTextFont, Brushes.White, boundsPlus, StringFormat)
        End Using
    End Sub

    Private Sub PaintImgClip(ByVal e As SmartItemPaintEventArgs)
        Dim bounds As Rectangle = BoundsImgClip(e.Bounds)
        ' DrawImageUnscaled takes only the location from the rectangle and draws the arrow at its
        ' own size.
        e.Graphics.DrawImageUnscaled(ImgClip, bounds)

        Dim boundsText As Rectangle = Me.BoundsText(e.Bounds)
        Using darkPen As New Pen(Color.FromArgb(205, 79, 83)), lightPen As New Pen(Color.FromArgb(232, 113, 117))
            e.Graphics.DrawLine(darkPen, bounds.X - 7, boundsText.Y + 1, bounds.X - 7, boundsText.Y + boundsText.Height - 5)
            e.Graphics.DrawLine(lightPen, bounds.X - 6, boundsText.Y + 1, bounds.X - 6, boundsText.Y + boundsText.Height - 5)
        End Using
    End Sub
End Class
