Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>
''' The debtor's spouse as the spouse dialog gives it to the documents (SpouseFormatter): name,
''' INN, registration address, passport, birth, and the marriage with its (or the divorce's)
''' certificate. Dates are the texts the page enters.
''' </summary>
Public Class Spouse
    Public Property LastName As String
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property INN As String
    Public Property Address As GALRIRIX.GARTARO.Domain.Address.Address
    Public Property Passport As New SpousePassport()
    Public Property BirthPlace As String
    Public Property BirthDate As String
    Public Property Marriage As New SpouseMarriage()
    Public Property CertificateSerial As String
    Public Property CertificateNumber As String
    Public Property CertificateIssued As String
End Class

Public Class SpousePassport
    Public Property Series As String
    Public Property Number As String
    Public Property Given As String
    Public Property Code As String
End Class

Public Class SpouseMarriage
    Public Property DateOfMarriage As String
    Public Property DateOfDivorce As String
End Class
End Namespace

Namespace GALRIRIX.GARTARO.Domain.Address
''' <summary>
''' A postal address in parts, with its region's code and the text it is printed as (AddressString,
''' or the parts joined when that is empty).
''' </summary>
Public Class Address
    Public Property PostIndex As String
    Public Property Country As String
    Public Property Subject As String
    Public Property City As String
    Public Property Street As String
    Public Property RegionCode As String
    Public Property AddressString As String

    Public ReadOnly Property FullAddress As String
        Get
            Return If(String.IsNullOrEmpty(AddressString), ToReadblestring(), AddressString)
        End Get
    End Property

    Public Function ToReadblestring() As String
        Return String.Join(", ", New String() {PostIndex, Subject, City, Street}.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).Select(Function(p) p.Trim()))
    End Function
End Class
End Namespace
