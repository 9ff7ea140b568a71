' Builds the current creditor registry table for the grid. DataSource reads a queue number from
' the active filter's parameters and fetches registry rows for GARTAROState.ManProcId with that
' queue. It then drops rows whose claim sum is zero and numbers the remaining rows within each
' queue. The result is also kept in LoadedRegistryTable so the view can reuse it without
' reloading. The other members return fixed grid settings, with predefined filters chosen by
' debtor kind.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Filters.Interface


Namespace CreditorClaims
    ''' <summary>
    ''' ViewState грида реестр на текущий момент
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RegistryCreditorCurState
        Inherits GridViewState


#Region "Contents"
        ''' <summary>
        ''' В этом методе в DataSource записываются загруженные данные.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property DataSource() As DataTable
            Get

                Dim ds As New CreditorRegistryDS

                ' queue stays 0 when no parameter name contains "filter_queue"; if several match,
                ' the last one wins.
                Dim queue As Byte = 0
                For Each par As IDbDataParameter In New CustomFilterParams(CurrentFilter.First, " WHERE ").FilterParams
                    If par.ParameterName.Contains("filter_queue") Then
                        ' Percent signs are removed before conversion, so "2%" gives queue 2; a
                        ' non-numeric value or one outside 0..255 makes CByte throw.
                        queue = CByte(par.Value.ToString.Replace("%", ""))
                    End If
                Next
                CreditorRegistryBO.GetListCurrent(GARTAROState.ManProcId, ds, Nothing, queue, True, True)

                ' Exclusion runs before numbering, so number_line counts only the rows that stay
                ' in the table.
                ExcludeCreditorForDeletedClaim(ds.CreditorRegistry)

                RegistryRecordSorting(ds)

                ' Every read of DataSource reloads from the data layer and replaces this table, so
                ' the view's totals and group titles see the latest load.
                LoadedRegistryTable = ds.CreditorRegistry
                Return ds.CreditorRegistry
            End Get
        End Property

        Private Sub ExcludeCreditorForDeletedClaim(table As CreditorRegistryDS.CreditorRegistryDataTable)
            'исключаем из реестра кредиторов без сумм
            Dim Registries = From c As CreditorRegistryDS.CreditorRegistryRow In table
                   Where c._claim_sum = 0
            ' The query is copied to a list first so rows are not removed from the table while it
            ' is still being enumerated.
            Dim delRegistries As List(Of CreditorRegistryDS.CreditorRegistryRow) = Registries.ToList
            For Each Registry As CreditorRegistryDS.CreditorRegistryRow In delRegistries
                table.Rows.Remove(Registry)
            Next
        End Sub

        ''' <summary>
        ''' Rows with a date_in come first, ordered by queue and then date; undated rows follow,
        ''' ordered by queue only. number_line is then assigned within each queue.
        ''' </summary>
        Private Sub RegistryRecordSorting(ds As CreditorRegistryDS)
            Dim qClaimNum = 1
            Dim em As Byte = 0

            ' Внесенные
            Dim iniRecords = (From c In ds.CreditorRegistry
                               Where c.Isdate_inNull = False).ToList

            If iniRecords.Count > 0 Then
                iniRecords = iniRecords.OrderBy(Function(elm) elm.queue).ThenBy(Function(elm) elm.date_in).ToList
            End If

            Dim noiniRecordsList = (From c In ds.CreditorRegistry
                               Where c.Isdate_inNull = True).ToList
            If noiniRecordsList.Count > 0 Then
                noiniRecordsList = noiniRecordsList.OrderBy(Function(elm) elm.queue).ToList
                ' Undated rows go after every dated row, even those of a higher queue, so queues
                ' 1, 2 (dated) and 1 (undated) come out in that order.
                iniRecords.AddRange(noiniRecordsList)
            End If

            For Each item In iniRecords
                ' Each queue is numbered on its own. Dated rows of queues 1, 1, 2 get 1, 2, 1,
                ' and an undated queue-1 row after them continues queue 1, so it gets 3.
                If item.queue <> em Then
                    ' The count of earlier rows in the same queue lets a queue that reappears
                    ' later resume its numbering.
                    qClaimNum = iniRecords.TakeWhile(Function(r) r IsNot item).Count(Function(r) r.queue = item.queue) + 1
                End If
                item.number_line = qClaimNum
                qClaimNum = qClaimNum + 1
                ' em starts at 0, so a first row in any queue other than 0 triggers a recount; for
                ' queue 0 the starting value 1 is already right.
                em = item.queue
            Next

        End Sub

#End Region

#Region "State"
        ''' <summary>
        ''' Nothing until DataSource has been read once.
        ''' </summary>
        Public LoadedRegistryTable As CreditorRegistryDS.CreditorRegistryDataTable

        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property IndexColumnName As String
            Get
                Return "registry_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec As FilterItemsSpecs
            Get
                Return RegistryCurFO.FieldSpecs
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
            Get
                Dim patterns As System.Collections.IList

                ' Physical-person debtors get a separate set of predefined filters.
                If GARTAROState.IsPhysicalDeptor Then
                    patterns = RegistryCurFO.Instance.PredefinedFiltersPhysical
                Else
                    patterns = RegistryCurFO.Instance.PredefinedFilters
                End If

                Return patterns
            End Get
        End Property

        ''' <summary>
        ''' Тип фильтра для стратегии поиска Фильтров
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property GARTAROFilterType As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.Реестр
            End Get
        End Property

        Public Overrides ReadOnly Property IsCreateFilter As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

    End Class

End Namespace
