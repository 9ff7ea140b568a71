Namespace GALRIRIX.GARTARO.Domain.Bank
''' <summary>A bank as a debtor's account names it: its contact, name, BIK, correspondent account and address.</summary>
Public Class BankInfo
    Public Property ContactId As Guid
    Public Property Name As String
    Public Property Bik As String
    Public Property CorrespondentAccount As String
    Public Property Address As String
End Class
End Namespace
