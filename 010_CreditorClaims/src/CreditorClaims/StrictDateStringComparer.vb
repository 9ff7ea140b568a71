' Compares date columns stored as strings. Two strings are parsed with DateTime.Parse under the
' current culture and compared as dates, a non-string sorts before a string, and two non-strings
' compare equal. Neither argument may be Nothing, and an unparseable string throws
' FormatException.
Namespace CreditorClaims
Public Class StrictDateStringComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim result As Integer
        Dim xType As Type = x.GetType()
        Dim yType As Type = y.GetType()

        If Not xType.IsAssignableFrom(GetType(String)) And Not yType.IsAssignableFrom(GetType(String)) Then
            result = 0
        ElseIf Not xType.IsAssignableFrom(GetType(String)) Then
            result = -1
        ElseIf Not yType.IsAssignableFrom(GetType(String)) Then
            result = 1
        Else
            Dim xDate As DateTime = DateTime.Parse(x.ToString())
            Dim yDate As DateTime = DateTime.Parse(y.ToString())

            result = xDate.CompareTo(yDate)
        End If
        Return result
    End Function
End Class
End Namespace
