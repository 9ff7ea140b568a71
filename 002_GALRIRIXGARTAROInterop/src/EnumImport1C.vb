Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.KmImport

Namespace GALRIRIX.GARTARO.Interop

    ''' <summary>
    ''' One value of a 1C enumeration (such as the groups of fixed assets, ГруппыОС), as the import
    ''' dialog lists it.
    ''' </summary>
    Public Class EnumImport1C
        Implements IEnumItem

        Public Property Identifier As String Implements IEnumItem.Identifier
        Public Property Present As String Implements IEnumItem.Present
        Public Property Description As String Implements IEnumItem.Description

        ''' <summary>The values of the enumeration named, in their order in 1C.</summary>
        Public Shared Function ImportEnum(ByVal name As String, ByVal server As IServer1C) As IEnumItem()
            Dim values As IEnum = server.Enum(name)
            Dim items As New List(Of IEnumItem)
            For i As Integer = 0 To CInt(values.Count()) - 1
                Dim value As Object = values.ValueByIndex(i)
                items.Add(New EnumImport1C With {.Identifier = value.Identifier(), .Present = value.ToString(), .Description = value.ToString()})
            Next
            Return items.ToArray()
        End Function

        Public Overrides Function ToString() As String
            Return Present
        End Function

    End Class

End Namespace
