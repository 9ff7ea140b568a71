' Keeps a typed list of NamedValue entries on CollectionBase, readable by position or by name, and
' turns it into a Base64 string and back. The name indexer replaces an existing entry or adds a
' new one, while the CollectionBase hooks keep anything other than a NamedValue out of the inner
' list. ToString serializes to XML, takes its UTF-8 bytes and Base64-encodes them, and FromString
' reverses those steps in the opposite order.
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports log4net

Namespace CreditorClaims
Public Class FlagItemCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Used only by ToString and FromString to log the exceptions they swallow.
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(NamedValue))

    Default Public Property Item(ByVal index As Integer) As NamedValue
        Get
            Return CType(MyBase.List(index), NamedValue)
        End Get
        Set(ByVal Value As NamedValue)
            MyBase.List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans from index 0 and returns the first entry whose Name matches, or Nothing. Add does not
    ''' check names, so duplicates can exist and later ones are hidden here.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As NamedValue
        Get
            Dim result As NamedValue

            For Each by As NamedValue In MyBase.List
                If by.Name = name Then
                    result = by
                    Return result
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As NamedValue)
            ' Checked first because the loop below reads Value.Name.
            If Value Is Nothing Then
                Throw New NullReferenceException()
            End If

            Dim ID As Integer

            ' The match uses Value.Name, not the name argument. With entries "A","B", assigning an
            ' entry named "B" replaces index 1, and assigning one named "C" appends at index 2.
            For ID = 0 To MyBase.List.Count - 1 Step 1
                If CType(MyBase.List(ID), NamedValue).Name = Value.Name Then
                    MyBase.List(ID) = Value
                    Return
                End If
            Next

            MyBase.List.Add(Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the new index. No check for an existing name, unlike the name setter.
    ''' </summary>
    Public Function Add(ByVal value As NamedValue) As Integer
        Return (MyBase.List.Add(value))
    End Function

    Public Function IndexOf(ByVal value As NamedValue) As Integer
        Return MyBase.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As NamedValue)
        MyBase.List.Insert(index, value)
    End Sub

    Public Sub RemoveItem(ByVal value As NamedValue)
        MyBase.List.Remove(value)
    End Sub

    ''' <summary>
    ''' Same first-match scan as the name getter, but returns only whether a match exists.
    ''' </summary>
    Public Function ContainsName(ByVal name As String) As Boolean
        Dim entry As NamedValue

        For Each entry In MyBase.List
            If entry.Name = name Then
                Return True
            End If
        Next

        Return False
    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '~                    Events
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If TypeOf (value) IsNot NamedValue Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If TypeOf (value) IsNot NamedValue Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If TypeOf (newValue) IsNot NamedValue Then
            Throw New ArgumentException("newValue must be of type FlagItem.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase runs this before inserts, removes and sets. Nothing also fails the TypeOf
    ''' test, so null entries are rejected here too.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If TypeOf (value) IsNot NamedValue Then
            Throw New ArgumentException("value must be of type FlagItem.")
        End If
    End Sub

    Public Overrides Function ToString() As String
        Try
            Dim ser As New XmlSerializer(GetType(FlagItemCollection))
            Dim writer As New StringWriter()
            Try
                ser.Serialize(writer, Me)
            Finally
                writer.Close()
            End Try

            ' StringWriter still returns its text after Close, so reading it here is valid.
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(writer.ToString()))
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
        Return Nothing
    End Function

    Public Shared Function FromString(ByVal text As String) As FlagItemCollection
        Try
            Dim ser = New XmlSerializer(GetType(FlagItemCollection))
            Dim reader As New StringReader(System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(text)))
            Try
                Return CType(ser.Deserialize(reader), FlagItemCollection)
            Finally
                reader.Close()
            End Try

        Catch ex As Exception
            Log.Error("Error", ex)
            ' Bad Base64 or XML yields an empty collection, whereas ToString returns Nothing on
            ' failure.
            Return New FlagItemCollection()
        End Try
    End Function

End Class
End Namespace
