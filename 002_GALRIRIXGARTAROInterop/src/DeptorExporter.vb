' Builds SROExpert.Client report objects from the GARTARO data layer and saves them as zipped
' files. GetProcedureData is the hub: it reads one manager procedure row, then calls
' GetContactData for the court, GetDebtorData (which uses GetBank) for the debtor, GetManagerData
' for the manager and GetDealsData for the team contracts. Missing required values do not stop the
' export; their messages are appended to a shared ByRef error string that ExportReport can show as
' a warning. An instance is bound to one manager procedure id by its constructor, and both export
' methods rebuild the Report field from that id before saving.
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop
    Public Class DeptorExporter
        ''' <summary>
        ''' Holds the report being exported; each export method replaces it with a freshly built
        ''' procedure before saving.
        ''' </summary>
        Dim Report As New SROExpert.Client.ManagerProcedure
        Dim lg As log4net.ILog = log4net.LogManager.GetLogger(GetType(DeptorExporter))

        Dim mDeptor As Data.DeptorDS
        Dim mProcedureDS As Data.ProcedureDS
        ''' <summary>
        ''' The key the export methods use to rebuild the report on every call.
        ''' </summary>
        Dim mManProcId As Guid


        ''' <summary>
        ''' Looks up the manager procedure by id and takes its first row, so the id must match at
        ''' least one row. That row's debtor and procedure ids then load the two datasets.
        ''' </summary>
        Public Sub New(ByVal ManProcID As Guid)
            mManProcId = ManProcID

            Dim manProc = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0)

            mDeptor = Data.BO.DeptorBO.GetById(manProc.deptor_id, Nothing)
            mProcedureDS = Data.BO.ProcedureBO.GetById(manProc.procedure_id, Nothing)

        End Sub

        ''' <summary>
        ''' Saves the procedure report as a zip without collecting error messages. Unlike
        ''' ExportReport, the report keeps the type chosen from the procedure kind and has no
        ''' attachment.
        ''' </summary>
        Public Sub ExportCommunique(ByVal FileName As String, Optional ByVal RunEditor As Boolean = False)

            Dim deptor = New SROExpert.Client.Organization
            With mDeptor.Deptor(0)
                deptor.longname = .fullname
            End With
            Report.deptor = deptor

            Report = GetProcedureData(mManProcId)
            Report.SaveZipped(FileName)
        End Sub
        ''' <summary>
        ''' Сохраняет отчёт в зипованном формате
        ''' </summary>
        ''' <param name="FileName">Имя для сохраняемого файла</param>
        Public Sub ExportReport(ByVal FileName As String, ByVal AttachReportFileName As String, Optional showlog As Boolean = True)
            ' Starts as Nothing. GetProcedureData and GetDebtorData append to it, and VB's &=
            ' treats Nothing as an empty string.
            Dim errorLog As String = Nothing
            Report = GetProcedureData(mManProcId, errorLog)
            ' In VB a Nothing string equals String.Empty, so the warning appears only when showlog
            ' is True and at least one message was appended.
            If showlog And errorLog <> String.Empty Then
                Alert.Warning(Nothing, errorLog)
            End If

            ' The report type is always Report, whatever procedure type GetProcedureData
            ' set.
            Report.SetType(SROExpert.Client.ReportMetainfo.TypeKind.Report)
            ' The attachment is always copied to report.doc in the temp folder, whatever the
            ' source name. An earlier copy is deleted first because File.Copy without overwrite
            ' throws when the target exists.
            Dim copiedPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "report.doc")
            If System.IO.File.Exists(copiedPath) Then
                System.IO.File.Delete(copiedPath)
            End If
            System.IO.File.Copy(AttachReportFileName, copiedPath)
            Dim attachments As New ArrayList
            attachments.Add(copiedPath)
            ' The third argument is the temp directory with a trailing separator appended.
            Report.SaveZippedAttach(FileName, attachments, System.IO.Path.GetDirectoryName(copiedPath) + System.IO.Path.DirectorySeparatorChar)

            ' Removes the temporary copy once the zip has been written.
            If System.IO.File.Exists(copiedPath) Then
                System.IO.File.Delete(copiedPath)
            End If
        End Sub

        ''' <summary>
        ''' Loads the debtor by id and copies its first row into an Organization. The registration
        ''' address comes from the first set of address columns and the factual address from the
        ''' columns ending in 2. ErrorString is ByRef and only appended to, so callers can chain
        ''' several lookups into one message.
        ''' </summary>
        Public Shared Function GetDebtorData(ByVal DebtorId As Guid, Optional ByRef ErrorString As String = "") As SROExpert.Client.Organization
            Dim deptor As New SROExpert.Client.Organization

            Dim DebtorT As GALRIRIX.GARTARO.Data.DeptorDS = Data.BO.DeptorBO.GetById(DebtorId, Nothing)

            With DebtorT.Deptor(0)
                deptor.longname = .fullname
                deptor.briefname = .name
                ' The phone code is bracketed before the number: code 123 and phone 4567890 give
                ' "(123) 4567890". With an empty code the phone is the number alone.
                If .phone_code.Length > 0 Then deptor.phone = String.Format("({0}) ", .phone_code)
                deptor.phone &= .phone
                deptor.celphone = .celphone
                deptor.fax = .fax
                deptor.inn = .inn
                deptor.kpp = .kpp
                deptor.regAddress = New SROExpert.Client.Address
                deptor.regAddress.zipCode = .post_index
                deptor.regAddress.region = .region1
                deptor.regAddress.city = .city
                deptor.regAddress.line = .a_address
                deptor.factAddress = New SROExpert.Client.Address
                deptor.factAddress.zipCode = .post_index2
                deptor.factAddress.region = .region2
                deptor.factAddress.city = .city2
                deptor.factAddress.line = .a_address2
                deptor.regInfo = New SROExpert.Client.EconomicRegInfo
                deptor.regInfo.ogrn = .ogrn

                'Чтобы не было, если нет ЕГРЮЛЛ
                If (.IsegrulexclusionnumberNull OrElse .egrulexclusionnumber = String.Empty) Then
                    ErrorString &= "В предприятии не задан номер свидетельства об удалении из ЕГРЮЛ" & Environment.NewLine
                Else
                    deptor.regInfo.egrulexclusionnumber = .egrulexclusionnumber
                End If
                If (.IsegrulexclusiondateNull OrElse .egrulexclusiondate = Date.MinValue) Then
                    ErrorString &= "В предприятии не задана дата выдачи свидетельства об удалении из ЕГРЮЛ" & Environment.NewLine
                Else
                    deptor.regInfo.egrulexclusiondate = .egrulexclusiondate
                End If

                ' Bank accounts are attached only when an account contact is set and is not
                ' Guid.Empty. The single account pairs that contact's bank with the debtor's
                ' account number.
                If Not .Isaccount_contact_idNull AndAlso Not .account_contact_id = Guid.Empty Then
                    deptor.Accounts = New ArrayList
                    Dim bank As SROExpert.Client.Bank = GetBank(.account_contact_id)
                    deptor.Accounts.Add(New SROExpert.Client.BankAccount(bank, .account))
                End If

            End With

            Return deptor
        End Function

        ''' <summary>
        ''' Returns Nothing when no contact row exists for the id. Otherwise it builds a Bank from
        ''' the first row with the same phone and registration address mapping as GetDebtorData, but
        ''' without a factual address.
        ''' </summary>
        Public Shared Function GetBank(ByVal ContactId As Guid) As SROExpert.Client.Bank
            Dim contact_ds = Data.BO.ContactBO.GetById(ContactId, Nothing)

            Dim bank As SROExpert.Client.Bank = Nothing

            If (contact_ds.Contact.Rows.Count > 0) Then
                With contact_ds.Contact(0)
                    bank = New SROExpert.Client.Bank(.ContactFullName, .lastname, .inn, .middlename, .firstname)
                    bank.kpp = .kpp
                    bank.fax = .fax
                    If .phone_code.Length > 0 Then bank.phone = String.Format("({0}) ", .phone_code)
                    bank.phone &= .phone
                    bank.celphone = .celphone
                    bank.regAddress = New SROExpert.Client.Address
                    bank.regAddress.zipCode = .post_index
                    bank.regAddress.region = .region1
                    bank.regAddress.city = .city
                    bank.regAddress.line = .a_address
                    bank.regInfo = New SROExpert.Client.EconomicRegInfo
                    bank.regInfo.ogrn = .ogrn

                End With
            End If
            Return bank
        End Function

        ''' <summary>
        ''' Maps a contact's first row to an Organization; GetProcedureData uses it for the court.
        ''' Both names come from ContactFullName, and the phone is copied without the bracketed code
        ''' used for debtors and banks. The id must match a row.
        ''' </summary>
        Public Shared Function GetContactData(ByVal ContactId As Guid) As SROExpert.Client.Organization
            Dim deptor As New SROExpert.Client.Organization

            Dim Contact_DS = Data.BO.ContactBO.GetById(ContactId, Nothing)

            With Contact_DS.Contact(0)
                deptor.briefname = .ContactFullName
                deptor.longname = .ContactFullName
                deptor.phone = .phone
                deptor.fax = .fax
                deptor.inn = .inn
                deptor.kpp = .kpp
                deptor.regAddress = New SROExpert.Client.Address
                deptor.regAddress.zipCode = .post_index
                deptor.regAddress.region = .region1
                deptor.regAddress.city = .city
                deptor.regAddress.line = .a_address
            End With

            Return deptor
        End Function

        ''' <summary>
        ''' Builds a Person from the first manager row. The a_ columns give the registration
        ''' address, the h_ columns give the factual address, and the three passport columns feed
        ''' the Passport constructor.
        ''' </summary>
        Public Shared Function GetManagerData(ByVal ManagerId As Guid) As SROExpert.Client.Person
            Dim manager As New SROExpert.Client.Person

            Dim ManagerT As GALRIRIX.GARTARO.Data.ManagerDS = Data.BO.ManagerBO.GetById(ManagerId, Nothing)

            With ManagerT.Manager(0)
                manager.firstname = .firstname
                manager.middlename = .middlename
                manager.lastname = .lastname
                manager.inn = .inn
                manager.phone = .phone
                manager.celphone = .celphone
                manager.fax = .fax
                manager.regAddress = New SROExpert.Client.Address
                manager.regAddress.zipCode = .a_index
                manager.regAddress.region = .a_region
                manager.regAddress.city = .a_city
                manager.regAddress.line = .a_address
                manager.factAddress = New SROExpert.Client.Address
                manager.factAddress.zipCode = .h_index
                manager.factAddress.region = .h_region
                manager.factAddress.city = .h_city
                manager.factAddress.line = .h_address
                manager.passport = New SROExpert.Client.Passport(.passport_series, .passport_number, .passport_given)
            End With
            Return manager

        End Function

        ''' <summary>
        ''' Turns every team row of the procedure into one AccreditedContract, in the order the rows
        ''' are returned. An empty team yields an empty list.
        ''' </summary>
        Public Shared Function GetDealsData(ByVal ManProcId As Guid) As IList
            Dim deals As New ArrayList

            Dim ManagerProcedureTeam_DS As Data.ManagerProcedureTeamDS = Data.BO.ManagerProcedureTeamBO.GetAll(ManProcId)

            For Each row In ManagerProcedureTeam_DS.ManagerProcedureTeam
                Dim companion As SROExpert.Client.EconomicMember
                ' Organizations keep their name in the lastname column, which becomes longname;
                ' people get all three name parts.
                If row.is_organization Then
                    Dim org As New SROExpert.Client.Organization
                    org.longname = row.lastname
                    companion = org
                Else
                    Dim person As New SROExpert.Client.Person
                    person.firstname = row.firstname
                    person.middlename = row.middlename
                    person.lastname = row.lastname
                    companion = person
                End If
                Dim contract As New SROExpert.Client.AccreditedContract
                contract.contractor = companion
                ' The inn is set through the base contractor reference, so it applies to either
                ' kind of member.
                contract.contractor.inn = Data.DBCommon.StringDBValue(row, "inn", Data.DBCommon.DBTypeEnum.Access)
                contract.amount = row.amount
                ' Regularity 0 maps to LUMPSUM and any other value maps to MONTHLY; for example, 1
                ' and 2 both give MONTHLY.
                contract.regularity = IIf(row.regularity = 0, SROExpert.Client.Contract.RegularityEnum.LUMPSUM, SROExpert.Client.Contract.RegularityEnum.MONTHLY)
                contract.requisites = row.contract
                contract.foundigSource = row.founding_source
                contract.subject = row.description
                contract.kind = row.doc_kind

                ' A non-empty contract text doubles as the contract number, and then the document
                ' number, dates and expiration are all skipped. Only rows without it get those
                ' optional fields, and each is set only when its column is not null.
                If Not row.IscontractNull AndAlso Not row.contract = String.Empty Then
                    contract.number = row.contract
                Else
                    If Not row.Isdoc_numberNull Then contract.number = row.doc_number
                    If Not row.Isdoc_dateNull Then contract.date = row.doc_date

                    If Not row.Isstarting_dateNull Then contract.starting = row.starting_date

                    ' A ByDateStr deadline becomes a FuzzyEvent from its text description, and a
                    ' FixDate deadline needs a non-null date. Any other combination leaves
                    ' expiration unset.
                    If row.expiration_type = Data.DBCommon.DeadlineType.ByDateStr Then
                        contract.expiration = New SROExpert.Client.FuzzyEvent(row.expiration_desc)
                    ElseIf row.expiration_type = Data.DBCommon.DeadlineType.FixDate AndAlso Not row.Isexpiration_dateNull Then
                        contract.expiration = New SROExpert.Client.FuzzyEvent(row.expiration_date)
                    End If
                End If
                deals.Add(contract)
            Next
            Return deals
        End Function

        ''' <summary>
        ''' Assembles the whole report for one manager procedure. The same ByRef ErrorString first
        ''' receives the fee message and is then passed to GetDebtorData, so messages accumulate in
        ''' that order.
        ''' </summary>
        Public Shared Function GetProcedureData(ByVal ManProcId As Guid, Optional ByRef ErrorString As String = "") As SROExpert.Client.ManagerProcedure
            Dim ManagerProcedure As New SROExpert.Client.ManagerProcedure
            ' Sets the version fields: the product version comes from settings and the database
            ' version is a fixed string.
            ManagerProcedure.amaversion = Settings.Instance.PRODUCT_VERSION
            ManagerProcedure.amadbversion = "3.94.1"
            Dim ManProcT As Data.ManagerProcedureDS = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcId, Nothing)

            With ManProcT.ManagerProcedure(0)
                ManagerProcedure.dealNumber = .verdict_id
                ManagerProcedure.finishDate = .procedure_finish
                ManagerProcedure.startDate = .procedure_start
                ManagerProcedure.designationDate = .assigned_manager_date
                Dim grounds As New Text.StringBuilder
                ' GetFoundation writes the grounds text into the builder, which is then stored as
                ' a string.
                Data.BO.ManagerProcedureBO.GetFoundation(ManProcT.ManagerProcedure(0), grounds, True)
                ManagerProcedure.grounds = grounds.ToString

                'Чтобы не было, если нет вознаграждения
                If (.IsmanagerfeeNull OrElse .managerfee = 0.0) Then
                    ErrorString &= "В процедуре не задан размер вознаграждения арбитражному управляющему" & Environment.NewLine
                Else
                    ManagerProcedure.managerFee = CDec(.managerfee)
                End If

                ' Maps the three known procedure GUIDs to report procedure types. Any other
                ' procedure id leaves type at its default.
                Select Case .procedure_id
                    Case Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.ProcedureNablud)
                        ManagerProcedure.type = SROExpert.Client.ReportMetainfo.ProcedureType.Nabludenie
                    Case Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.ProcedureFinAct)
                        ManagerProcedure.type = SROExpert.Client.ReportMetainfo.ProcedureType.Ozdorovlenie
                    Case Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.ProcedureWindup)
                        ManagerProcedure.type = SROExpert.Client.ReportMetainfo.ProcedureType.Konkurs
                End Select


            End With

            ' The related parties are loaded after the procedure fields, each by a foreign key on
            ' the same procedure row.
            ManagerProcedure.court = GetContactData(ManProcT.ManagerProcedure(0).contact_id)
            ManagerProcedure.deptor = GetDebtorData(ManProcT.ManagerProcedure(0).deptor_id, ErrorString)
            ManagerProcedure.manager = GetManagerData(ManProcT.ManagerProcedure(0).manager_id)
            ManagerProcedure.actualDeals = New ArrayList
            ' actualDeals gets a new list filled with the deals, so the report holds its own list.
            ManagerProcedure.actualDeals.AddRange(GetDealsData(ManProcId))
            Return ManagerProcedure
        End Function

    End Class
End Namespace
