Namespace GALRIRIX.GARTARO.Domain.Procedures

''' <summary>
''' One procedure offered for registration on the procedure selection page (from the local database or
''' an external source); serialized to the page as JSON, so the property names are the page's contract.
''' </summary>
Public Class Procedure
    Public Property CaseNumber As String
    Public Property DebtorName As String
    Public Property Inn As String
    Public Property Ogrn As String
    Public Property Snils As String
    Public Property ManagerName As String
    Public Property ManagerInn As String
    Public Property InGartaro As Boolean
    Public Property IsActive As Boolean
    Public Property RegistrationDate As Nullable(Of DateTime)
    Public Property ProcedureTypeId As Nullable(Of Guid)
    ''' <summary>Shown instead of the real name and INN when the program runs with demonstration data.</summary>
    Public Property FakeDebtorName As String
    Public Property FakeInn As String
End Class

''' <summary>What a source tells of one procedure beyond its list row.</summary>
Public Class ProcedureDetailInfo
    Public Property DebtorAddress As String
    Public Property CourtName As String
    Public Property JudgeName As String
End Class

''' <summary>How the procedure selection ended.</summary>
Public Enum RegistrationStep
    None
    ProcedureSelected
    RegisterWithStandartForm
    Cancel
End Enum

''' <summary>The selected procedure's data handed on to the registration.</summary>
Public Class CourtProcedureInfo
    Public Property ManagerId As Guid
    Public Property ManProcId As Guid
    Public Property Debtor As CourtDebtorInfo
    Public Property CourtName As String
    Public Property CourtID As Guid
    Public Property JudgeName As String
    Public Property OrderNumber As String
    Public Property OrderDate As String
    Public Property ProcedureType As Guid
    Public Property NextSessionDate As String
    Public Property NextSessionTimeHours As Nullable(Of Integer)
    Public Property NextSessionTimeMinutes As Nullable(Of Integer)
    Public Property FinishDate As String
    Public Property FileName As String
    Public Property FullFileName As String
    Public Property CourtDocumentType As Integer
    Public Property ProjectGroupId As Integer
    Public Property DateResolution As String
    Public Property Cost As String
End Class

''' <summary>The debtor of the selected procedure.</summary>
Public Class CourtDebtorInfo
    Public Property Id As Guid
    Public Property FullName As String
    Public Property ShortName As String
    Public Property Inn As String
    Public Property Ogrn As String
    Public Property Snils As String
    Public Property Address As GALRIRIX.GARTARO.Domain.Address.Address
    Public Property LeaderLastName As String
    Public Property LeaderFirstName As String
    Public Property LeaderMiddleName As String
    Public Property LeaderFullName As String
    Public Property LeaderType As String
    Public Property LastName As String
    Public Property FirstName As String
    Public Property MiddleName As String
End Class

End Namespace
