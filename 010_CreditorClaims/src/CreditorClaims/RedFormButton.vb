' Owner-drawn button that paints a skin image, an optional action icon and text, and changes both
' images with mouse state. Mouse overrides maintain a hover flag and a pressed flag. OnPaint uses
' these flags to pick the normal, hover or down skin, each fetched from IconList on first access
' and cached. Pressed overrides hover, and both states draw ActionImageHover as the icon.
Imports System.Drawing.Drawing2D

Namespace CreditorClaims
Public Class RedFormButton
    Inherits Button

#Region "Properties"
    Private m_ActionImage As Image, m_ActionImageHover As Image
    ''' <summary>
    ''' Protected so a derived class can preset its skins; the Img properties fetch from IconList
    ''' only while the field is Nothing.
    ''' </summary>
    Protected _normalImage As Image, _hoverImage As Image, _downImage As Image
    ''' <summary>
    ''' When False, only the background brush fill sits behind the icon and text.
    ''' </summary>
    Public _showBackground As Boolean = True
    Public _backgroundBrush As Brush = SystemBrushes.Control

    ''' <summary>
    ''' Hover is set on mouse enter and cleared on leave; pressed is set on mouse down and cleared
    ''' on mouse up and on click.
    ''' </summary>
    Private fm_IsHover As Boolean = False, fm_IsClicked As Boolean = False

    Public Property ActionImage As Image
        Get
            Return m_ActionImage
        End Get
        Set(value As Image)
            m_ActionImage = value
        End Set
    End Property

    Public Property ActionImageHover As Image
        Get
            Return m_ActionImageHover
        End Get
        Set(value As Image)
            m_ActionImageHover = value
        End Set
    End Property

    Public ReadOnly Property Img As Image
        Get
            If _normalImage Is Nothing Then
                ' Fetched once, then served from the field on later paints.
                _normalImage = GALRIRIX.GARTARO.UIBase.IconList.GetImage("FormRedButton.png")
            End If
            Return _normalImage
        End Get
    End Property

    Public ReadOnly Property ImgHover As Image
        Get
            If _hoverImage Is Nothing Then
                _hoverImage = GALRIRIX.GARTARO.UIBase.IconList.GetImage("FormRedButtonHover.png")
            End If
            Return _hoverImage
        End Get
    End Property

    Public ReadOnly Property ImgDown As Image
        Get
            If _downImage Is Nothing Then
                _downImage = GALRIRIX.GARTARO.UIBase.IconList.GetImage("FormRedButtonOn.png")
            End If
            Return _downImage
        End Get
    End Property
#End Region

    Protected Overrides Sub OnPaint(pevent As System.Windows.Forms.PaintEventArgs)
        pevent.Graphics.FillRectangle(_backgroundBrush, pevent.ClipRectangle)

        Dim imgToDraw, actionImageToDraw As Image
        ' Order matters here. Hover replaces the normal pair, then pressed replaces the skin
        ' again, so a pressed button keeps the hover icon.
        imgToDraw = Img
        actionImageToDraw = ActionImage
        If fm_IsHover Then
            imgToDraw = ImgHover
            actionImageToDraw = ActionImageHover
        End If
        If fm_IsClicked Then
            imgToDraw = ImgDown
            actionImageToDraw = ActionImageHover
        End If

        ' The background fill covers only the clip rectangle, while the skin and all positions
        ' below use the full client rectangle.
        If _showBackground Then pevent.Graphics.DrawImage(imgToDraw, Me.ClientRectangle)

        Dim sizeText As SizeF = pevent.Graphics.MeasureString(Me.Text, Me.Font)
        ' Left edge for centered text; for example, a 200-pixel-wide button with 80-pixel text
        ' gives 60.
        Dim xStartText As Single = (Me.ClientRectangle.Width - sizeText.Width) / 2
        Dim brushText As Brush = New SolidBrush(Me.ForeColor)
        If actionImageToDraw Is Nothing Then
            pevent.Graphics.DrawString(Me.Text, Me.Font, brushText, xStartText, (Me.ClientRectangle.Height - sizeText.Height) / 2)
        Else
            'текст и картинка на кнопочки 
            If xStartText < actionImageToDraw.Width Then
                ' When the icon is wider than the gap left of centered text, the icon goes to x 7
                ' and the text starts at icon width plus 7. For example, a 70-pixel icon against
                ' xStartText 60 puts the text at 77.
                pevent.Graphics.DrawImage(actionImageToDraw, 7, (Me.ClientRectangle.Height - actionImageToDraw.Height) \ 2)
                ' With an icon but no text, this branch draws only the icon.
                If Not String.IsNullOrEmpty(Me.Text) Then pevent.Graphics.DrawString(Me.Text, Me.Font, brushText, CSng(actionImageToDraw.Width + 7), (Me.ClientRectangle.Height - sizeText.Height) / 2)
            Else
                ' Otherwise the text stays centered and the icon sits in the left gap. With
                ' xStartText 60 and a 16-pixel icon, the gap term is 22, plus twice the difference
                ' between the measured text height and the font height.
                pevent.Graphics.DrawImage(actionImageToDraw, 2 * (sizeText.Height - Me.Font.Height) + (xStartText - actionImageToDraw.Width) / 2, CSng((Me.ClientRectangle.Height - actionImageToDraw.Height) \ 2))
                pevent.Graphics.DrawString(Me.Text, Me.Font, brushText, xStartText, (Me.ClientRectangle.Height - sizeText.Height) / 2)
            End If
        End If

        ' The focus cue is a dotted rectangle inset 3 pixels from each side of the control.
        If Me.ContainsFocus Then
            Dim _dp As New Pen(Color.Gray, 10)
            _dp.DashStyle = DashStyle.Dot

            Dim drawingRect As New Rectangle(3, 3, Me.Size.Width - 6, Me.Size.Height - 6)
            ControlPaint.DrawFocusRectangle(pevent.Graphics, drawingRect)
            _dp.Dispose()
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        fm_IsHover = True
    End Sub

    Protected Overrides Sub OnMouseLeave(e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        fm_IsHover = False
    End Sub

    Protected Overrides Sub OnMouseDown(mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(mevent)
        fm_IsClicked = True
    End Sub

    Protected Overrides Sub OnMouseUp(mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(mevent)
        fm_IsClicked = False
    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)
        ' The pressed flag is cleared before the base raises Click, so click handlers see the
        ' released state.
        fm_IsClicked = False
        MyBase.OnMouseClick(e)
    End Sub
End Class
End Namespace
