Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.Model.DataExchange
Imports GARTARO.Data.CS.ProcedureRegister.Model

Namespace GARTARO.Data.CS.ProcedureRegister
''' <summary>
''' Writes a procedure's registration (ProcedureRegistrar). A procedure picked from the list first
''' gets temporary records (a procedure of type Temp and its debtor) that the data exchange fills;
''' saving turns them into the registered procedure. A procedure typed in is registered new.
''' </summary>
Public Class ProcedureRegisterBO
    Private ReadOnly _connection As IDbConnection
    Private ReadOnly _managerId As Guid

    Public Sub New(connection As IDbConnection, managerId As Guid)
        _connection = connection
        _managerId = managerId
    End Sub

    Public Function CreateTempRecords(managerId As Guid) As TempRecordsContainer
        Dim debtors As New DeptorDS()
        Dim debtor = DeptorBO.NewDeptorRow(debtors)
        debtors.Deptor.AddDeptorRow(debtor)
        debtor.manager_id = managerId
        debtor.name = "Регистрируемая процедура"
        DeptorBO.Create(debtors)
        Dim procedures As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
        procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
        procedure.manager_id = managerId
        procedure.deptor_id = debtor.deptor_id
        procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Temp)
        ManagerProcedureBO.Create(procedures)
        Return New TempRecordsContainer() With {.ManagerId = managerId, .DebtorId = debtor.deptor_id, .ManProcId = procedure.manproc_id}
    End Function

    ''' <summary>Puts the temporary procedure and its debtor under the registration's manager.</summary>
    Public Function UpdateTempRecordsId(info As CourtProcedureInfo, tempRecords As TempRecordsContainer) As TempRecordsContainer
        DataAccess.Execute("UPDATE ManagerProcedure SET manager_id = @p0 WHERE manproc_id = @p1", Nothing, info.ManagerId, tempRecords.ManProcId)
        DataAccess.Execute("UPDATE Deptor SET manager_id = @p0 WHERE deptor_id = @p1", Nothing, info.ManagerId, tempRecords.DebtorId)
        tempRecords.ManagerId = info.ManagerId
        Return tempRecords
    End Function

    ''' <summary>Writes the debtor's data and the case number, which the data exchange looks the case up by.</summary>
    Public Sub UpdateDebtorProcedure(info As CourtProcedureInfo)
        Dim debtors = DeptorBO.GetById(info.Debtor.Id)
        FillDebtor(debtors.Deptor(0), info)
        DeptorBO.Update(debtors)
        DataAccess.Execute("UPDATE ManagerProcedure SET verdict_id = @p0 WHERE manproc_id = @p1", Nothing, info.OrderNumber, info.ManProcId)
    End Sub

    ''' <summary>Deletes the temporary procedure with all that hangs on it, and its debtor when no other procedure has it.</summary>
    Public Sub DeleteTempRecords(tempRecords As TempRecordsContainer)
        Dim procedures = ManagerProcedureBO.GetByManProcId(tempRecords.ManProcId)
        If procedures.ManagerProcedure.Count > 0 Then
            Dim row = procedures.ManagerProcedure(0)
            ManagerProcedureBO.CascadeDelete(row.manager_id, row.procedure_id, row.deptor_id, Nothing)
        End If
        If ManagerProcedureBO.GetByDeptorId(tempRecords.DebtorId).ManagerProcedure.Count = 0 Then DeptorBO.Delete(tempRecords.DebtorId)
    End Sub

    Public Sub DeleteProcedureFolder(manProcId As Guid)
        Dim path = FileStorageBO.GetProcedureFolderPath(manProcId)
        If Not String.IsNullOrEmpty(path) AndAlso IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
    End Sub

    ''' <summary>Keeps the chosen exchange as the user's settings and marks what the procedure hands on.</summary>
    Public Sub UpdateDataExchangeSettings(settings As DataExchangeSettingsExtended, userId As Guid, tempRecords As TempRecordsContainer)
        UserBO.UpdateUserDataExchangeOptions(userId, DataExchangeSettingsSerializer.SerializeSettings(settings))
        Dim exchange = DataExchangeBO.GetByManprocId(tempRecords.ManProcId)
        If exchange.DataExchange.Count = 0 Then Return
        exchange.DataExchange(0).is_use_access_available = settings.BankroTechAccept
        exchange.DataExchange(0).is_use_data_mart = settings.DatamartAccept
        DataExchangeBO.UpdateManagerProcedure(exchange)
    End Sub

    ''' <summary>Creates the debtor and the procedure from the form's data; their ids go back into info.</summary>
    Public Sub RegisterNewProcedure(info As CourtProcedureInfo, userId As Guid, isEnterprise As Boolean)
        ' The new debtor counts against the licence's limit of the manager's debtors.
        If Not Global.CreditorClaims.ProcedureSelectionForm.IsCheckLicenzeLimit(info.ManagerId) Then
            Throw New InvalidOperationException(Global.CreditorClaims.ProcedureSelectionForm.LicenceLimitWarning)
        End If
        Dim trans = _connection.BeginTransaction()
        Try
            Dim debtors As New DeptorDS()
            Dim debtor = DeptorBO.NewDeptorRow(debtors)
            debtors.Deptor.AddDeptorRow(debtor)
            debtor.manager_id = info.ManagerId
            FillDebtor(debtor, info)
            DeptorBO.Create(debtors, trans)
            Dim procedures As New ManagerProcedureDS()
            Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
            procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
            procedure.manager_id = info.ManagerId
            procedure.deptor_id = debtor.deptor_id
            FillProcedure(procedure, info, isEnterprise)
            ManagerProcedureBO.Create(procedures, trans)
            DataAccess.Execute("INSERT INTO UserProcedure (user_id, manproc_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", trans, userId, procedure.manproc_id)
            trans.Commit()
            info.Debtor.Id = debtor.deptor_id
            info.ManProcId = procedure.manproc_id
        Catch
            trans.Rollback()
            Throw
        End Try
        DataExchangeBO.CreateNew(info.ManProcId)
    End Sub

    ''' <summary>Turns the temporary procedure into the registered one with the form's data.</summary>
    Public Sub UpdateDebtorAndSaveProcedure(info As CourtProcedureInfo, isEnterprise As Boolean, userId As Guid)
        Dim debtors = DeptorBO.GetById(info.Debtor.Id)
        FillDebtor(debtors.Deptor(0), info)
        Dim procedures = ManagerProcedureBO.GetByManProcId(info.ManProcId)
        FillProcedure(procedures.ManagerProcedure(0), info, isEnterprise)
        Dim trans = _connection.BeginTransaction()
        Try
            DeptorBO.Update(debtors, trans)
            ManagerProcedureBO.Update(procedures, trans)
            DataAccess.Execute("INSERT INTO UserProcedure (user_id, manproc_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", trans, userId, info.ManProcId)
            trans.Commit()
        Catch
            trans.Rollback()
            Throw
        End Try
    End Sub

    Private Shared Sub FillDebtor(debtor As DeptorDS.DeptorRow, info As CourtProcedureInfo)
        Dim d = info.Debtor
        debtor.name = d.ShortName
        debtor.fullname = If(String.IsNullOrEmpty(d.FullName), d.ShortName, d.FullName)
        debtor.inn = d.Inn
        debtor.ogrn = d.Ogrn
        debtor.snils = d.Snils
        debtor.last_name = d.LastName
        debtor.first_name = d.FirstName
        debtor.middle_name = d.MiddleName
        debtor.manager_lastname = d.LeaderLastName
        debtor.manager_firstname = d.LeaderFirstName
        debtor.manager_middlename = d.LeaderMiddleName
        If d.Address IsNot Nothing Then
            debtor.post_index = d.Address.PostIndex
            debtor.region1 = d.Address.Subject
            debtor.city = d.Address.City
            debtor.a_address = If(String.IsNullOrEmpty(d.Address.Street), d.Address.AddressString, d.Address.Street)
        End If
    End Sub

    ''' <summary>The dates come as text (dd.MM.yyyy); one that doesn't read as a date is left unset.</summary>
    Private Shared Sub FillProcedure(procedure As ManagerProcedureDS.ManagerProcedureRow, info As CourtProcedureInfo, isEnterprise As Boolean)
        procedure.procedure_id = info.ProcedureType
        procedure.verdict_id = info.OrderNumber
        procedure.judge_name = info.JudgeName
        If info.CourtID = Guid.Empty AndAlso Not String.IsNullOrWhiteSpace(info.CourtName) Then info.CourtID = FindOrCreateCourt(info.CourtName.Trim())
        If info.CourtID <> Guid.Empty Then procedure.contact_id = info.CourtID
        Dim value As Date
        ' The court's order that opens the procedure appoints the manager.
        If TryParseDate(info.OrderDate, value) Then
            procedure.procedure_start = value
            If procedure.Isassigned_manager_dateNull() Then procedure.assigned_manager_date = value
        End If
        If TryParseDate(info.NextSessionDate, value) Then
            procedure.next_session_date = value.AddHours(If(info.NextSessionTimeHours, 0)).AddMinutes(If(info.NextSessionTimeMinutes, 0))
        End If
        If TryParseDate(info.FinishDate, value) Then procedure.procedure_finish = value
        If isEnterprise AndAlso procedure.Isproject_group_idNull() Then
            Dim group = Global.GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetDefaultProjectGroup()
            If group IsNot Nothing Then procedure.project_group_id = group.Id
        End If
    End Sub

    ''' <summary>The court of the name (the one so named before one whose name holds it); a court contact of that name when there is none.</summary>
    Private Shared Function FindOrCreateCourt(name As String) As Guid
        Dim courts = ContactBO.GetContactByNameByType(name, DBCommon.ContactType.court).Contact
        Dim court = If(courts.FirstOrDefault(Function(c) String.Equals(c.lastname, name, StringComparison.OrdinalIgnoreCase)), courts.FirstOrDefault())
        If court IsNot Nothing Then Return court.contact_id
        Dim contacts As New ContactDS()
        Dim row = ContactBO.NewContactRow(contacts)
        contacts.Contact.AddContactRow(row)
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.court)
        row.lastname = name
        Return ContactBO.Create(contacts)
    End Function

    Private Shared Function TryParseDate(text As String, ByRef value As Date) As Boolean
        Return Date.TryParse(text, Globalization.CultureInfo.GetCultureInfo("ru-RU"), Globalization.DateTimeStyles.None, value)
    End Function
End Class
End Namespace
