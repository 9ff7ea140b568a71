Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

Namespace GALRIRIX.GARTARO.Data.Model

    ''' <summary>A part of an address picked from the address classifier: its text and the classifier's id.</summary>
    <DataContract>
    Public Class ExtendedAddressPart
        <DataMember> Public text As String
        <DataMember> Public id As String
    End Class

    ''' <summary>
    ''' An address kept as JSON in the *_address_json columns (the keys that 003's AddressModel reads).
    ''' A part the JSON lacks stays Nothing.
    ''' </summary>
    <DataContract>
    Public Class ExtendedAddress
        <DataMember> Public индекс As String
        <DataMember> Public субъект As ExtendedAddressPart
        <DataMember> Public район As ExtendedAddressPart
        <DataMember> Public город As ExtendedAddressPart
        <DataMember> Public улица As ExtendedAddressPart
        <DataMember> Public дом As String
        <DataMember> Public корпус As String
        <DataMember> Public квартира As String

        Public Sub New(ByVal json As String)
            If String.IsNullOrEmpty(json) Then Return
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(json))
                Dim address = CType(New DataContractJsonSerializer(GetType(ExtendedAddress)).ReadObject(stream), ExtendedAddress)
                индекс = address.индекс
                субъект = address.субъект
                район = address.район
                город = address.город
                улица = address.улица
                дом = address.дом
                корпус = address.корпус
                квартира = address.квартира
            End Using
        End Sub

        ''' <summary>The filled parts from the zip code to the flat, joined by commas.</summary>
        Public Function ToReadblestring() As String
            Dim parts = {индекс, PartText(субъект), PartText(район), PartText(город), PartText(улица), дом, корпус, квартира}
            Return String.Join(", ", parts.Where(Function(part) Not String.IsNullOrEmpty(part)))
        End Function

        Private Shared Function PartText(ByVal part As ExtendedAddressPart) As String
            Return If(part Is Nothing, Nothing, part.text)
        End Function
    End Class
End Namespace
