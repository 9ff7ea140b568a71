Namespace GALRIRIX.GARTARO.Domain.PassportDocument
''' <summary>A person's passport: series, number, issuer, its code and date, and the birth date and place it gives.</summary>
Public Class PassportInfo
    Public Property Serial As String = String.Empty
    Public Property Number As String = String.Empty
    Public Property GivenBy As String = String.Empty
    Public Property GivenCode As String = String.Empty
    Public Property GivenDate As Nullable(Of Date)
    Public Property BirthDate As Nullable(Of Date)
    Public Property BirthPlace As String = String.Empty

    ''' <summary>True while neither series nor number is given.</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return String.IsNullOrWhiteSpace(Serial) AndAlso String.IsNullOrWhiteSpace(Number)
        End Get
    End Property

    ''' <summary>"серия 4500 № 123456, выдан ... 01.02.2010, код подразделения 770-001"; the short form ends after the number.</summary>
    Public Function ToText(ByVal isShort As Boolean) As String
        Dim text = String.Format("серия {0} № {1}", Serial, Number).Trim()
        If isShort Then Return text
        If Not String.IsNullOrWhiteSpace(GivenBy) OrElse GivenDate.HasValue Then text &= String.Format(", выдан {0} {1}", GivenBy, If(GivenDate.HasValue, GivenDate.Value.ToString("dd.MM.yyyy"), String.Empty)).TrimEnd()
        If Not String.IsNullOrWhiteSpace(GivenCode) Then text &= ", код подразделения " & GivenCode
        Return text
    End Function
End Class
End Namespace
