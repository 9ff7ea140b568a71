' Orders mail numbers by the integers found in their text, compared position by position, so
' numbers sort numerically rather than as plain strings.
Imports GALRIRIX.GARTARO.Common
Namespace CourtRecords
    Public Class MailNumberComparer : Implements IComparer

#Region "IComparer"

        Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xNumbers As List(Of Long) = GALRIRIX.GARTARO.Common.Util.GetIntRegexArray(x.ToString)
            Dim yNumbers As List(Of Long) = GALRIRIX.GARTARO.Common.Util.GetIntRegexArray(y.ToString)
            'номера сравниваются по входящим в них числам по порядку
            Dim lastIndex As Integer = Math.Max(xNumbers.Count, yNumbers.Count) - 1
            ' A missing position counts as 0: [5, 2] against [5, 10] gives -1, and [3] equals [3,
            ' 0]. Neither x nor y may be Nothing, since ToString is called on both.
            For position As Integer = 0 To lastIndex
                Dim xValue As Long = 0
                If position < xNumbers.Count Then xValue = xNumbers(position)
                Dim yValue As Long = 0
                If position < yNumbers.Count Then yValue = yNumbers(position)
                If xValue < yValue Then
                    Return -1
                ElseIf xValue > yValue Then
                    Return 1
                End If
            Next
            Return 0
        End Function

#End Region

    End Class
End Namespace
