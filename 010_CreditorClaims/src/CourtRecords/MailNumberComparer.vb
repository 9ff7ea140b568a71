Imports GALRIRIX.GARTARO.Common
Namespace CourtRecords
    ''' <summary>
    ''' Orders mail numbers by the integers extracted from them, compared position by position
    ''' instead of as text.
    ''' </summary>
    Public Class MailNumberComparer : Implements IComparer

#Region "IComparer"

        Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim m1 As List(Of Long) = GALRIRIX.GARTARO.Common.Util.GetIntRegexArray(x.ToString)
            Dim m2 As List(Of Long) = GALRIRIX.GARTARO.Common.Util.GetIntRegexArray(y.ToString)
            'номера сравниваются по входящим в них числам по порядку
            Dim m_Max_Cout As Integer = Math.Max(m1.Count, m2.Count) - 1
            For m_Current_Pos As Integer = 0 To m_Max_Cout
                ' A position missing on one side counts as 0, so [12] and [12, 0] compare equal.
                Dim m_val1 As Long = 0
                If m_Current_Pos < m1.Count Then m_val1 = m1(m_Current_Pos)
                Dim m_val2 As Long = 0
                If m_Current_Pos < m2.Count Then m_val2 = m2(m_Current_Pos)
                If m_val1 < m_val2 Then
                    Return -1
                ElseIf m_val1 > m_val2 Then
                    Return 1
                End If
            Next
            Return 0
        End Function

#End Region

    End Class
End Namespace
