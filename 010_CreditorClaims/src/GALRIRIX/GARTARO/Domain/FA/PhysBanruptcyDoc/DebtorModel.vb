Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>The citizen debtor as the financial analysis page shows it: names (also in the genitive), birth, ids, passport, address, former names, the person's data and the appraisers' results.</summary>
Public Class DebtorModel
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property LastName As String
    Public Property PadezhFirstName As String
    Public Property PadezhMiddleName As String
    Public Property PadezhLastName As String
    Public Property DateBirth As String
    Public Property PlaceBirth As String
    Public Property Snils As String
    Public Property Inn As String
    Public Property PassportNumber As String
    Public Property PassportGiven As String
    Public Property PassportSeries As String
    Public Property Sex As Integer
    Public Property AAddress As String
    Public Property Fullname As String
    Public Property City As String
    Public Property Region1 As String
    Public Property PostIndex As String
    Public Property PreviousFioList As String
    Public Property PreviousFioListGenitive As String
    Public Property PersonData As GALRIRIX.GARTARO.Domain.Debtor.DebtorPhysicalModel
    Public Property PersonParamsFAData As DebtorPersonParamsFAModel
End Class
End Namespace
