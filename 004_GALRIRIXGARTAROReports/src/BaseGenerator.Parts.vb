Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

''' <summary>
''' The members of BaseGenerator that its partial files call and no file holds, written from
''' their callers.
''' </summary>
Partial Public MustInherit Class BaseGenerator

    ''' <summary>The citizen debtor's full name, "Фамилия Имя Отчество"; empty without a debtor row.</summary>
    Private Function GetDeptorNamePhysical() As String
        If DeptorCache.Deptor.Count = 0 Then Return String.Empty
        Dim deptorRow = DeptorCache.Deptor(0)
        Return StringUtils.FullName(deptorRow("first_name"), deptorRow("middle_name"), deptorRow("last_name"))
    End Function

    ''' <summary>
    ''' The citizen debtor's full name in the instrumental case. The callers evaluate it for any
    ''' debtor (IIf), so a company debtor with empty name parts gives an empty string.
    ''' </summary>
    Private Function GetDeptorNameTvorForPhysical() As String
        Dim name As String = GetDeptorNamePhysical()
        If name = String.Empty Then Return String.Empty
        Return StringUtils.GetTextToPadezh(name, Padezh.Tvoritelniy)
    End Function

    ''' <summary>
    ''' One row per measure under a heading of the measures table: "N) date measure" and its
    ''' result, numbered from 1 (GetTableFromMailInMaiOut numbers on from the count).
    ''' </summary>
    Private Sub AddMeasureItemToTable(ByVal measures As List(Of Model.Procedures.MeasureInfo), ByVal sb As StringBuilder)
        Dim number As Integer = 0
        For Each measure In measures
            number += 1
            Dim measureDate As String = If(measure.ДатаПринятойМеры.HasValue, measure.ДатаПринятойМеры.Value.ToShortDateString & "г. ", String.Empty)
            sb.AppendFormat("<tr><td width=""50%"" valign=""top"">{0}) {1}{2}</td><td width=""50%"" valign=""top"">{3}</td></tr>",
                            number, measureDate, Web.HttpUtility.HtmlEncode(measure.ПринятаяМера), Web.HttpUtility.HtmlEncode(measure.Результат))
        Next
    End Sub

    ''' <summary>
    ''' The court act in the genitive for an attachment line ("определения Арбитражного суда … от …
    ''' по делу № …"): the act that began the procedure, or (isBeginFoundation False) the separate
    ''' act that appointed the manager, which adds nothing when the same act did both.
    ''' </summary>
    Private Sub AppendDefinition(ByVal sb As StringBuilder, ByVal isBeginFoundation As Boolean)
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
        If Not isBeginFoundation AndAlso procedureRow.appointFoundation Then Return
        sb.Append(If(isBeginFoundation AndAlso Not procedureRow.beginFoundation, "решения ", "определения "))
        sb.Append(GetJudgeNameRodPadezh())
        If isBeginFoundation Then
            sb.Append(" от ").Append(Util.GetDate(procedureRow.procedure_start, Util.DateFormat.FULL_DIGIT))
            sb.Append(" по делу № ").Append(procedureRow.verdict_def_id)
        Else
            sb.Append(" от ").Append(Util.GetDate(procedureRow.assigned_manager_date, Util.DateFormat.FULL_DIGIT))
            sb.Append(" по делу № ").Append(procedureRow.verdict_id)
        End If
    End Sub

    ''' <summary>The acts the manager acts on, in short: the act that began the procedure and, when another act appointed the manager, that act too.</summary>
    Private Function GetFoundationsShort() As String
        If ManagerProcedureCache.ManagerProcedure.Count = 0 Then Return String.Empty
        Dim foundations As New StringBuilder
        GetCourtVerdictText(foundations, True)
        If Not ManagerProcedureCache.ManagerProcedure(0).appointFoundation Then
            foundations.Append(", ")
            GetCourtVerdictText(foundations, False)
        End If
        Return foundations.ToString
    End Function

    ''' <summary>
    ''' The citizen's property list: every inventory table in turn, or (onlyPawned) the table of
    ''' the pledged property.
    ''' </summary>
    Private Function GetPersonalItemTable(ByVal onlyPawned As Boolean) As String
        If onlyPawned Then Return GetItemPawnTableForRI(TimeProvider.Now.Date)
        Return GetInventoryImmovableTable() & GetInventoryMovableTable() & GetInventoryAccountsTable() & GetInventoryAccountsCashTable() &
               GetInventorySharesTable() & GetInventoryOtherSecuritiesTable() & GetInventoryCashTable() &
               GetInventoryAccountsReceivableTable() & GetInventoryMeansOfIndividualizationTable()
    End Function

End Class
