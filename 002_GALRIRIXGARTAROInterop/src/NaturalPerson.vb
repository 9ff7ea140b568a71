' Specialises ContactPerson for individuals. First, last and middle names map to row columns, and
' passport data is reached through a ContactPassport built on the same row. Birth data and
' employment fields hold nothing: their getters return Nothing or an empty string, and their
' setters discard the value.
Namespace GALRIRIX.GARTARO.Interop
Public Class NaturalPerson : inherits ContactPerson
    implements Economic.Subjects.INaturalPerson, Economic.Subjects.INaturalPersonPassported, Economic.Subjects.IBorn, Economic.Subjects.IEmployee
    Private _passport As ContactPassport
    Public Sub new(contact as GARTARO.Data.ContactDS.ContactRow)
        MyBase.new(contact)
    End Sub

    Public ReadOnly Property Passport() As Economic.Subjects.INaturalPersonPassportInfo Implements Economic.Subjects.INaturalPersonPassported.Passport
        Get
            If _passport Is Nothing Then
                ' Created on first read and cached, so every caller shares one passport wrapper,
                ' and its writes go straight into the contact row's passport columns.
                _passport = New ContactPassport(_contact)
            End If
            Return _passport
        End Get
    End Property

    Public Property FirstName() As String Implements Economic.Subjects.INaturalPerson.FirstName
        Get
            Return _contact.firstname
        End Get
        Set(ByVal value As String)
            _contact.firstname = value
        End Set
    End Property

    Public Property LastName() As String Implements Economic.Subjects.INaturalPerson.LastName
        Get
            ' Uses the same lastname column that LegalPerson maps Name and ShortName to.
            Return _contact.lastname
        End Get
        Set(ByVal value As String)
            _contact.lastname = value
        End Set
    End Property

    Public Property MiddleName() As String Implements Economic.Subjects.INaturalPerson.MiddleName
        Get
            Return _contact.middlename
        End Get
        Set(ByVal value As String)
            _contact.middlename = value
        End Set
    End Property
        
    Public Property BirthDate() As Nullable(Of Date) Implements Economic.Subjects.IBorn.BirthDate
        Get
            ' BirthDate always reads as Nothing, so a date set here cannot be read back.
            Return nothing
        End Get
        Set(ByVal value As Nullable(Of Date))

        End Set
    End Property
        
    Public Property BirthPlace() As String Implements Economic.Subjects.IBorn.BirthPlace
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property
        
    Public Property Organization() As String Implements Economic.Subjects.IEmployee.Organization
        Get
            Return string.empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property
        

    Public Property Position() As String Implements Economic.Subjects.IEmployee.Position
        Get
            Return string.empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property
        
End Class
End Namespace
