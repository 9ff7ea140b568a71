Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' The point beside a field that tells whether its value passed the form's check: green when it
''' did, red (with ValidMessage as its tip) when it did not.
''' </summary>
Public Class PointValidate
    Inherits UserControl

    Private ReadOnly _toolTip As New ToolTip()
    Private _isValid As Boolean = True

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        Size = New Size(14, 14)
    End Sub

    Public Property ValidMessage As String = "Поле заполнено неверно"

    Public ReadOnly Property IsValid As Boolean
        Get
            Return _isValid
        End Get
    End Property

    ''' <summary>Shows the outcome of a check of the field.</summary>
    Public Sub ControlValidate(ByVal isValid As Boolean)
        _isValid = isValid
        _toolTip.SetToolTip(Me, If(isValid, String.Empty, ValidMessage))
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim side = Math.Min(Width, Height) - 4
        If side <= 0 Then Return
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using brush As New SolidBrush(If(_isValid, Color.FromArgb(76, 175, 80), Color.FromArgb(199, 77, 76)))
            e.Graphics.FillEllipse(brush, (Width - side) \ 2, (Height - side) \ 2, side, side)
        End Using
    End Sub

End Class
End Namespace
