Imports GALRIRIX.GARTARO.Data

Public Class GenerationContext

    'Кэш данных
    Public paramCache As New InternalDS
    Public arCIds As New ArrayList
    Public arDIds As New ArrayList
    Public arAIds As New ArrayList
    Public arWIds As New Generic.List(Of Guid)
    Public arIGIds As New Generic.List(Of Guid)
    Public creditorRowNumber As Int32
    Public deptorRowNumber As Int32
    Public arUSIds As New ArrayList
    Public arAIIds As New ArrayList
    Public uchsobrRowNumber As Int32
    Public arClericalWork As New Generic.List(Of Guid)
    ' The meeting members chosen for the document (one copy each, before the creditors of arCIds).
    Public arCCIds As New Generic.List(Of GALRIRIX.GARTARO.Domain.CreditorMeetings.Document.PrintMemberInfo)
    ' The recipients the generation form chose (010's RecipientsModel array, which this part can't name).
    Public mailOutList As Object

    ''' <summary>
    ''' Resets only the three id ArrayLists, arAIds and both row numbers. paramCache, the Guid lists
    ''' and uchsobrRowNumber keep their contents.
    ''' </summary>
    Public Sub Reinit()
        arCIds.Clear()
        arDIds.Clear()
        arUSIds.Clear()
        arAIIds.Clear()
        If (arAIds IsNot Nothing) Then
            arAIds.Clear()
        End If
        creditorRowNumber = -1
        deptorRowNumber = -1
    End Sub

End Class
