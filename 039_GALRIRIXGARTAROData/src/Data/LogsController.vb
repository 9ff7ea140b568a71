Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' Gathers entries of the log of the users' changes (LogsDS) for the rows a screen created,
    ''' changed or deleted, and writes them at once. The section of an entry follows from the
    ''' row's table; a creditor's claim is in the registry (isRegistry), in the registry of
    ''' dwellings (isBuilding) or among the current claims.
    ''' </summary>
    Public Class LogsController

        Private ReadOnly _logs As New LogsDS()

        Public Sub AddLogsToRow(ByVal row As DataRow, ByVal action As String, ByVal details As String, ByVal userId As Guid, ByVal manProcId As Guid,
                                Optional ByVal isRegistry As Boolean = False, Optional ByVal isBuilding As Boolean = False)
            Dim log = _logs.Logs.NewLogsRow()
            log.log_id = Guid.NewGuid()
            log.date_change = DateTime.Now
            log.act_event = If(action, String.Empty).Trim()
            log.description = details
            log.user_id = userId
            log.manproc_id = manProcId
            log.name_table = If(row.Table.ExtendedProperties(DataAccess.DbTableProperty), row.Table.TableName).ToString()
            log.name_section = SectionName(row.Table.TableName, isRegistry, isBuilding)
            Dim keys = row.Table.PrimaryKey
            If keys.Length > 0 AndAlso keys(0).DataType Is GetType(Guid) Then
                Dim key = row(keys(0), If(row.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default))
                If Not IsDBNull(key) Then log.id_record = CType(key, Guid)
            End If
            _logs.Logs.AddLogsRow(log)
        End Sub

        Public Sub SaveLogsToDB(ByVal trans As IDbTransaction)
            LogsBO.Update(_logs, trans)
        End Sub

        ''' <summary>The section of the log screen (its filter's list) that a table belongs to.</summary>
        Private Shared Function SectionName(ByVal tableName As String, ByVal isRegistry As Boolean, ByVal isBuilding As Boolean) As String
            Select Case tableName
                Case "CreditorClaim"
                    If isRegistry Then Return "Реестр кредиторов"
                    Return If(isBuilding, "Реестр жилых помещений", "Текущие требования")
                Case "AccountTransaction", "AccountingAll", "AccountingIncome", "AccountingOutcome", "AccountingSummary"
                    Return "Доходы/Расходы"
                Case "Appointments"
                    Return "Планирование"
                Case "Contact"
                    Return "Контрагенты"
            End Select
            Return "Делопроизводство"
        End Function

    End Class

End Namespace
