Imports System.Xml.Serialization

Namespace CreditorClaims
''' <summary>
''' One manager's registration as the contract storage keeps it: the name the key is issued to,
''' the developer package (the key itself, as LicenseManager stores it) and its dates and limits.
''' </summary>
Public Class ManagerRecord
    Public LastName As String = String.Empty
    Public FirstName As String = String.Empty
    Public MiddleName As String = String.Empty
    Public EfirNumber As String = String.Empty
    Public DeveloperPackage As String = String.Empty
    Public MachineInfoLevel As Integer = 0
    Public InitDate As DateTime = DateTime.Today
    Public KeyDate As DateTime = LicenseInfo.EmptyDate
    Public SupportKeyDate As DateTime = LicenseInfo.EmptyDate
    Public MaxDeptors As Integer = 0
    Public TerminalCount As Integer = 0
    Public ContractNumber As String = String.Empty

    ''' <summary>The name a registration key is issued to: last, first and middle name.</summary>
    <XmlIgnore>
    Public ReadOnly Property RegistrarName As String
        Get
            Return LastName + " " + FirstName + " " + MiddleName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(RegistrarName))
    End Function
End Class

''' <summary>The registrations of the contract storage, found by the registrar's name.</summary>
Public Class ManagerCollection
    Inherits System.Collections.ObjectModel.Collection(Of ManagerRecord)

    Public Overloads Function Contains(ByVal registrarName As String) As Boolean
        Return Me.Any(Function(m) m.RegistrarName = registrarName)
    End Function

    ''' <summary>The registration of that name; ManagerNotFoundException when there is none.</summary>
    Default Public Overloads ReadOnly Property Item(ByVal registrarName As String) As ManagerRecord
        Get
            Dim found = Me.FirstOrDefault(Function(m) m.RegistrarName = registrarName)
            If found Is Nothing Then Throw New ManagerNotFoundException()
            Return found
        End Get
    End Property
End Class

''' <summary>No registration for the manager asked for.</summary>
Public Class ManagerNotFoundException
    Inherits Exception
    Public Sub New()
        MyBase.New("Управляющий не найден в ключе регистрации")
    End Sub
End Class
End Namespace
