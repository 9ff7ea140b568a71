' Moves the manager procedure form's data into a procedure row and sets up a procedure's related
' records. FillProcedureRow copies values from the general, additional and publication tabs, plus
' the appeals and measures, into a ManagerProcedure row. When a publication date is present, it
' hands off to UpdateFirstMeetingNotice. FindOrCreateContact resolves a contact by title and INN,
' and creates one when no title match exists. CopyAttachedFiles and CreateDefaultAccounts carry
' attached files and accounts from a source procedure to a new one, with three helpers adding the
' main, cash and own-funds accounts.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DB
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.Search.ContactSearchForm
Imports GALRIRIX.GARTARO.Domain
Imports System.IO
Imports System.Xaml
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports System.Web.Script.Serialization

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reuses the first returned contact whose lastname equals the title exactly. Otherwise it
    ''' creates a registry holder contact and stores the new id back in procedureContact.
    ''' </summary>
    Private Sub FindOrCreateContact(procedureContact As ManProcContact)
        ' ExistsByNameINN may return several candidates, and the loop reuses the first whose
        ' lastname equals the title.
        Dim ds As ContactDS = ContactBO.ExistsByNameINN(procedureContact.Title, procedureContact.INN, Nothing)
        Dim cdRow As ContactDS.ContactRow
        For Each r1 As ContactDS.ContactRow In ds.Contact
            If r1.lastname = procedureContact.Title Then
                procedureContact.ContactId = r1.contact_id
                Exit Sub
            End If
        Next
        ' The new row goes into the same dataset the lookup returned, so ds.Contact may still hold
        ' the non-matching candidates when ContactBO.Create receives it.
        cdRow = ds.Contact.NewContactRow
        cdRow.contact_id = Guid.NewGuid
        cdRow.type_id = GetGuid(ContactType.CreditorRegistryHolder)
        cdRow.bank_bik = procedureContact.BIK
        cdRow.lastname = procedureContact.Title
        ' The correspondent account (Korrschet) is kept in the middlename column.
        cdRow.middlename = procedureContact.Korrschet
        cdRow.phone = procedureContact.Phone
        cdRow.inn = procedureContact.INN
        cdRow.kpp = procedureContact.KPP
        cdRow.ogrn = procedureContact.OGRN
        cdRow.director = procedureContact.Director
        ' The same Address string is parsed into postcode, region, city and street parts twice,
        ' giving the first and second address column sets identical values.
        cdRow.post_index = Parser.GetPostIndex(procedureContact.Address)
        cdRow.region1 = Parser.GetRegion(procedureContact.Address)
        cdRow.city = Parser.GetCity(procedureContact.Address)
        cdRow.a_address = Parser.GetAddress(procedureContact.Address)
        cdRow.post_index2 = Parser.GetPostIndex(procedureContact.Address)
        cdRow.region2 = Parser.GetRegion(procedureContact.Address)
        cdRow.city2 = Parser.GetCity(procedureContact.Address)
        cdRow.a_address2 = Parser.GetAddress(procedureContact.Address)
        ds.Contact.AddContactRow(cdRow)

        ' ContactBO.Create returns the id that is stored on procedureContact, so callers read
        ' ContactId after this call in both the reuse and the create branch.
        procedureContact.ContactId = ContactBO.Create(ds, Nothing)
    End Sub


    ''' <summary>
    ''' Copies files from the source procedure's attached-files subfolder into the same-named
    ''' subfolder of the target procedure, overwriting files that have equal names.
    ''' </summary>
    Private Sub CopyAttachedFiles(sourceManProcId As Guid, targetManProcId As Guid)
        Dim arbitrdir As String = System.IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(sourceManProcId), "Приложенные файлы")
        Dim newdir As String = System.IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(targetManProcId), "Приложенные файлы")
        Dim AttachedDir = New DirectoryInfo(arbitrdir)
        Dim NewAttachedDir = New DirectoryInfo(newdir)
        ' The target folder is created even when the source folder is missing or empty, so the
        ' target always ends up with the subfolder; Create does nothing if the folder already
        ' exists.
        NewAttachedDir.Create()

        If AttachedDir.Exists AndAlso AttachedDir.GetFiles.Count > 0 Then
            ' GetFiles lists only the top level, so nested folders are not carried over. Each
            ' target path is formed by replacing the source folder prefix in the file's full name
            ' with the target folder.
            For Each f As FileInfo In AttachedDir.GetFiles
                f.CopyTo(f.FullName.Replace(arbitrdir, newdir), True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' RemoveHandler takes effect only when it names the same method that was attached, which is
    ''' why CloneMeasureEvent is paired with EditMeasure here.
    ''' </summary>
    Private Sub UnsubscribeEvents()

        RemoveHandler MeasureList.NewMeasureEvent, AddressOf AddMeasure
        RemoveHandler MeasureList.EditMeasureEvent, AddressOf EditMeasure
        RemoveHandler MeasureList.DeleteMeasureEvent, AddressOf DeleteMeasure
        RemoveHandler MeasureList.CloneMeasureEvent, AddressOf EditMeasure
        RemoveHandler MeasureList.OpenMailOutPropsEvent, AddressOf AddLinkedMeasure
        RemoveHandler MeasureList.OpenNewMailInFormEvent, AddressOf AddMeasureOfType
        RemoveHandler MeasureList.OpenMailInPropsEvent, AddressOf EditMeasureOfType
        MeasureList.RemoveAllHandlers()

        ' Any exception while detaching the subsidiary tab handlers, such as when SubsidiaryTab is
        ' Nothing, is swallowed so the teardown still completes.
        Try
            RemoveHandler SubsidiaryTab.ContentUpdated, AddressOf LoadSubsidiaryFlag
            RemoveHandler SubsidiaryTab.SubsidiaryFormOpenning, AddressOf ValidateDeclarationDate

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Заполняет поля
    ''' </summary>
    Private Function FillProcedureRow(ByRef procedureRow As ManagerProcedureDS.ManagerProcedureRow) As ManagerProcedureDS.ManagerProcedureRow

        ' Guid fields pass through Util.FormatGuid and the GuidType conversion in SetDbValue.
        ' Every column name string must match a column of the ManagerProcedure table.
        SetDbValue(procedureRow, "manager_id", Util.FormatGuid(_managerId), DBTypeEnum.GuidType)
        SetDbValue(procedureRow, "procedure_id", Util.FormatGuid(_procedureId), DBTypeEnum.GuidType)
        SetDbValue(procedureRow, "deptor_id", Util.FormatGuid(_deptorId2), DBTypeEnum.GuidType)

        SetDbValue(procedureRow, "declaration_date", _generalTab.DeclarationDate, DBTypeEnum.StringTypeShortDate)

        SetDbValue(procedureRow, "description", txtDescription.Text, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "notes", txtNote.Text, DBTypeEnum.StringType)

        ' Both verdict columns receive the court case number directly, bypassing SetDbValue.
        procedureRow.verdict_def_id = _generalTab.CourtCaseNumber
        procedureRow.verdict_id = _generalTab.CourtCaseNumber
        SetDbValue(procedureRow, "procedure_start", _generalTab.BeginFoundation.DocDate, DBTypeEnum.StringTypeShortDate)
        SetDbValue(procedureRow, "proc_start_resolute", _generalTab.BeginFoundation.ResoluteDate, DBTypeEnum.StringTypeShortDate)

        SetDbValue(procedureRow, "assigned_manager_date", _generalTab.ManagerAssingFoundation.DocDate, DBTypeEnum.StringTypeShortDate)
        SetDbValue(procedureRow, "assigned_manager_resolute", _generalTab.ManagerAssingFoundation.ResoluteDate, DBTypeEnum.StringTypeShortDate)

        ' beginFoundation stores the begin foundation's IsDefinition flag. appointFoundation
        ' stores whether the manager assignment reuses the begin foundation.
        SetDbValue(procedureRow, "beginFoundation", _generalTab.BeginFoundation.IsDefinition, DBTypeEnum.BooleanType)
        SetDbValue(procedureRow, "appointFoundation", _generalTab.ManagerAssingFoundation.AsBeginFoundation, DBTypeEnum.BooleanType)

        SetDbValue(procedureRow, "procedure_finish", _generalTab.FinishDate, DBTypeEnum.StringTypeShortDate)

        SetDbValue(procedureRow, "assigned_manager_date", _generalTab.ManagerAssingFoundation.DocDate, DBTypeEnum.StringTypeShortDate)

        If Not String.IsNullOrEmpty(_generalTab.CourtMeetingDate) Then

            ' Date and time are joined with a space and parsed with German culture, which expects
            ' day.month.year with dots and a 24-hour time. An empty meeting date leaves
            ' next_session_date unchanged, while a malformed one throws out of this method.
            procedureRow.next_session_date = Convert.ToDateTime(_generalTab.CourtMeetingDate + " " + _generalTab.CourtMeetingTime, System.Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
        End If

        SetDbValue(procedureRow, "procedure_continue", _generalTab.ContinueDate, DBTypeEnum.StringTypeShortDate)

        SetDbValue(procedureRow, "registryclose_date", _additionalTab.CreditorRegistryCloseDate, DBTypeEnum.StringTypeShortDate)

        ' An empty Guid means no holder was chosen, so the column is set to DBNull instead of a
        ' zero Guid; rosreestr_id below follows the same rule.
        If _additionalTab.CreditorRegistryHolder.ContactId = Guid.Empty Then
            procedureRow.Setowner_contact_idNull()
        Else
            SetDbValue(procedureRow, "owner_contact_id", Util.FormatGuid(_additionalTab.CreditorRegistryHolder.ContactId), DBTypeEnum.GuidType)
        End If
        SetDbValue(procedureRow, "contact_id", Util.FormatGuid(_generalTab.Court.ContactId), DBTypeEnum.GuidType)


        If _additionalTab.Rosreestr.ContactId = Guid.Empty Then
            procedureRow.Setrosreestr_idNull()
        Else
            SetDbValue(procedureRow, "rosreestr_id", Util.FormatGuid(_additionalTab.Rosreestr.ContactId), DBTypeEnum.GuidType)
        End If

        SetDbValue(procedureRow, "judge_name", _generalTab.Judge.Title, DBTypeEnum.StringType)

        ' When the declarant is the debtor ("Должник"), both declarant columns are written empty.
        ' Otherwise the id is written only for a non-empty Guid, and the name always comes from
        ' the title.
        If _generalTab.Declarant.ContactType = "Должник" Then
            SetDbValue(procedureRow, "declarant_id", "", DBTypeEnum.GuidType)
            SetDbValue(procedureRow, "declarant_name", String.Empty, DBTypeEnum.StringType)
        Else
            If _generalTab.Declarant.ContactId = Guid.Empty Then
                SetDbValue(procedureRow, "declarant_id", "", DBTypeEnum.GuidType)
            Else
                SetDbValue(procedureRow, "declarant_id", _generalTab.Declarant.ContactId.ToString(), DBTypeEnum.GuidType)
            End If
            SetDbValue(procedureRow, "declarant_name", _generalTab.Declarant.Title, DBTypeEnum.StringType)
        End If

        SetDbValue(procedureRow, "newspaper_no", _publishInfoTab.NewsPaperNumber, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "poster_no", _publishInfoTab.NewsPaperMessageNumber, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "publication_date", _publishInfoTab.NewsPaperPublishDate, DBTypeEnum.StringTypeShortDate)

        ' This call comes after publication_date has been set, because UpdateFirstMeetingNotice
        ' checks that column on the row.
        If Not String.IsNullOrEmpty(_publishInfoTab.NewsPaperPublishDate) Then
            UpdateFirstMeetingNotice(procedureRow)
        End If

        ' Unlike the holder and Rosreestr ids, the newspaper id is passed as a string even when it
        ' is an empty Guid.
        SetDbValue(procedureRow, "newspaper_contact_id", _publishInfoTab.NewsPaper.ContactId.ToString(), DBTypeEnum.GuidType)

        SetDbValue(procedureRow, "ensurence_dop_name", _additionalTab.InsuranceCompanyAdditional, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "ensurence_dop_number", _additionalTab.InsuranceDateNumberAdditional, DBTypeEnum.StringType)

        SetDbValue(procedureRow, "managerfee", _additionalTab.ManagerFee, DBTypeEnum.DecimalType)
        SetDbValue(procedureRow, "managerfee_date", _additionalTab.ManagerFeeDate, DBTypeEnum.StringTypeShortDate)
        SetDbValue(procedureRow, "mask_mail_in", _additionalTab.MaskMailIn, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "mask_mail_out", _additionalTab.MaskMailOut, DBTypeEnum.StringType)

        SetDbValue(procedureRow, "fedresurs_date", _publishInfoTab.FedresursPublishDate, DBTypeEnum.StringTypeShortDate)
        SetDbValue(procedureRow, "fedresurs_number", _publishInfoTab.FedresursMessageNumber, DBTypeEnum.StringType)

        SetDbValue(procedureRow, "inventory_data", _additionalTab.InventoryInfo, DBTypeEnum.StringType)
        SetDbValue(procedureRow, "estimate_data", _additionalTab.EstimateInfo, DBTypeEnum.StringType)



        ' Appeals are serialized to JSON as they are, while measures are first converted with
        ' ToReportItems, so the stored measure JSON has the report item shape.
        Dim serializer As New JavaScriptSerializer
        SetDbValue(procedureRow, "appeals", serializer.Serialize(_appeals), DBTypeEnum.StringType)
        SetDbValue(procedureRow, "measure", serializer.Serialize(ToReportItems(_measures)), DBTypeEnum.StringType)

        ' The plan approval flag is written only when the procedure has an RD plan; otherwise the
        ' column keeps its earlier value.
        If _hasRdPlan Then
            SetDbValue(procedureRow, "rd_plan_is_approved", _generalTab.PlanApproved, DBTypeEnum.BooleanType)
        End If

        ' This needs _managerProcedureData to hold at least one ManagerProcedure row, and the
        ' project group is copied from its first row rather than from the form.
        SetDbValue(procedureRow, "project_group_id", _managerProcedureData.ManagerProcedure(0).project_group_id, DBTypeEnum.GuidType)

        Return procedureRow
    End Function

    ''' <summary>
    ''' Refreshes the first meeting notice through MessageBO, but only for final reparations
    ''' procedures that have a publication date. Any failure, including a connection error, is
    ''' logged and not rethrown, so saving the row continues.
    ''' </summary>
    Private Sub UpdateFirstMeetingNotice(procedureRow As ManagerProcedureDS.ManagerProcedureRow)
        Try
            If procedureRow.procedure_id = GetGuid(ManagerProcedureType.FinalReparations) AndAlso
                    Not procedureRow.Ispublication_dateNull() Then
                Dim m_Conn As IDbConnection
                m_Conn = GetConnectionByConfig()
                Try
                    ' The connection opened here is closed in Finally, so it is released even when
                    ' CheckFirstMeetingForRi throws.
                    DB.OpenDbConnection(m_Conn)
                    MessageBO.CheckFirstMeetingForRi(procedureRow, _deptorRow, GartaroState.CurrentUser.Id, m_Conn)
                Finally
                    m_Conn.Close()
                End Try
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при обновлении уведомления о собрании", ex)
        End Try

    End Sub


    ''' <summary>
    ''' With no source accounts, or in form mode 1, the three default accounts are created.
    ''' Otherwise every source account is copied with its start balance into _manProcId, and a
    ''' default is added only for each of groups 1, 2 and 0 that the source lacks. Example: a source
    ''' holding groups 1 and 2 yields two copies plus a new own-funds account.
    ''' </summary>
    Private Sub CreateDefaultAccounts(sourceManProcId As Guid, created_procedure_id As Guid)
        ' The created procedure must already be stored; its first row supplies the manproc_id for
        ' every new account.
        Dim createdProcedure = ManagerProcedureBO.GetByManProcId(created_procedure_id).ManagerProcedure(0)

        Dim sourceAccounts = AccountBO.GetAll(sourceManProcId)

        If sourceAccounts.Account.Count = 0 OrElse _formMode = 1 Then
            AddMainAccount(createdProcedure, sourceAccounts)
            AddCashAccount(createdProcedure, sourceAccounts)
            AddOwnFundsAccount(createdProcedure, sourceAccounts)
        Else
            For Each g In sourceAccounts.Account
                AccountBO.CopyAccountWithStartBalance(g, _manProcId)
            Next

            If sourceAccounts.Account.FirstOrDefault(Function(n) n.account_group = 1) Is Nothing Then
                AddMainAccount(createdProcedure, sourceAccounts)
            End If
            If sourceAccounts.Account.FirstOrDefault(Function(n) n.account_group = 2) Is Nothing Then
                AddCashAccount(createdProcedure, sourceAccounts)
            End If
            If sourceAccounts.Account.FirstOrDefault(Function(n) n.account_group = 0) Is Nothing Then
                AddOwnFundsAccount(createdProcedure, sourceAccounts)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The three Add helpers differ only in name, group and flags: group 1 is the main account
    ''' (is_main, in report), group 2 is the cash account (in report), and group 0 is the manager's
    ''' own funds (kept out of reports). Each adds its row to the passed dataset, which may already
    ''' contain source account rows, and then calls AccountBO.Create with 0D.
    ''' </summary>
    Private Sub AddMainAccount(procedureRow As ManagerProcedureDS.ManagerProcedureRow, accounts As AccountDS)

        Dim a1 = AccountBO.NewAccountRow(accounts)
        a1.manproc_id = procedureRow.manproc_id
        a1.inreport = True
        a1.account_name = "Основной"
        a1.account_group = 1
        a1.is_main = True

        accounts.Account.AddAccountRow(a1)
        AccountBO.Create(accounts, 0D, Nothing)
    End Sub

    ''' <summary>
    ''' Creates the group 2 cash account, which is included in reports but is not the main account.
    ''' </summary>
    Private Sub AddCashAccount(procedureRow As ManagerProcedureDS.ManagerProcedureRow, accounts As AccountDS)

        Dim a1 = AccountBO.NewAccountRow(accounts)
        a1.manproc_id = procedureRow.manproc_id
        a1.inreport = True
        a1.account_name = "Касса"
        a1.account_group = 2
        a1.is_main = False

        accounts.Account.AddAccountRow(a1)
        AccountBO.Create(accounts, 0D, Nothing)
    End Sub

    ''' <summary>
    ''' Creates the group 0 own-funds account, the only default account with inreport set to False.
    ''' </summary>
    Private Sub AddOwnFundsAccount(procedureRow As ManagerProcedureDS.ManagerProcedureRow, accounts As AccountDS)

        Dim a1 = AccountBO.NewAccountRow(accounts)
        a1.manproc_id = procedureRow.manproc_id
        a1.inreport = False
        a1.account_name = "Собственные средства АУ"
        a1.account_group = 0
        a1.is_main = False

        accounts.Account.AddAccountRow(a1)
        AccountBO.Create(accounts, 0D, Nothing)
    End Sub

End Class
End Namespace
