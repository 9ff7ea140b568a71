' Opens the application's property dialogs for a debtor, an arbitration manager, a procedure or a
' court contact, all found from one manager-procedure id, so that Fedresurs message preparation
' can use the edited data. When a dialog closes with OK, the edited data rows are mapped into
' Fedresurs model objects by the private GetModel functions, and the result is returned as a JSON
' string. A cancelled dialog, a missing court contact or any caught exception all give an empty
' string, and exceptions are logged through the shared Logger. The short procedure name, looked up
' from procedure_id (for example "РД" or "РИ"), decides which debtor and manager fields are filled
' and how they are worded.
Imports GARTARO.Data.CS.FedresursMessages.Interfaces
Imports GARTARO.Data.CS.FedresursMessages.Model
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports App.ClipboardParsing
Imports CourtRecords

Namespace CreditorClaims
''' <summary>
''' Implements the bridge interface by pairing each dialog with its row-to-model mapping; the class
''' keeps no instance state, so calls do not depend on each other's order.
''' </summary>
Public Class PropsBridge
    Implements IFedresursMessagePrepareBridge
    ''' <summary>
    ''' Shared by every Catch block in the class, so each bridge failure is logged under this type's
    ''' logger name.
    ''' </summary>
    Public Shared Logger As ILog = LogManager.GetLogger(GetType(PropsBridge))
    ''' <summary>
    ''' Открытие формы свойств должника
    ''' </summary>
    Public Function OpenDebtorProps(mp_id As Guid) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            ' The dialog runs modally, so this call blocks until the user closes it; only an OK
            ' result produces JSON.
            Dim debtorForm As New DebtorPropertiesForm(mp_id)
            If debtorForm.ShowDialog() = DialogResult.OK Then
                ' The procedure type is read again from the database after the dialog, from the
                ' first ManagerProcedure row for mp_id. If no row exists, the indexer throws and
                ' the Catch below returns an empty string.
                Dim proc As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManagerProcedureBO.GetByManProcId(mp_id).ManagerProcedure(0).procedure_id))
                ' The debtor model is wrapped in DebtorPropsResult before serialization, so
                ' callers receive a wrapper object and not a bare Debtor.
                Return JsonConvert.SerializeObject(New DebtorPropsResult(Of GARTARO.Data.CS.FedresursMessages.Model.Debtor)(GetModelDebtor(debtorForm.DebtorRow, proc)))
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        ' Reached on Cancel as well as after a logged exception; callers cannot tell these two
        ' cases apart.
        Return String.Empty
    End Function

    Public Function OpenDebtorProps(mp_id As Guid, sectionName As String) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            ' Same flow as the overload above, except that sectionName is handed to the form's
            ' constructor.
            Dim debtorForm As New DebtorPropertiesForm(mp_id, sectionName)
            If debtorForm.ShowDialog() = DialogResult.OK Then
                ' The sectionName argument only reaches the form. The model is built from the
                ' procedure type stored for mp_id, read after the dialog closes.
                Dim proc As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManagerProcedureBO.GetByManProcId(mp_id).ManagerProcedure(0).procedure_id))
                Return JsonConvert.SerializeObject(New DebtorPropsResult(Of GARTARO.Data.CS.FedresursMessages.Model.Debtor)(GetModelDebtor(debtorForm.DebtorRow, proc)))
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Формирование модели данных должника
    ''' </summary>
    Private Function GetModelDebtor(debtorRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow, procedureName As String) As GARTARO.Data.CS.FedresursMessages.Model.Debtor
        ' Null Ogrn, Inn and Snils columns leave those model fields unset. The procedureName argument
        ' is the short procedure name and decides which personal-debtor fields are filled.
        Dim mod_Debtor As New GARTARO.Data.CS.FedresursMessages.Model.Debtor()

        ' Identifiers are copied only when present, so a null column leaves the model property at
        ' whatever the Debtor constructor set.
        If Not debtorRow.IsogrnNull Then
            mod_Debtor.Ogrn = debtorRow.ogrn
        End If

        If Not debtorRow.IsinnNull Then
            mod_Debtor.Inn = debtorRow.inn
        End If


        If Not debtorRow.IssnilsNull Then
            mod_Debtor.Snils = debtorRow.snils
        End If

        ' Address parts default to empty strings so that GetFullAddress and the all-empty check
        ' below never see a null column.
        Dim indexDeb As String = String.Empty
        Dim region1Deb As String = String.Empty
        Dim cityDeb As String = String.Empty
        Dim addressDeb As String = String.Empty

        If Not debtorRow.Ispost_indexNull Then
            indexDeb = debtorRow.post_index
        End If

        If Not debtorRow.Isregion1Null Then
            region1Deb = debtorRow.region1
        End If

        If Not debtorRow.IscityNull Then
            cityDeb = debtorRow.city
        End If

        If Not debtorRow.Isa_addressNull Then
            addressDeb = debtorRow.a_address
        End If

        ' Only "РД" and "РИ" set IsAddressFact. Every other procedure name builds the address from
        ' the four parts and leaves IsAddressFact as the model constructor set it.
        If ((procedureName = "РД") OrElse (procedureName = "РИ")) Then
            ' True only when all four registration-address parts are empty. In that case the
            ' free-text region2 column is used and the address is flagged as factual.
            If (((String.IsNullOrEmpty(indexDeb)) And (String.IsNullOrEmpty(region1Deb))) And (String.IsNullOrEmpty(cityDeb))) And (String.IsNullOrEmpty(addressDeb)) Then
                If debtorRow.Isregion2Null Then
                    mod_Debtor.Address = String.Empty
                Else
                    mod_Debtor.Address = debtorRow.region2
                End If
                mod_Debtor.IsAddressFact = True
            Else
                ' Example: a row with post_index, region1, city and a_address set gives an address
                ' from GetFullAddress(index, region, city, address), with IsAddressFact False.
                mod_Debtor.Address = StringUtils.GetFullAddress(indexDeb, region1Deb, cityDeb, addressDeb)
                mod_Debtor.IsAddressFact = False
            End If
        Else
            mod_Debtor.Address = StringUtils.GetFullAddress(indexDeb, region1Deb, cityDeb, addressDeb)
        End If

        Dim lastNameDeb As String
        Dim firstNameDeb As String
        Dim middleNameDeb As String
        ' Only the personal procedures "РД" and "РИ" build Title from the name parts. For any
        ' other procedure, Title is cleared here and may be refilled from the name column in the
        ' Select below.
        If ((procedureName = "РД") OrElse (procedureName = "РИ")) Then
            lastNameDeb = String.Empty
            firstNameDeb = String.Empty
            middleNameDeb = String.Empty
            If Not debtorRow.Islast_nameNull Then
                lastNameDeb = debtorRow.last_name
            End If

            If Not debtorRow.Isfirst_nameNull Then
                firstNameDeb = debtorRow.first_name
            End If

            If Not debtorRow.Ismiddle_nameNull Then
                middleNameDeb = debtorRow.middle_name
            End If
            ' Name parts missing from the row are passed as empty strings, so FullName always
            ' receives three non-null arguments.
            mod_Debtor.Title = StringUtils.FullName(firstNameDeb, middleNameDeb, lastNameDeb)
        Else
            mod_Debtor.Title = String.Empty
        End If
        ' The case form of TitleRodPadezh depends on the procedure: genitive for "РД", nominative
        ' for "РИ". For all other procedures the organisation name column supplies both titles.
        Select Case procedureName
            Case "РД"
                If String.IsNullOrEmpty(mod_Debtor.Title) Then
                    mod_Debtor.TitleRodPadezh = String.Empty
                Else
                    ' The sex column is converted to Boolean and negated before being passed as
                    ' the third argument; GetFIOToPadezh is skipped entirely when Title is empty.
                    mod_Debtor.TitleRodPadezh = ExclusionWordsName.GetFIOToPadezh(mod_Debtor.Title, Padezh.Rod, Not CBool(debtorRow.sex))
                End If
            Case "РИ"
                If String.IsNullOrEmpty(mod_Debtor.Title) Then
                    mod_Debtor.TitleRodPadezh = String.Empty
                Else
                    ' Despite the property name, "РИ" stores the nominative form
                    ' (Padezh.Immenitelniy) here and not the genitive.
                    mod_Debtor.TitleRodPadezh = ExclusionWordsName.GetFIOToPadezh(mod_Debtor.Title, Padezh.Immenitelniy, Not CBool(debtorRow.sex))
                End If
            Case Else
                If debtorRow.IsnameNull Then
                    mod_Debtor.Title = String.Empty
                    mod_Debtor.TitleRodPadezh = String.Empty
                Else
                    ' Both Title and TitleRodPadezh receive the same genitive form of the name
                    ' column. For example, a name X gives GetTextToPadezh(X, Padezh.Rod) in both
                    ' fields.
                    mod_Debtor.Title = StringUtils.GetTextToPadezh(debtorRow.name, Padezh.Rod)
                    mod_Debtor.TitleRodPadezh = StringUtils.GetTextToPadezh(debtorRow.name, Padezh.Rod)
                End If
        End Select


        Dim listPreviousFIODeb As String = String.Empty
        ' PreviousNames starts empty for every procedure. It is replaced only for "РД" or "РИ"
        ' when previous_fio_list is non-null and non-empty and the built formulation is also
        ' non-empty.
        mod_Debtor.PreviousNames = String.Empty
        If ((procedureName = "РД") OrElse (procedureName = "РИ")) Then
            If Not debtorRow.Isprevious_fio_listNull Then
                If Not String.IsNullOrEmpty(debtorRow.previous_fio_list) Then
                    ' The whole row is passed, not just previous_fio_list, so the formulation is
                    ' built by PreviousFIOFormulation from whatever row columns it reads.
                    listPreviousFIODeb = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, True)
                    If Not String.IsNullOrEmpty(listPreviousFIODeb) Then
                        mod_Debtor.PreviousNames = listPreviousFIODeb
                    End If
                End If
            End If
        End If

        If ((procedureName = "РД") OrElse (procedureName = "РИ")) Then
            If Not debtorRow.Isdate_birthNull Then
                ' ToShortDateString formats the date with the current thread culture, so the JSON
                ' text depends on the machine's regional settings.
                mod_Debtor.BirthDate = debtorRow.date_birth.ToShortDateString
            End If
            If Not debtorRow.Isplace_birthNull Then
                mod_Debtor.BirthPlace = debtorRow.place_birth
            End If
        Else
            ' Non-personal procedures always send empty birth fields. For "РД" or "РИ", a null
            ' date or place leaves that field at the model's default.
            mod_Debtor.BirthDate = String.Empty
            mod_Debtor.BirthPlace = String.Empty
        End If

        Return mod_Debtor
    End Function


    ''' <summary>
    ''' Открытие формы свойств арбитражного управляющего
    ''' </summary>
    Public Function OpenManagerProps(mp_id As Guid) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            ' The procedure row is loaded before the dialog opens. Its manager_id selects the
            ' manager to edit, and its procedure_id is reused after OK to choose the role wording.
            Dim ManagerPropsRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(mp_id).ManagerProcedure(0)
            Dim man_id As Guid = ManagerPropsRow.manager_id

            ' This overload passes False as the form's second argument, while the overload below
            ' passes sectionName.
            Dim managerForm As New ManagerEditForm(man_id, False)
            If managerForm.ShowDialog() = DialogResult.OK Then
                Dim proc As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManagerPropsRow.procedure_id))

                ' managerForm.ManagerPropsRow is the form's ManagerRow, unlike the local
                ' ManagerPropsRow, which is a ManagerProcedureRow. Both the manager model and the
                ' SRO model are built from the form's row.
                Dim mod_Manager As GARTARO.Data.CS.FedresursMessages.Model.Manager = GetModelManager(managerForm.ManagerPropsRow, proc)
                Dim mod_ManagerSRO As ManagerSRO = GetModelManagerSRO(managerForm.ManagerPropsRow, proc)
                ' The manager and SRO models are serialized together in one ManagerInfo wrapper.
                Return JsonConvert.SerializeObject(New ManagerInfo(Of GARTARO.Data.CS.FedresursMessages.Model.Manager, ManagerSRO)(mod_Manager, mod_ManagerSRO))
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
        End Try
        Return String.Empty
    End Function
    Public Function OpenManagerProps(mp_id As Guid, sectionName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            Dim ManagerPropsRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(mp_id).ManagerProcedure(0)
            Dim man_id As Guid = ManagerPropsRow.manager_id

            ' Same flow as the overload above, except that sectionName is handed to
            ' ManagerEditForm in place of False.
            Dim managerForm As New ManagerEditForm(man_id, sectionName)
            If managerForm.ShowDialog() = DialogResult.OK Then
                Dim proc As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManagerPropsRow.procedure_id))

                Dim mod_Manager As GARTARO.Data.CS.FedresursMessages.Model.Manager = GetModelManager(managerForm.ManagerPropsRow, proc)
                Dim mod_ManagerSRO As ManagerSRO = GetModelManagerSRO(managerForm.ManagerPropsRow, proc)
                Return JsonConvert.SerializeObject(New ManagerInfo(Of GARTARO.Data.CS.FedresursMessages.Model.Manager, ManagerSRO)(mod_Manager, mod_ManagerSRO))
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the manager's full name, INN, formatted SNILS, role phrase and postal address. The
    ''' role phrase depends on procedureName and on the sex column.
    ''' </summary>
    Private Function GetModelManager(managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow, procedureName As String) As GARTARO.Data.CS.FedresursMessages.Model.Manager
        Dim mod_Manager As New GARTARO.Data.CS.FedresursMessages.Model.Manager()

        Dim lastNameArb As String = String.Empty
        Dim firstNameArb As String = String.Empty
        Dim middleNameArb As String = String.Empty

        If Not managerRow.IslastnameNull Then
            lastNameArb = managerRow.lastname
        End If

        If Not managerRow.IsfirstnameNull Then
            firstNameArb = managerRow.firstname
        End If

        If Not managerRow.IsmiddlenameNull Then
            middleNameArb = managerRow.middlename
        End If

        mod_Manager.FullName = StringUtils.FullName(firstNameArb, middleNameArb, lastNameArb)

        If Not managerRow.IsinnNull Then
            mod_Manager.Inn = managerRow.inn
        End If

        ' A null SNILS becomes an empty string. A present SNILS is passed through
        ' StringUtils.FormatSnils and not copied as stored.
        If managerRow.IssnilsNull Then
            mod_Manager.Snils = String.Empty
        Else
            mod_Manager.Snils = StringUtils.FormatSnils(managerRow.snils)
        End If

        ' Maps the short procedure name to the manager's role phrase. Any name not listed falls
        ' back to the same wording as "КП" and "ОД".
        Select Case procedureName

            Case "Н", "ВУ"

                mod_Manager.Role = "Временным управляющим утвержден"

            Case "КП", "ОД"

                mod_Manager.Role = "Конкурсным управляющим утвержден"

            Case "РД", "РИ"

                mod_Manager.Role = "Финансовым управляющим утвержден"

            Case Else

                mod_Manager.Role = "Конкурсным управляющим утвержден"
        End Select

        ' A False sex value appends the feminine ending and a space, and True appends only a
        ' space. Example: "РД" with sex False gives "Финансовым управляющим утверждена ".
        If Not managerRow.sex Then
            mod_Manager.Role += "а "
        Else
            mod_Manager.Role += " "
        End If


        ' The separate c_address column wins whenever it is not null. Otherwise the postal address
        ' is assembled from the a_ columns, which are read without null checks.
        If managerRow.Isc_addressNull Then
            mod_Manager.PostAddress = StringUtils.GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
        Else
            mod_Manager.PostAddress = managerRow.c_address
        End If
        Return mod_Manager
    End Function

    ''' <summary>
    ''' Fills the SRO title, INN, OGRN and address from the manager row. Every null SRO column
    ''' becomes an empty string, so no field is left unset.
    ''' </summary>
    Private Function GetModelManagerSRO(managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow, procedureName As String) As GARTARO.Data.CS.FedresursMessages.Model.ManagerSRO
        Dim mod_ManagerSRO As New GARTARO.Data.CS.FedresursMessages.Model.ManagerSRO()

        If Not managerRow.IsshortsroNull Then
            ' The column is read through the untyped DataRow indexer with ToString, then converted
            ' to the genitive case.
            mod_ManagerSRO.Title = StringUtils.GetTextToPadezh(CType(managerRow, DataRow)("shortsro").ToString, Padezh.Rod)
        Else
            ' When there is no short SRO name, the title comes from the memberof column through
            ' ManagerBO.GetSroNameToPadezh, again in the genitive case.
            mod_ManagerSRO.Title = BO.ManagerBO.GetSroNameToPadezh(CType(managerRow, DataRow)("memberof").ToString, Padezh.Rod)
        End If

        If Not managerRow.Issro_innNull Then
            mod_ManagerSRO.Inn = managerRow.sro_inn
        Else
            mod_ManagerSRO.Inn = String.Empty
        End If

        If Not managerRow.Issro_ogrnNull Then
            mod_ManagerSRO.Ogrn = managerRow.sro_ogrn
        Else
            mod_ManagerSRO.Ogrn = String.Empty
        End If

        If Not managerRow.Issro_addressNull Then
            mod_ManagerSRO.Address = managerRow.sro_address
        Else
            mod_ManagerSRO.Address = String.Empty
        End If
        Return mod_ManagerSRO
    End Function

    Public Function OpenManagerProcedureProps(mp_id As Guid, sectionName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProcedureProps
        Try
            ' The procedure dialog is opened with the caller's sectionName. After OK, every model
            ' is built from the form's ManagerProcedurePropsRow, not from a fresh database read.
            Dim newWE As New ManagerProcedureForm(mp_id, sectionName)
            If newWE.ShowDialog() = DialogResult.OK Then
                Dim procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow = newWE.ManagerProcedurePropsRow
                ' Each helper maps one part of the same procedure row, and the parts are combined
                ' into a single MessageData object below.
                Dim mod_MessageCommon As GARTARO.Data.CS.FedresursMessages.Model.Message = GetModelMessageCommon(procedureRow)
                Dim mod_Procedure As GARTARO.Data.CS.FedresursMessages.Model.Procedure = GetModelProcedure(procedureRow)
                Dim mod_CourtCaseNumber As String = GetModelCourtCaseNumber(procedureRow)
                ' GetModelCourt looks up the court contact by this row's contact_id. An exception
                ' there, for example from a missing contact row, is caught below and ends in an
                ' empty result.
                Dim mod_Court As GARTARO.Data.CS.FedresursMessages.Model.Court = GetModelCourt(procedureRow)
                Dim mod_BeginFoundation As BeginFoundation = GetModelBeginFoundation(procedureRow)
                Dim mod_AssignFoundation As AssignFoundation = GetModelAssignFoundation(procedureRow)
                Dim mod_RegistryClose As RegistryClose = GetModelRegistryClose(procedureRow)
                Dim mod_NextSession As NextSession = GetModelNextSession(procedureRow)

                Return JsonConvert.SerializeObject(
                        New MessageData() With {.Message = mod_MessageCommon,
                            .Procedure = mod_Procedure,
                            .CourtCaseNumber = mod_CourtCaseNumber,
                            .Court = mod_Court,
                            .BeginFoundation = mod_BeginFoundation,
                            .AssignFoundation = mod_AssignFoundation,
                            .RegistryClose = mod_RegistryClose,
                            .NextSession = mod_NextSession
                            })
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств процедуры: {0}", ex)
        End Try
        Return String.Empty
    End Function

    Public Function OpenCourtContactProps(mp_id As Guid, sectionName As String) As String Implements IFedresursMessagePrepareBridge.OpenCourtContactProps
        Try
            Dim mpdr As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(mp_id).ManagerProcedure(0)
            ' Checks contact_id before opening the dialog. Without a court contact there is
            ' nothing to edit, so the reason is logged and an empty string is returned.
            If mpdr.Iscontact_idNull Then
                Logger.ErrorFormat("Не указан идентификатор контрагента суда в процедуре, идентификатор: {0}", mp_id)
                Return String.Empty
            End If
            ' The court is edited through the general contact dialog, identified by the
            ' procedure's contact_id.
            Dim frm As New CreditorContactDialog(mpdr.contact_id, sectionName)

            If frm.ShowDialog() = DialogResult.OK Then
                ' GetModelCourt reads the contact through ContactBO.GetById at this point, after
                ' the dialog has closed, and takes contact_id from the procedure row loaded before
                ' the dialog.
                Return JsonConvert.SerializeObject(New CourtInfo(Of GARTARO.Data.CS.FedresursMessages.Model.Court)(GetModelCourt(mpdr)))
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы контрагента суда: {0}", ex)
        End Try
        Return String.Empty
    End Function
#Region "GetModelProcedure"
    'Основные функции, которые предоставляют информацию для соответсвующих свойств json модели Procedure

    ''' <summary>
    ''' Формирует модель свойств общаяя информация процедуры (MessageCommon)
    ''' </summary>
    Private Function GetModelMessageCommon(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.Message
        ' Builds the publication status from the procedure's Fedresurs number and date. The
        ' message type is fixed and the edited text always starts empty.
        Dim mod_MessageCommon As New GARTARO.Data.CS.FedresursMessages.Model.Message()
        mod_MessageCommon.MessageNumber = procedureRow.fedresurs_number
        mod_MessageCommon.EditedText = String.Empty
        ' Publication is inferred only from the message number: a non-empty fedresurs_number gives
        ' True, whatever the date column holds.
        mod_MessageCommon.IsPublished = Not String.IsNullOrEmpty(mod_MessageCommon.MessageNumber)
        mod_MessageCommon.MessageType = "arbitralDecree"
        If procedureRow.Isfedresurs_dateNull Then
            mod_MessageCommon.PublishDate = String.Empty
        Else
            mod_MessageCommon.PublishDate = procedureRow.fedresurs_date.ToShortDateString
        End If
        Return mod_MessageCommon
    End Function

    ''' <summary>
    ''' Тип процедуры, в рамках которой опубликовывается сообщение (Procedure)
    ''' </summary>
    Private Function GetModelProcedure(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.Procedure
        Dim mod_Procedure As New GARTARO.Data.CS.FedresursMessages.Model.Procedure
        ' Uses the same short-name lookup as the debtor and manager methods, so ProcedureType
        ' holds values such as "РД" or "КП".
        mod_Procedure.ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureRow.procedure_id))
        Return mod_Procedure
    End Function

    ''' <summary>
    ''' Номер судебного дела (CourtCaseNumber)
    ''' </summary>
    Private Function GetModelCourtCaseNumber(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As String
        ' Returns verdict_def_id as stored, with no null check; in a typed row, a null value here
        ' raises an exception that the caller's Catch handles.
        Return procedureRow.verdict_def_id
    End Function

    ''' <summary>
    ''' Суд, принявший решение (Court)
    ''' </summary>
    Private Function GetModelCourt(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.Court
        Dim mod_Court As New GARTARO.Data.CS.FedresursMessages.Model.Court()
        ' Takes the first Contact row returned for the procedure's contact_id. Title stays in the
        ' stored case, and TitleRodPadezh holds its genitive form.
        Dim ContactCourt As GALRIRIX.GARTARO.Data.ContactDS.ContactRow = ContactBO.GetById(procedureRow.contact_id, Nothing).Contact(0)
        If Not ContactCourt.IslastnameNull Then
            mod_Court.Title = ContactCourt.lastname
            mod_Court.TitleRodPadezh = StringUtils.GetTextToPadezh(ContactCourt.lastname, Padezh.Rod)
        Else
            mod_Court.Title = String.Empty
            mod_Court.TitleRodPadezh = String.Empty
        End If
        ' An empty string is passed as the index argument, so the court address is built only from
        ' region, city and street.
        mod_Court.AddressWithoutIndex = StringUtils.Address(String.Empty, ContactCourt.region1, ContactCourt.city, ContactCourt.a_address, StringUtils.AddressForm.StringForm)
        Return mod_Court
    End Function

    ''' <summary>
    ''' Свойства этапа «Начало производства» (BeginFoundation)
    ''' </summary>
    Private Function GetModelBeginFoundation(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.BeginFoundation
        Dim mod_BeginFoundation As New GARTARO.Data.CS.FedresursMessages.Model.BeginFoundation
        ' The beginFoundation flag is copied unchanged, and each null date becomes an empty
        ' string.
        mod_BeginFoundation.IsDefinition = procedureRow.beginFoundation
        If procedureRow.Isprocedure_startNull Then
            mod_BeginFoundation.DocDate = String.Empty
        Else
            mod_BeginFoundation.DocDate = procedureRow.procedure_start.ToShortDateString
        End If
        If procedureRow.Isproc_start_resoluteNull Then
            mod_BeginFoundation.ResoluteDate = String.Empty
        Else
            mod_BeginFoundation.ResoluteDate = procedureRow.proc_start_resolute.ToShortDateString
        End If
        Return mod_BeginFoundation
    End Function

    ''' <summary>
    ''' Свойства этапа «Назначение управляющего» (AssignFoundation)
    ''' </summary>
    Private Function GetModelAssignFoundation(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.AssignFoundation
        Dim mod_AssignFoundation As New GARTARO.Data.CS.FedresursMessages.Model.AssignFoundation
        ' The appointFoundation flag is copied into AsBeginFoundation, and the two date columns
        ' follow the same null-to-empty rule as BeginFoundation.
        mod_AssignFoundation.AsBeginFoundation = procedureRow.appointFoundation
        If procedureRow.Isassigned_manager_dateNull Then
            mod_AssignFoundation.DocDate = String.Empty
        Else
            mod_AssignFoundation.DocDate = procedureRow.assigned_manager_date.ToShortDateString
        End If
        If procedureRow.Isassigned_manager_resoluteNull Then
            mod_AssignFoundation.ResoluteDate = String.Empty
        Else
            mod_AssignFoundation.ResoluteDate = procedureRow.assigned_manager_resolute.ToShortDateString
        End If
        Return mod_AssignFoundation
    End Function

    ''' <summary>
    ''' Свойства этапа «Закрытие реестра» (RegistryClose)
    ''' </summary>
    Private Function GetModelRegistryClose(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.RegistryClose
        Dim mod_RegistryClose As New GARTARO.Data.CS.FedresursMessages.Model.RegistryClose()
        ' A null registry-close date becomes an empty string; otherwise it is the short date
        ' string.
        If Not procedureRow.Isregistryclose_dateNull Then
            mod_RegistryClose.Date = procedureRow.registryclose_date.ToShortDateString
        Else
            mod_RegistryClose.Date = String.Empty
        End If
        Return mod_RegistryClose
    End Function

    ''' <summary>
    ''' Информация о перенесении судебного заседания (NextSession)
    ''' </summary>
    Private Function GetModelNextSession(procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow) As GARTARO.Data.CS.FedresursMessages.Model.NextSession
        Dim mod_NextSession As New GARTARO.Data.CS.FedresursMessages.Model.NextSession()
        ' When next_session_date is null, Date, Hours and Min are all left at the NextSession
        ' constructor's values.
        If Not procedureRow.Isnext_session_dateNull Then
            mod_NextSession.Date = procedureRow.next_session_date.ToShortDateString
            mod_NextSession.Hours = procedureRow.next_session_date.Hour.ToString
            mod_NextSession.Min = procedureRow.next_session_date.Minute.ToString

            ' Pads hours and minutes to two digits. For example, a session at 9:05 gives Hours
            ' "09" and Min "05", while 14:30 stays "14" and "30".
            If mod_NextSession.Hours.Length = 1 Then
                mod_NextSession.Hours = "0" + mod_NextSession.Hours
            End If
            If mod_NextSession.Min.Length = 1 Then
                mod_NextSession.Min = "0" + mod_NextSession.Min
            End If
        End If
        Return mod_NextSession
    End Function
#End Region

    ''' <summary>
    ''' Forwards the statistics section to the main menu controller so that Datamart statistics go
    ''' through the application's single controller instance.
    ''' </summary>
    Public Sub SendDatamartStatistic(sec As DMStatisticSections) Implements IFedresursMessagePrepareBridge.SendDatamartStatistic
        ' Requires GARTAROBaseController.Instance to be a MainMenuController. Otherwise the cast
        ' throws, and unlike the Open methods, nothing here catches it.
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(sec)
    End Sub
End Class
End Namespace
