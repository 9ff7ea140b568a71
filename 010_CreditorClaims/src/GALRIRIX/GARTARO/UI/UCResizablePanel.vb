' Panel that lays out its children in one horizontal row. Measuring walks the children from last
' to first and offers each the width left over, so later children claim space first; arranging
' places them left to right at their desired sizes. Example: with width 100 and children A and B
' wanting 30 and 80, B is measured at 100 and takes 80, so A is offered only 20. If A takes 20, A
' is arranged at x 0 and B at x 20.
Imports System.Windows.Controls
Imports System.Windows

Namespace GALRIRIX.GARTARO.UI
    Public Class UCResizablePanel
        Inherits Panel

        Protected Overrides Function MeasureOverride(availableSize As Size) As Size
            Dim TotalWidth As Double = 0.0
            Dim MaxHeight As Double = 0.0
            For I As Integer = Children.Count - 1 To 0 Step -1
                Dim oChild As UIElement = Children(I)
                oChild.Measure(New Size(Math.Max(availableSize.Width - TotalWidth, 0.0), availableSize.Height))
                TotalWidth += oChild.DesiredSize.Width
                MaxHeight = Math.Max(MaxHeight, oChild.DesiredSize.Height)
            Next
            ' An infinite available height would be returned as the desired height, and WPF
            ' rejects that. In that case the tallest child's height is used instead.
            Return New Size(TotalWidth, If(Double.IsInfinity(availableSize.Height), MaxHeight, availableSize.Height))
        End Function

        Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
            Dim TotalWidth As Double = 0.0
            For Each oChild As UIElement In Children
                oChild.Arrange(New Rect(TotalWidth, 0, oChild.DesiredSize.Width, oChild.DesiredSize.Height))
                TotalWidth += oChild.DesiredSize.Width
            Next
            Return finalSize
        End Function

    End Class
End Namespace
