''' <summary>
''' Maps chart values to vertical pixel positions over a fixed range and height, and picks a round
''' grid step for a pixel distance.
''' </summary>
Friend NotInheritable Class ChartScale
    Dim _zeroPoint, _workAreaSize As Integer
    Dim _minValue, _maxValue As Double
    Public Sub New(ByVal ZeroPoint As Integer, ByVal WorkAreaSize As Integer, ByVal MinValue As Double, ByVal MaxValue As Double)
        _zeroPoint = ZeroPoint
        _workAreaSize = WorkAreaSize
        _minValue = MinValue
        _maxValue = MaxValue
    End Sub

    ''' <summary>
    ''' Higher values get smaller Y: zero point 300, height 200, range 0 to 100, value 50 gives 300
    ''' - 50 * 2 = 200; equal min and max put every value at the zero point.
    ''' </summary>
    Public Function ValueToPixel(ByVal Value As Double) As Integer
        If _maxValue <> _minValue Then
            ValueToPixel = CInt(Math.Ceiling(_zeroPoint - ((Value - _minValue) * (_workAreaSize / (_maxValue - _minValue)))))
        Else
            ValueToPixel = _zeroPoint
        End If
    End Function

    Public Function PixelToValue(ByVal Y As Integer) As Double
        If _workAreaSize > 0 Then
            PixelToValue = Y * (_maxValue - _minValue) / _workAreaSize
        Else
            PixelToValue = 0
        End If
    End Function

    ''' <summary>
    ''' Example: 30 pixels on that scale is a span of 15; power 10 gives ceiling 1.5 = 2, so the
    ''' step is 20. Spans below 1 are multiplied by 10 first, and the result is divided back.
    ''' </summary>
    Public Function RoundedStep(ByVal Value As Integer) As Double
        Dim delta As Double = PixelToValue(Value)
        Dim power As Long
        Dim Factor As Integer = 1
        If delta <= 0 Then Return 0
        If delta < 1 Then
            While delta < 1
                delta *= 10
                Factor *= 10
            End While

        End If
        power = 1
        Dim multiplier As Long
        Do
            power *= 10
            multiplier = CLng(Math.Ceiling(delta / power))
        Loop While multiplier > 10
        Return (power * multiplier) / Factor
    End Function

End Class
