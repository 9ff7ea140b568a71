' Holds shared solid brushes, one per named color, created once when the class is first used so
' callers reuse them instead of creating new brushes.
Option Explicit On

Imports System.Drawing

Friend NotInheritable Class BrushPalette

    Friend Shared WhiteBrush As New Drawing.SolidBrush(Color.White)
    Friend Shared DarkRedBrush As New Drawing.SolidBrush(Color.DarkRed)
    Friend Shared LightGrayBrush As New Drawing.SolidBrush(Color.LightGray)
    Friend Shared RedBrush As New Drawing.SolidBrush(Color.Red)
    Friend Shared BlueBrush As New Drawing.SolidBrush(Color.Blue)
    Friend Shared GrayBrush As New Drawing.SolidBrush(Color.Gray)
    Friend Shared DarkGreenBrush As New Drawing.SolidBrush(Color.DarkGreen)
    Friend Shared DarkGrayBrush As New Drawing.SolidBrush(Color.DarkGray)
    ''' <summary>
    ''' A separate brush object with the same color as BlueBrush.
    ''' </summary>
    Friend Shared AlternateBlueBrush As New Drawing.SolidBrush(Color.Blue)

    ''' <summary>
    ''' The private constructor prevents instances, so the class only holds the shared brushes.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
