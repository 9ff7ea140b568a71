' Publication details child of the procedure, covering the newspaper notice, the newspaper itself
' and the ЕФРСБ message. The shared _ParamIdentities array lists the ten attribute identities for
' EProcedure, while NeptuneContainer, filled once by the shared constructor, picks out three of
' them.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

<Action("Публикация сведений о процедуре", "Публикация")> _
Public Class EPublication : Inherits GARTAROElement

    ''' <summary>
    ''' Contains exactly the ten identities declared on the attributes below, but in a different
    ''' order from the fields.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() _
            { _
            79L, _
            5L, _
            24L, _
            41L, _
            265L, _
            294L, _
            511L, _
            542L, _
            545L, _
            624L _
            }

    ''' <summary>
    ''' An upper bound of 2 gives three slots, indices 0 to 2, matching the three assignments in the
    ''' shared constructor.
    ''' </summary>
    Friend Shared NeptuneContainer(2) As Long

    <GARTAROAttribute(79L, "Дата", "«__» _____ 20__ г."), Action("Дата публикации в газете")> protected publicationDate As Attribute
    <GARTAROAttribute(294L, "Номер", "____"), Action("Номер газеты")> protected publicationNumber As Attribute
    <GARTAROAttribute(511L, "Номер_объявления", "____"), Action("Номер объявления")> protected posterNumber As Attribute
    <GARTAROAttribute(41L, "Текст", "________________________"), Action("Текст объявления")> protected publicationText As Attribute
    <Action("Sep", "Sep", ActionTypes.Separator)> Private _sep As Object = Nothing
    <GARTAROAttribute(24L, "Наименование", "____________"), Action("Наименование газеты")> protected publicationName As Attribute
    <GARTAROAttribute(5L, "Адрес", "________________"), Action("Адрес газеты")> protected publicationAddress As Attribute
    <GARTAROAttribute(265L, "Реквизиты", "________________________"), Action("Банковские реквизиты газеты")> protected publicationContact As Attribute
    <Action("Sep1", "Sep1", ActionTypes.Separator)> Private _sep1 As Object = Nothing
    <GARTAROAttribute(542L, "Дата_публикации_на_ЕФРСБ", "________________________"), Action("Дата публикации на ЕФРСБ")> protected datePublicationEFRSB As Attribute
    <GARTAROAttribute(545L, "Номер_сообщения_на_ЕФРСБ", "________________________"), Action("Номер сообщения на ЕФРСБ")> protected numberPublicationEFRSB As Attribute
    <GARTAROAttribute(624L, "Текст_сообщения", "________________________"), Action("Текст сообщения")> protected textPublicationEFRSB As Attribute


     ''' <summary>
     ''' Runs once before the type is first used, storing the identities of the newspaper name (24),
     ''' address (5) and bank requisites (265) in that order.
     ''' </summary>
     Shared Sub New()
        NeptuneContainer(0) = 24L
        NeptuneContainer(1) = 5L
        NeptuneContainer(2) = 265L
    End Sub

    Public Sub New()
        MyBase.New("Публикация", ElementKind.Parent, "Информация о публикации объявления")
    End Sub

End Class
