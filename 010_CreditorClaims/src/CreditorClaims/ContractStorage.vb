Imports System.IO
Imports System.Xml.Serialization

Namespace CreditorClaims
''' <summary>
''' The registrations kept on this computer (the managers' keys and the program's flags) and the
''' licence file. An instance reads the storage file when made; Save writes it back, Close lets
''' it go. The files lie in the user's EvvoTo\GARTARO folder, beside the settings.
''' </summary>
Public Class ContractStorage

    Private Const ContractNumberFlag As String = "__CN__"

    Public Shared ReadOnly Property StorageDirectory As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo", "GARTARO")
        End Get
    End Property

    Public Shared ReadOnly Property StorageFileName As String
        Get
            Return Path.Combine(StorageDirectory, "contracts.xml")
        End Get
    End Property

    ''' <summary>Where versions before this one kept the storage: beside the program.</summary>
    Public Shared ReadOnly Property StorageFileNameOld As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "contracts.xml")
        End Get
    End Property

    Public Shared ReadOnly Property StorageDirectoryUpdate As String
        Get
            Dim folder = Path.Combine(StorageDirectory, "Update")
            Directory.CreateDirectory(folder)
            Return folder
        End Get
    End Property

    Private Shared ReadOnly Property LicenseFileName As String
        Get
            Return Path.Combine(StorageDirectory, "license.json")
        End Get
    End Property

    ''' <summary>What the storage file holds.</summary>
    Public Class StorageData
        Public Managers As New List(Of ManagerRecord)
        Public Flags As New List(Of NamedValue)
    End Class

    Private ReadOnly _managers As New ManagerCollection()
    Private ReadOnly _flags As New NamedValueCollection()

    Public Sub New()
        If File.Exists(StorageFileName) Then
            Using stream = File.OpenRead(StorageFileName)
                Dim data = DirectCast(New XmlSerializer(GetType(StorageData)).Deserialize(stream), StorageData)
                data.Managers.ForEach(AddressOf _managers.Add)
                data.Flags.ForEach(AddressOf _flags.Add)
            End Using
        End If
    End Sub

    Public ReadOnly Property Managers As ManagerCollection
        Get
            Return _managers
        End Get
    End Property

    Public ReadOnly Property Flags As NamedValueCollection
        Get
            Return _flags
        End Get
    End Property

    Public Sub Save()
        Directory.CreateDirectory(StorageDirectory)
        Dim data As New StorageData()
        data.Managers.AddRange(_managers)
        data.Flags.AddRange(_flags)
        Using stream = File.Create(StorageFileName)
            Call New XmlSerializer(GetType(StorageData)).Serialize(stream, data)
        End Using
    End Sub

    Public Sub Close()
    End Sub

    ''' <summary>Keeps the contract number the registration was made under.</summary>
    Public Shared Sub Save(ByVal contractNumber As String)
        Dim storage As New ContractStorage()
        If storage.Flags.Contains(ContractNumberFlag) Then
            storage.Flags(ContractNumberFlag).AsString = contractNumber
        Else
            storage.Flags.Add(New NamedValue(ContractNumberFlag, contractNumber))
        End If
        storage.Save()
    End Sub

    ''' <summary>Writes the licence file (an empty text clears it).</summary>
    Public Shared Sub A(ByVal text As String)
        Directory.CreateDirectory(StorageDirectory)
        File.WriteAllText(LicenseFileName, text)
    End Sub

    ''' <summary>Reads the licence file; FileNotFoundException when there is none.</summary>
    Public Shared Function D() As String
        Return File.ReadAllText(LicenseFileName)
    End Function

    ''' <summary>On a terminal server each session starts from the storage folder being there.</summary>
    Public Shared Sub initialCheck()
        Directory.CreateDirectory(StorageDirectory)
    End Sub

    Public Shared Sub finalDisposal()
    End Sub

End Class

''' <summary>The program's flags in the contract storage, found by name.</summary>
Public Class NamedValueCollection
    Inherits System.Collections.ObjectModel.Collection(Of NamedValue)

    Public Overloads Function Contains(ByVal name As String) As Boolean
        Return Me.Any(Function(v) v.Name = name)
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As NamedValue
        Get
            Return Me.First(Function(v) v.Name = name)
        End Get
    End Property
End Class
End Namespace
