Imports GALRIRIX.GARTARO.Data.DBCommon

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The user's notifications (MessagesDS): the background checks of the main window look at
    ''' the manager's procedures and add a message for each date that comes due; a message is
    ''' added once per user, object, kind and title (with perDay once a day). The checks run on
    ''' the connection the caller opened; checkDate MinValue stands for today.
    ''' </summary>
    Public NotInheritable Class MessageBO

        ''' <summary>The news not shown to the user yet, found by CheckMaintenanceMessages.</summary>
        Public Shared Event ExistActualNews(ByVal news As List(Of NewsDS.NewsRow))

        ' How long a check looks back at what just happened, and how long a message is kept.
        Private Const RecentDays As Integer = 30
        Private Const KeepDays As Integer = 90

        Private Sub New()
        End Sub

        Private Shared Function Today(ByVal checkDate As DateTime) As DateTime
            Return If(checkDate = DateTime.MinValue, DateTime.Today, checkDate.Date)
        End Function

        ''' <summary>Adds the message unless the user has it already (with perDay: today); True when added.</summary>
        Private Shared Function AddMessage(ByVal userId As Guid, ByVal objectId As Guid, ByVal type As MessageObjectType, ByVal title As String,
                                           ByVal conn As IDbConnection, Optional ByVal perDay As Boolean = False, Optional ByVal referenceId As String = Nothing) As Boolean
            Return DataAccess.Execute(conn, "INSERT INTO Messages (message_id, user_id, object_id, object_type, title, date_created, is_readed, reference_id) " &
                                      "SELECT @p0, @p1, @p2, @p3, @p4, @p5, FALSE, @p8 WHERE NOT EXISTS (SELECT 1 FROM Messages WHERE user_id = @p1 " &
                                      "AND object_id = @p2 AND object_type = @p3 AND title = @p4 AND (NOT @p6 OR date_created >= @p7))",
                                      Guid.NewGuid(), userId, objectId, CInt(type), title, DateTime.Now, perDay, DateTime.Today, referenceId) > 0
        End Function

        Private Shared Function DebtorName(ByVal debtors As DeptorDS, ByVal deptorId As Guid) As String
            Dim debtor = If(debtors Is Nothing, Nothing, debtors.Deptor.FirstOrDefault(Function(d) d.deptor_id = deptorId))
            Return If(debtor Is Nothing OrElse debtor.IsnameNull(), String.Empty, debtor.name)
        End Function

        Private Shared Function OpenProcedures(ByVal managers As ManagerProcedureDS, ByVal ParamArray types() As ManagerProcedureType) As IEnumerable(Of ManagerProcedureDS.ManagerProcedureRow)
            Return managers.ManagerProcedure.Where(Function(p) (p.IsclosedNull() OrElse Not p.closed) AndAlso
                                                       (types.Length = 0 OrElse types.Any(Function(t) GetGuid(t) = p.procedure_id)))
        End Function

        ''' <summary>The creditors' meetings not held yet that fall within the coming days.</summary>
        Public Shared Sub CheckNewAssembly(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal days As Integer,
                                           ByVal perDay As Boolean, ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In OpenProcedures(managers)
                Dim assemblies = DataAccess.Fill(conn, New AssemblyDS().Assembly, "SELECT * FROM Assembly WHERE manproc_id = @p0 AND NOT COALESCE(done, FALSE) " &
                                                 "AND assembly_date >= @p1 AND assembly_date < @p2", procedure.manproc_id, from, from.AddDays(days + 1))
                For Each assembly In assemblies
                    AddMessage(userId, assembly.assembly_id, MessageObjectType.AssemblyMessage,
                               String.Format("Собрание кредиторов {0} {1:dd.MM.yyyy HH:mm}", DebtorName(debtors, procedure.deptor_id), assembly.assembly_date), conn, perDay)
                Next
            Next
        End Sub

        ''' <summary>The report of the financial manager to the creditors (restructuring, realization): due once a quarter.</summary>
        Public Shared Sub CheckNewReportFinManager(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid,
                                                   ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            CheckReport(OpenProcedures(managers, ManagerProcedureType.CitizenDebtRestructuring, ManagerProcedureType.CitizenPropertyRealization),
                        "Отчет финансового управляющего", debtors, userId, conn, checkDate)
        End Sub

        ''' <summary>The report of the receiver to the creditors' meeting (bankruptcy): due once in three months.</summary>
        Public Shared Sub CheckNewReportKP(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid,
                                           ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            CheckReport(OpenProcedures(managers, ManagerProcedureType.Bankruptcy), "Отчет конкурсного управляющего", debtors, userId, conn, checkDate)
        End Sub

        ' The report is due three months after the last meeting held (or the start of the procedure);
        ' the message comes within the last RecentDays before that.
        Private Shared Sub CheckReport(ByVal procedures As IEnumerable(Of ManagerProcedureDS.ManagerProcedureRow), ByVal what As String, ByVal debtors As DeptorDS,
                                       ByVal userId As Guid, ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In procedures
                Dim lastMeeting = DataAccess.Fill(conn, New AssemblyDS().Assembly, "SELECT * FROM Assembly WHERE manproc_id = @p0 AND done AND assembly_date <= @p1 " &
                                                  "ORDER BY assembly_date DESC LIMIT 1", procedure.manproc_id, from)
                Dim since As DateTime? = If(lastMeeting.Count > 0, lastMeeting(0).assembly_date, If(procedure.Isprocedure_startNull(), CType(Nothing, DateTime?), procedure.procedure_start))
                If Not since.HasValue Then Continue For
                Dim due = since.Value.Date.AddMonths(3)
                If from >= due.AddDays(-RecentDays) Then
                    AddMessage(userId, procedure.deptor_id, MessageObjectType.Deptor,
                               String.Format("{0} перед собранием кредиторов {1}: до {2:dd.MM.yyyy}", what, DebtorName(debtors, procedure.deptor_id), due), conn)
                End If
            Next
        End Sub

        ''' <summary>The actions of the procedures not done whose deadline falls within the coming days.</summary>
        Public Shared Sub CheckNewAction(ByVal managers As ManagerProcedureDS, ByVal userId As Guid, ByVal days As Integer, ByVal perDay As Boolean, ByVal conn As IDbConnection)
            Dim from = DateTime.Today
            For Each procedure In OpenProcedures(managers)
                Dim actions = DataAccess.Fill(conn, New ViewMngProcActionDS().ViewMngProcAction, "SELECT * FROM ViewMngProcAction WHERE manproc_id = @p0 " &
                                              "AND NOT COALESCE(done_action, FALSE) AND NOT COALESCE(is_hided, FALSE)", procedure.manproc_id)
                For Each action In actions
                    Dim description As String = Nothing
                    Dim text = ViewMngProcActionBO.GetActionDeadline(action, procedure, description)
                    Dim deadline As DateTime
                    If Not DateTime.TryParseExact(text, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, deadline) Then Continue For
                    If deadline < from OrElse deadline > from.AddDays(days) Then Continue For
                    AddMessage(userId, action.action_id, MessageObjectType.Task,
                               String.Format("{0} ({1}): срок {2}", If(action.Isa_nameNull(), String.Empty, action.a_name), If(action.Isd_nameNull(), String.Empty, action.d_name), text), conn, perDay,
                               String.Join(";", procedure.manager_id, procedure.procedure_id, procedure.deptor_id))
                Next
            Next
        End Sub

        ''' <summary>The procedures introduced with no message of it in the federal register (ЕФРСБ) yet.</summary>
        Public Shared Sub CheckNewProcedureImplementationFedresurse(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid,
                                                                    ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            For Each procedure In OpenProcedures(managers).Where(Function(p) Not p.Isprocedure_startNull() AndAlso p.Isfedresurs_dateNull() AndAlso p.procedure_start <= Today(checkDate))
                AddMessage(userId, procedure.manproc_id, MessageObjectType.EfirMessage,
                           String.Format("Опубликуйте в ЕФРСБ сообщение о введении процедуры {0} от {1:dd.MM.yyyy}", DebtorName(debtors, procedure.deptor_id), procedure.procedure_start), conn)
            Next
        End Sub

        ''' <summary>The debtors the manager was assigned to in the last days.</summary>
        Public Shared Sub CheckNewAssignedManager(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal type As MessageObjectType,
                                                  ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In OpenProcedures(managers).Where(Function(p) Not p.Isassigned_manager_dateNull() AndAlso p.assigned_manager_date <= from AndAlso
                                                                       p.assigned_manager_date >= from.AddDays(-RecentDays))
                AddMessage(userId, procedure.deptor_id, type,
                           String.Format("Назначение управляющим: {0} с {1:dd.MM.yyyy}", DebtorName(debtors, procedure.deptor_id), procedure.assigned_manager_date), conn)
            Next
        End Sub

        ''' <summary>The procedures whose term (as extended) ends within the coming days.</summary>
        Public Shared Sub CheckNewFinishProcedure(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid, ByVal days As Integer,
                                                  ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In OpenProcedures(managers)
                Dim finish = If(Not procedure.Isprocedure_continueNull(), procedure.procedure_continue,
                                If(procedure.Isprocedure_finishNull(), DateTime.MinValue, procedure.procedure_finish))
                If finish < from OrElse finish > from.AddDays(days) Then Continue For
                AddMessage(userId, procedure.deptor_id, MessageObjectType.Deptor,
                           String.Format("Окончание процедуры {0}: {1:dd.MM.yyyy}", DebtorName(debtors, procedure.deptor_id), finish), conn)
            Next
        End Sub

        ''' <summary>The year for challenging the debtor's deals, counted from the start of the procedure, ending within RecentDays.</summary>
        Public Shared Sub CheckNewMessageInvalidDeal(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid,
                                                     ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In OpenProcedures(managers, ManagerProcedureType.Bankruptcy, ManagerProcedureType.RealizationOfLegal,
                                                 ManagerProcedureType.CitizenDebtRestructuring, ManagerProcedureType.CitizenPropertyRealization).Where(Function(p) Not p.Isprocedure_startNull())
                Dim deadline = procedure.procedure_start.Date.AddYears(1)
                If from < deadline.AddDays(-RecentDays) OrElse from > deadline Then Continue For
                AddMessage(userId, procedure.deptor_id, MessageObjectType.Deptor,
                           String.Format("Срок оспаривания сделок должника {0} истекает {1:dd.MM.yyyy}", DebtorName(debtors, procedure.deptor_id), deadline), conn)
            Next
        End Sub

        ''' <summary>The citizen's procedures begun in the last days: the tax office is to be told of them.</summary>
        Public Shared Sub CheckNewMessageStatementToTaxation(ByVal managers As ManagerProcedureDS, ByVal debtors As DeptorDS, ByVal userId As Guid,
                                                             ByVal conn As IDbConnection, ByVal checkDate As DateTime)
            Dim from = Today(checkDate)
            For Each procedure In OpenProcedures(managers, ManagerProcedureType.CitizenDebtRestructuring, ManagerProcedureType.CitizenPropertyRealization).
                    Where(Function(p) Not p.Isprocedure_startNull() AndAlso p.procedure_start <= from AndAlso p.procedure_start >= from.AddDays(-RecentDays))
                AddMessage(userId, procedure.deptor_id, MessageObjectType.Deptor,
                           String.Format("Направьте в налоговый орган заявление о введении процедуры {0} от {1:dd.MM.yyyy}", DebtorName(debtors, procedure.deptor_id), procedure.procedure_start), conn)
            Next
        End Sub

        ''' <summary>The first creditors' meeting in the realization of a citizen's property: not before the registry closes (two months after the publication).</summary>
        Public Shared Sub CheckFirstMeetingForRi(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal debtor As DeptorDS.DeptorRow, ByVal userId As Guid,
                                                 ByVal conn As IDbConnection)
            If procedure.Ispublication_dateNull() Then Return
            Dim registryClose = If(procedure.Isregistryclose_dateNull(), procedure.publication_date.Date.AddMonths(2), procedure.registryclose_date)
            Dim title = String.Format("Первое собрание кредиторов {0}: после закрытия реестра {1:dd.MM.yyyy}", If(debtor Is Nothing OrElse debtor.IsnameNull(), String.Empty, debtor.name), registryClose)
            ' A changed date replaces the message of the old one.
            DataAccess.Execute(conn, "DELETE FROM Messages WHERE user_id = @p0 AND object_id = @p1 AND object_type = @p2 AND title <> @p3",
                               userId, procedure.manproc_id, CInt(MessageObjectType.AssemblyGraph), title)
            AddMessage(userId, procedure.manproc_id, MessageObjectType.AssemblyGraph, title, conn)
        End Sub

        ''' <summary>The news up to now that the user has no message of: a message each, and ExistActualNews with them.</summary>
        Public Shared Sub CheckMaintenanceMessages(ByVal userId As Guid, ByVal conn As IDbConnection)
            Dim news = DataAccess.Fill(conn, New NewsDS().News, "SELECT * FROM News WHERE COALESCE(news_date, @p0) <= @p0 ORDER BY news_date", DateTime.Now)
            Dim added = news.Where(Function(n) AddMessage(userId, n.news_id, MessageObjectType.News, If(n.IstitleNull(), String.Empty, n.title), conn)).ToList()
            If added.Count > 0 Then RaiseEvent ExistActualNews(added)
        End Sub

        ''' <summary>The analytics queries of the email that were completed: a message each; progress hears of new ones.</summary>
        Public Shared Sub CheckQuery(ByVal email As String, ByVal progress As EventHandler, ByVal sender As Object, ByVal userId As Guid, ByVal conn As IDbConnection)
            Dim queries = DataAccess.Fill(conn, New AnalyticsQueryDS().AnalyticsQuery, "SELECT * FROM AnalyticsQuery WHERE lower(user_email) = lower(@p0) AND date_complete IS NOT NULL", email)
            Dim added = queries.Where(Function(q) AddMessage(userId, q.analytics_query_id, MessageObjectType.Analytic,
                                                             "Выполнен запрос: " & If(q.IsnameNull(), String.Empty, q.name), conn)).Count()
            If added > 0 AndAlso progress IsNot Nothing Then progress(sender, EventArgs.Empty)
        End Sub

        ''' <summary>The user's messages, the newest first.</summary>
        Public Shared Function GetByUser(ByVal userId As Guid) As MessagesDS
            Dim ds As New MessagesDS()
            DataAccess.Fill(ds.Messages, "SELECT * FROM Messages WHERE user_id = @p0 ORDER BY date_created DESC", Nothing, userId)
            Return ds
        End Function

        ''' <summary>Deletes the user's messages older than KeepDays.</summary>
        Public Shared Sub DeleteOldMessages(ByVal userId As Guid, ByVal conn As IDbConnection)
            DataAccess.Execute(conn, "DELETE FROM Messages WHERE user_id = @p0 AND date_created < @p1", userId, DateTime.Now.AddDays(-KeepDays))
        End Sub

    End Class

End Namespace
