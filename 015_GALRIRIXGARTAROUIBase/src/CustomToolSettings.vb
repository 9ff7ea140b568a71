' Measures and paints ordinary toolbar items: the item's icon at the left, then the text, then an
' optional small down arrow. Hovering swaps the icon for a hover variant found by name and turns
' the text dark gray. TextFont is assigned as the Font of each custom tool, and HEIGHT is also
' used by CustomToolAddSettings. CustomTool, at the end, hands its sizing and painting here with
' the arrow off.
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

Public Class CustomToolSettings
    ''' <summary>
    ''' One Font instance is shared by every tool that assigns it.
    ''' </summary>
    Public Shared TextFont As Font = New Font("Segoe UI", 12, FontStyle.Regular)

    Public Const HEIGHT As Integer = 36

    Private SmartCtrl As SmartItem
    Private ImageClipDropdown As Boolean

    Public Sub New(ByVal smart As SmartItem, ByVal is_clip As Boolean)
        SmartCtrl = smart
        ImageClipDropdown = is_clip
    End Sub

    Protected ReadOnly Property Action() As GALRIRIX.Common.UI.Base.Action
        Get
            Return SmartCtrl.Tag
        End Get
    End Property

    Protected ReadOnly Property ImgHover As Image
        Get
            ' The hover name comes from the Action's image name, for example "Save.png" becomes
            ' "Save2.png". If no such image is found, the item's current Image is stored instead.
            ' From then on a later change of that Image is not seen when painting the hover state.
            If _img_hover Is Nothing AndAlso Not Action Is Nothing AndAlso Not String.IsNullOrEmpty(Action.ImageName) Then
                Dim name As String = Action.ImageName.Replace(".png", "2.png")
                _img_hover = IconList.GetImage(name)
                If _img_hover Is Nothing Then _img_hover = SmartCtrl.Image
            End If
            ' When there is no Action or no image name, nothing is cached and the item's current
            ' Image is returned on each read.
            If _img_hover Is Nothing Then Return SmartCtrl.Image
            Return _img_hover
        End Get
    End Property
    Protected _img_hover As Image

    Protected ReadOnly Property ImgClip As Image
        Get
            ' The arrow image is loaded only when the item's Tag holds an Action. Otherwise this
            ' returns Nothing.
            If _img_clip Is Nothing AndAlso Not Action Is Nothing Then
                _img_clip = IconList.GetImage("TDownArrowSmall.png")
            End If
            Return _img_clip
        End Get
    End Property
    Protected _img_clip As Image


    Public ReadOnly Property ImageWidth() As Integer
        Get
            If Not SmartCtrl.Image Is Nothing Then
                Return SmartCtrl.Image.Width
            End If
            ' Without an icon, 3 px still keeps the text off the left edge.
            Return 3
        End Get
    End Property

    Public ReadOnly Property ImageClipWidth() As Integer
        Get
            Return IIf(ImageClipDropdown, 14, 0)
        End Get
    End Property

    Public Function CalculateSize(ByVal graphics As System.Drawing.Graphics) As Size
        ' Example: text 50 px wide, a 16 px icon and the arrow on give 50 + 16 + 14 + 4 = 84 by
        ' 36.
        Dim AllSize As New Size(graphics.MeasureString(SmartCtrl.Text, SmartCtrl.Font).Width + ImageWidth + ImageClipWidth + 4, HEIGHT)
        Return AllSize
    End Function

    Private Function BoundsImage(ByVal bounds As Rectangle) As Rectangle
        ' The icon sits 2 px in and is centred vertically plus 1 px. A 16 px icon in 36 px gets Y
        ' = 11.
        Return New Rectangle(bounds.X + 2,
                             ((bounds.Height - SmartCtrl.Image.Height) / 2) + 1,
                             SmartCtrl.Image.Width,
                             SmartCtrl.Image.Height)
    End Function

    Private Function BoundsText(ByVal bounds As Rectangle) As Rectangle
        ' The text starts where the icon width ends, and its width leaves out both the icon and
        ' the arrow area.
        Return New Rectangle(ImageWidth,
                             bounds.Y + 1,
                             bounds.Width - ImageWidth - ImageClipWidth,
                             bounds.Height)
    End Function

    Private Function BoundsImgClip(ByVal bounds As Rectangle) As Rectangle
        ' The arrow sits 2 px inside the reserved area, centred vertically plus 1 px.
        Return New Rectangle(bounds.X + bounds.Width - ImageClipWidth - 2,
                             ((bounds.Height - Me.ImgClip.Height) / 2) + 1,
                             Me.ImgClip.Width,
                             Me.ImgClip.Height)
    End Function

    Private Function StringFormat() As StringFormat
        Dim sf As New StringFormat
        sf.LineAlignment = StringAlignment.Center
        sf.Alignment = StringAlignment.Near
        Return sf
    End Function

    Public Sub Paint(ByVal e As SmartItemPaintEventArgs)
        PaintImage(e)
        PaintText(e)
        If ImageClipDropdown Then
            PaintImgClip(e)
        End If
    End Sub

    Private Sub PaintImage(ByVal e As SmartItemPaintEventArgs)
        ' The hover image is used only while the mouse is over the item. Otherwise the item's own
        ' Image is drawn, and nothing is drawn when it is Nothing.
        Dim image As Image = IIf(SmartCtrl.HasMouseOver, ImgHover, SmartCtrl.Image)
        If Not image Is Nothing Then
            Dim bounds As Rectangle = BoundsImage(e.Bounds)
            e.Graphics.DrawImageUnscaled(image, bounds)
        End If
    End Sub

    Private Sub PaintText(ByVal e As SmartItemPaintEventArgs)
        Dim boundsText As Rectangle = Me.BoundsText(e.Bounds)
        Dim _bunit As Brush = IIf(SmartCtrl.HasMouseOver, Brushes.DarkGray, Brushes.Black)
        e.Graphics.DrawString(SmartCtrl.Text, SmartCtrl.Font, _bunit, boundsText, StringFormat)
    End Sub

    Private Sub PaintImgClip(ByVal e As SmartItemPaintEventArgs)
        Dim boundsImgClip As Rectangle = Me.BoundsImgClip(e.Bounds)
        e.Graphics.DrawImageUnscaled(ImgClip, boundsImgClip)
    End Sub
End Class

''' <summary>
''' A plain tool using CustomToolSettings with no dropdown arrow, so no arrow width is reserved.
''' </summary>
Public Class CustomTool
    Inherits Tool

    Private Settings As CustomToolSettings

    Public Sub New()
        Font = CustomToolSettings.TextFont
        Settings = New CustomToolSettings(Me, False)
    End Sub

    Protected ReadOnly Property Action() As GALRIRIX.Common.UI.Base.Action
        Get
            Return Tag
        End Get
    End Property

    Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal font As System.Drawing.Font, _
        ByVal format As System.Drawing.StringFormat) As System.Drawing.Size

        Return Settings.CalculateSize(graphics)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        Settings.Paint(e)
    End Sub
End Class
