Namespace Bankruptcy
''' <summary>
''' A dependent as the personal-data page of the financial analysis lists it (PersonParamsForm):
''' full name and birth date, serialized to JSON.
''' </summary>
Public Class PersonRecord(Of TFio, TBirthDate)
    Public Sub New(ByVal fio As TFio, ByVal birthDate As TBirthDate)
        Me.fio = fio
        Me.birthDate = birthDate
    End Sub

    Public Property fio As TFio
    Public Property birthDate As TBirthDate
End Class
End Namespace
