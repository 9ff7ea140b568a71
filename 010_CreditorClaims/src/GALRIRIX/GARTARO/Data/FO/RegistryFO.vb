Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Data.FO
''' <summary>
''' The fields the filters of the registry's claims and creditors ask (the data layer names its
''' rows Registry). The queue and part of a preset (filter_queue, filter_part) go to the query as
''' its queue and part: the pages cut them out of the condition.
''' </summary>
Public Class RegistryFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("Registry", "Реестр требований кредиторов",
        "_name", SqlDbType.NVarChar, "Кредитор", "filter_queue", SqlDbType.Int, "Очередь", "filter_part", SqlDbType.Int, "Часть")

    Private Shared ReadOnly Ordinals As String() = {"", "Первая", "Вторая", "Третья", "Четвертая"}
    Private Shared ReadOnly PartNames As String() = {"", ". Требования, обеспеченные залогом", ". Требования, не обеспеченные залогом", "", ". Штрафные санкции"}

    Protected Sub New()
        MyBase.New(FieldSpecs)
    End Sub

    ''' <summary>
    ''' The registry's queues: the first and second, the third (for a building's debtor the
    ''' third is queue 10 and queue 3 is the fourth) with its parts, then the claims "за реестром"
    ''' and those before the liquidation quota.
    ''' </summary>
    Protected Sub AddQueues(ByVal isBuilder As Boolean)
        PredefinedFilters.Add(Preset(FieldSpecs, Ordinals(1) & " очередь", "filter_queue", 1))
        PredefinedFilters.Add(Preset(FieldSpecs, Ordinals(2) & " очередь", "filter_queue", 2))
        If isBuilder Then AddQueueParts(10, 3)
        AddQueueParts(3, If(isBuilder, 4, 3))
        For queue As Byte = 41 To 44
            PredefinedFilters.Add(Preset(FieldSpecs, StringUtils.RegistryQueueName(queue, 0, isBuilder), "filter_queue", queue))
        Next
        For part As Byte = 1 To 2
            PredefinedFilters.Add(Preset(FieldSpecs, StringUtils.RegistryQueueName(50, part, isBuilder), "filter_queue", 50, "filter_part", part))
        Next
    End Sub

    Private Sub AddQueueParts(ByVal queue As Integer, ByVal ordinal As Integer)
        PredefinedFilters.Add(Preset(FieldSpecs, Ordinals(ordinal) & " очередь", "filter_queue", queue))
        For Each part In {1, 2, 4}
            PredefinedFilters.Add(Preset(FieldSpecs, Ordinals(ordinal) & " очередь" & PartNames(part), "filter_queue", queue, "filter_part", part))
        Next
    End Sub

End Class

''' <summary>The presets of the claims' list: by queue and part, and whether archived claims show.</summary>
Public Class RegistryClaimFO
    Inherits RegistryFO

    Public Shared ReadOnly Instance As New RegistryClaimFO(False)
    Private Shared ReadOnly BuilderInstance As New RegistryClaimFO(True)

    Private Const NoArchiveName As String = "С архивными"

    Public ReadOnly Property SecondPredefinedFilters As New ArrayList()

    Private Sub New(ByVal isBuilder As Boolean)
        AddQueues(isBuilder)
        SecondPredefinedFilters.Add(New NamedCustomDBFilter(FieldSpecs, "Без архивных"))
        SecondPredefinedFilters.Add(New NamedCustomDBFilter(FieldSpecs, NoArchiveName))
    End Sub

    ''' <summary>The presets for a building's debtor.</summary>
    Public ReadOnly Property PredefinedFiltersBuilder As ArrayList
        Get
            Return BuilderInstance.PredefinedFilters
        End Get
    End Property

    ''' <summary>Whether the second filter lifts the archive's restriction (the archived claims show).</summary>
    Public Shared Function IsNoArchiveFilter(ByVal filter As NamedCustomDBFilter) As Boolean
        Return filter.Name = NoArchiveName
    End Function

End Class

''' <summary>The presets of the creditors' list: by queue and part.</summary>
Public Class RegistryCreditorFO
    Inherits RegistryFO

    Public Shared ReadOnly Instance As New RegistryCreditorFO(False)
    Private Shared ReadOnly BuilderInstance As New RegistryCreditorFO(True)

    Public ReadOnly Property SecondPredefinedFilters As New ArrayList()

    Private Sub New(ByVal isBuilder As Boolean)
        AddQueues(isBuilder)
        SecondPredefinedFilters.Add(New NamedCustomDBFilter(FieldSpecs, "Все кредиторы"))
    End Sub

    Public ReadOnly Property PredefinedFiltersBuilder As ArrayList
        Get
            Return BuilderInstance.PredefinedFilters
        End Get
    End Property

    ''' <summary>The condition and parameters of the second filter for the creditors' query (Nothing: none).</summary>
    Public Shared Function GetFilter(ByVal filter As NamedCustomDBFilter) As BaseFilterParams
        If filter Is Nothing Then Return Nothing
        Return New BaseFilterParams(filter, " WHERE ")
    End Function

End Class

''' <summary>The presets of the current payments: by their queue (1 to 5; the pages read filter_queue).</summary>
Public Class RegistryCurFO
    Inherits PresetFilters

    Public Shared ReadOnly FieldSpecs As FilterItemsSpecs = CreateSpecs("Registry", "Текущие платежи",
        "_name", SqlDbType.NVarChar, "Кредитор", "filter_queue", SqlDbType.Int, "Очередь")

    Public Shared ReadOnly Instance As New RegistryCurFO()

    Private Sub New()
        MyBase.New(FieldSpecs)
        For queue As Byte = 1 To 5
            PredefinedFilters.Add(Preset(FieldSpecs, StringUtils.CreditorQueueName(queue, 0, True), "filter_queue", queue))
        Next
    End Sub

    ''' <summary>A citizen's current payments stand in the same five queues.</summary>
    Public ReadOnly Property PredefinedFiltersPhysical As ArrayList
        Get
            Return PredefinedFilters
        End Get
    End Property

End Class
End Namespace
