Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>A former passport of the debtor as Deptor.previous_passport_info keeps it with the birth date and place given then (JSON list; dates as dd.MM.yyyy).</summary>
Public Class DebtorPreviousPassport
    Public Property PassportSerial As String
    Public Property PassportNumber As String
    Public Property PassportCode As String
    Public Property IssuedBy As String
    Public Property PassportDate As String
    Public Property BirthDate As String
    Public Property BirthPlace As String
End Class
End Namespace
