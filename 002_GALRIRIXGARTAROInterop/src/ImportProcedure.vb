' Reads an XML export file on a background thread and recreates its Deptor, ManagerProcedure,
' workers, deptor accounts, contacts, account categories, commitments, creditor registry,
' Finanaliz, ItemList and account data in the database through the BO classes. Import starts the
' thread in StartImport. StartImport calls ReadImportFile first, which ends in
' CreateImportProcedure and fills the ids that later steps stamp onto their rows: m_manprocid,
' m_deptorId, deptoraccountId and the listIdDAOld/listIdDANew pair. It then runs
' ImportCreditorRegistry, ImportFA, ImportKM and ImportIncomeOutcome as the constructor flags
' allow, and each of these opens and reads the file again. Most imported rows get a fresh Guid,
' and references inside the file are rewritten to match. Many created rows are also kept in
' fields, and DeleteImportData deletes them by those ids.
Imports System.Data.OleDb
Imports GALRIRIX.Common.Sys

Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.ManagerProcedureDS
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports GALRIRIX.GARTARO.Data.ItemListDS

Namespace GALRIRIX.GARTARO.Interop
    Public Class ImportProcedure
        Inherits ThreadProc

        ''' <summary>
        ''' Owner stamped onto the new Deptor and ManagerProcedure rows; it is set only in the
        ''' constructor and never changed afterwards.
        ''' </summary>
        Private m_managerID As Guid = Guid.Empty
        ''' <summary>
        ''' Id returned by DeptorBO.Create in CreateImportProcedure. It stays empty until then, and
        ''' DeleteImportData tests it against Guid.Empty to decide whether there is a deptor to
        ''' remove.
        ''' </summary>
        Private m_deptorId As Guid = Guid.Empty
        ''' <summary>
        ''' procedure_id copied from the first imported ManagerProcedure row. Unlike manproc_id it
        ''' keeps the file's value, and it is one of the three keys DeleteImportData passes to
        ''' ManagerProcedureBO.Delete.
        ''' </summary>
        Private m_procedureId As Guid = Guid.Empty
        ''' <summary>
        ''' When set, CreateImportProcedure overwrites matching stored contacts with the file's
        ''' values through GetOldPropertyToContact, after saving their old values as text.
        ''' </summary>
        Private isCheck As Boolean
        ''' <summary>
        ''' Id returned by ManagerProcedureBO.Create. Buildings, claims, registry rows, Finanaliz
        ''' rows, ItemList rows and accounts are stamped with it, so ReadImportFile must finish
        ''' before any other import step runs; a row stamped earlier would receive the empty initial
        ''' value.
        ''' </summary>
        Private m_manprocid As Guid = Guid.Empty
        ''' <summary>
        ''' Stays empty when the file has no DeptorAccount rows, and ImportIncomeOutcome then writes
        ''' that empty value into transactions whose deptor account it cannot remap.
        ''' </summary>
        Private deptoraccountId As Guid = Guid.Empty
        ''' <summary>
        ''' When false, free text from the file is dropped: the ManagerProcedure description, the
        ''' description of new contacts, transaction notes and ItemList comments are set to null.
        ''' </summary>
        Private isNote As Boolean
        ''' <summary>
        ''' With isRegistry, decides whether ImportCreditorRegistry runs at all;
        ''' CreateCreditorRegistry then saves curRegistry only when this flag is set.
        ''' </summary>
        Private isCurRegistry As Boolean
        ''' <summary>
        ''' Decides whether addRegistry is saved and whether claim history and pawn rows are copied
        ''' into it.
        ''' </summary>
        Private isRegistry As Boolean

        ''' <summary>
        ''' Namespace URI found by ImportGARTAROVersion; no other method of this class reads it.
        ''' </summary>
        Private m_ns As String
        ''' <summary>
        ''' Every Contact element in the file, with the ids from the file. ReadImportFile fills it
        ''' and CreateCreditorRegistry reads it again in a later pass, copying from it any contact
        ''' that a claim or registry row names but the database lacks.
        ''' </summary>
        Private contacts As New ContactDS()
        ''' <summary>
        ''' Contact ids named by the Deptor row (ifns_id, account_contact_id) and by the
        ''' ManagerProcedure row (judge_id, newspaper_contact_id, owner_contact_id, declarant_id,
        ''' contact_id). CreateImportProcedure checks each one before saving those rows. An id
        ''' listed twice is created once, because the second lookup finds the row the first one
        ''' saved.
        ''' </summary>
        Private listIDContacts As New List(Of Guid)
        ''' <summary>
        ''' Parallel to listIdDANew: entry i holds a deptor_account_id from the file and entry i of
        ''' listIdDANew holds the id that replaced it. Example: accounts a and b read in that order
        ''' give old [a, b] and new [a', b'], so a reference to b is rewritten to b'.
        ''' </summary>
        Private listIdDAOld As New List(Of Guid)
        Private listIdDANew As New List(Of Guid)

        ''' <summary>
        ''' Log sink for the progress and error lines written by StartImport.
        ''' </summary>
        Private write As New Common.WriteLog

        Private fileName As String
        Private importBool As Boolean = False
        ''' <summary>
        ''' Replaced by Import before each start and handed to the thread as its argument;
        ''' StartImport closes it after a complete run and ImportCancel resets it.
        ''' </summary>
        Private importEvent As ManualResetEvent = New ManualResetEvent(False)
        ''' <summary>
        ''' Ids of referenced contacts that CreateImportProcedure had to create because the database
        ''' lacked them; DeleteImportData deletes each one by id.
        ''' </summary>
        Private listNewContact As New List(Of Guid)
        ''' <summary>
        ''' Imported contacts that GetNewContact found to be new. CreateImportProcedure saves them
        ''' and links each one to the deptor, and DeleteImportData deletes them by id.
        ''' </summary>
        Private currentContact As New ContactDS()
        ''' <summary>
        ''' This field and the next one hold the Finanaliz and FinanalizData rows that ImportFA
        ''' parsed and saved, already carrying their new ids, so DeleteImportData can delete exactly
        ''' those rows.
        ''' </summary>
        Private importFinAnalizDS As New FinanalizDS()
        Private importDataFinAnalizDS As New FinanalizDataDS()
        ''' <summary>
        ''' ItemList rows that ImportKM parsed and saved, kept so that DeleteImportData can delete
        ''' them.
        ''' </summary>
        Private m_importKM As New ItemListDS()
        ''' <summary>
        ''' Registry rows with queue below 11 or equal to 100 go into addRegistry, as the export puts
        ''' them in the main registry, and the rest into curRegistry.
        ''' </summary>
        Private addRegistry As New CreditorRegistryDS()
        ''' <summary>
        ''' When isCurRegistry is set, this dataset also receives every claim history row and every
        ''' pawn row, independently of addRegistry, so with both flags set each such row is saved in
        ''' both datasets.
        ''' </summary>
        Private curRegistry As New CreditorRegistryDS()
        ''' <summary>
        ''' Accumulates the accounts and transactions that ImportIncomeOutcome creates, with their
        ''' new ids. The local variable of the same name in that method holds the rows as they were
        ''' read from the file.
        ''' </summary>
        Private importAccount As New AccountDS()

        ''' <summary>
        ''' Each of these three flags enables one optional step of StartImport: ImportFA, ImportKM
        ''' and ImportIncomeOutcome, in that order.
        ''' </summary>
        Private isFinanaliz As Boolean
        Private isMassa As Boolean
        Private isOutcome As Boolean

        Public Sub New(ByVal managerID As Guid, ByVal fileName As String, ByVal isCheckBoxProperties As Boolean, _
                       ByVal isNote As Boolean, ByVal isCurRegistry As Boolean, ByVal isRegistry As Boolean, _
                       ByVal isFinanaliz As Boolean, ByVal isMassa As Boolean, ByVal isOutcome As Boolean)
            ' Only stores the settings; nothing is read or written until Import starts the thread.
            Me.m_managerID = managerID
            Me.isCheck = isCheckBoxProperties
            Me.isNote = isNote
            Me.isCurRegistry = isCurRegistry
            Me.isRegistry = isRegistry
            Me.fileName = fileName
            Me.isFinanaliz = isFinanaliz
            Me.isMassa = isMassa
            Me.isOutcome = isOutcome
        End Sub

        Public Sub [Import]()
            ' CurrentThread and ProcArgs are inherited from ThreadProc. StartImport receives the
            ' event created below as its object argument.
            CurrentThread = New System.Threading.Thread( _
                New System.Threading.ParameterizedThreadStart(AddressOf StartImport))
            ' A new event is created on each call, replacing one that a finished run has already
            ' closed.
            Me.importEvent = New System.Threading.ManualResetEvent(False)
            CurrentThread.Start(Me.importEvent)
            ' Blocks the caller for one second after the thread starts; the import itself keeps
            ' running on the new thread.
            System.Threading.Thread.Sleep(1000)
        End Sub

        Public Sub ImportCancel()
            Me.importEvent.Reset()
            Me.importBool = True
            ProcArgs.State = State.Canceled
            ProcArgs.CanCanceled = True
            If CurrentThread IsNot Nothing Then
                ' Thread.Abort raises ThreadAbortException inside StartImport. Its Catch logs the
                ' message and sets State.Error, and its Finally then sets State.Stopped, so the
                ' Canceled state set here does not last. Rows already saved stay in place until
                ' DeleteImportData removes them.
                CurrentThread.Abort()
            End If
        End Sub

        Public Sub DeleteImportData()
            ' All four ids are set only once CreateImportProcedure has saved the ManagerProcedure
            ' row. The row is then looked up by m_manprocid, and ManagerProcedureBO.Delete is
            ' called with the manager, procedure and deptor ids.
            If (Me.m_managerID <> Guid.Empty AndAlso Me.m_procedureId <> Guid.Empty _
                    AndAlso Me.m_deptorId <> Guid.Empty AndAlso Me.m_manprocid <> Guid.Empty) Then
                If ManagerProcedureBO.GetAll.ManagerProcedure.FirstOrDefault(AddressOf DeleteImportDataManProcRow) IsNot Nothing Then
                    ManagerProcedureBO.Delete(Me.m_managerID, Me.m_procedureId, Me.m_deptorId)
                End If
            End If
            If Me.m_deptorId <> Guid.Empty Then
                ' The deptor is removed only if it is still among the rows DeptorBO.GetAll(True)
                ' returns, matched by m_deptorId.
                If DeptorBO.GetAll(True).Deptor.FirstOrDefault(AddressOf DeleteImportDataDeptor) IsNot Nothing Then
                    DeptorBO.Delete(m_deptorId)
                End If
            End If
            ' currentContact holds the new contacts from the file and listNewContact the
            ' referenced ones created for it; both sets are deleted by id.
            If Me.currentContact IsNot Nothing Then
                For Each item As ContactDS.ContactRow In Me.currentContact.Contact
                    ContactBO.Delete(item.contact_id)
                Next
            End If
            If Me.listNewContact.Count > 0 Then
                For Each item As Guid In Me.listNewContact
                    ContactBO.Delete(item)
                Next
            End If
            If Me.importFinAnalizDS IsNot Nothing Then
                ' Finanaliz, FinanalizData and ItemList rows are deleted by the ids assigned
                ' during import, which are the ids they were saved with.
                For Each item As FinanalizDS.FinanalizRow In Me.importFinAnalizDS.Finanaliz
                    FinanalizBO.Delete(item.finanaliz_id)
                Next
            End If

            If Me.importDataFinAnalizDS IsNot Nothing Then
                For Each item As FinanalizDataDS.FinanalizDataRow In Me.importDataFinAnalizDS.FinanalizData
                    FinanalizDataBO.Delete(item.data_id)
                Next
            End If

            If Me.m_importKM IsNot Nothing Then
                For Each item As ItemListDS.ItemListRow In Me.m_importKM.ItemList
                    ItemListBO.Delete(item.item_id)
                Next
            End If
            If Me.importAccount IsNot Nothing Then
                For Each item As AccountDS.AccountRow In Me.importAccount.Account
                    AccountBO.Delete(item.account_id)
                Next
                ' Transaction ids are gathered into one array and removed in a single
                ' AccountTransactionBO.Delete call, which is made even when the array is empty.
                Dim list As New List(Of Guid)
                For Each item As AccountDS.AccountTransactionRow In Me.importAccount.AccountTransaction
                    list.Add(item.transaction_id)
                Next
                AccountTransactionBO.Delete(list.ToArray)
            End If

        End Sub

        Public Sub StartImport(ByVal objectToEvent As Object)
            ' The steps run in a fixed order because ImportCreditorRegistry, ImportFA, ImportKM
            ' and ImportIncomeOutcome read m_manprocid and the deptor account id maps that
            ' ReadImportFile fills. An exception in any step skips the remaining ones and leaves
            ' the rows already saved in place.
            Try
                Dim importEvent As Threading.ManualResetEvent = CType(objectToEvent, Threading.ManualResetEvent)
                write.WriteLogText("Импорт процедуры")
                write.WriteLogText("")
                ' A missing file ends the run before any parsing. Exit Sub still passes through
                ' Finally, so the blank line, the closing message and State.Stopped are written
                ' again there.
                If Not IO.File.Exists(fileName) Then
                    write.WriteLogText("Не найден файл: " & fileName)
                    write.WriteLogText("")
                    write.WriteLogText("Импорт закончен.")
                    ProcArgs.State = State.Stopped
                    Exit Sub

                End If
                ' ProcStep stays 0 and Count is set to the same value after each step; nothing
                ' here advances the progress.
                ProcArgs.State = State.Loading
                ProcArgs.ProcStep = 0
                ProcArgs.Count = 18
                Me.ReadImportFile(fileName)
                ' Either registry flag triggers the whole registry import; CreateCreditorRegistry
                ' later decides which of the two datasets is saved.
                If isCurRegistry OrElse isRegistry Then
                    Me.ImportCreditorRegistry(fileName)
                End If
                ProcArgs.Count = 18
                If isFinanaliz Then
                    Me.ImportFA(fileName)
                End If
                ProcArgs.Count = 18
                If isMassa Then
                    Me.ImportKM(fileName)
                End If
                ProcArgs.Count = 18
                If isOutcome Then
                    Me.ImportIncomeOutcome(fileName)
                End If
                ProcArgs.Count = 18
                ' Closed only on the success path; after an exception the event is left open.
                importEvent.Close()
            Catch ex As Exception
                ' Finally runs after this block, so State.Error is soon replaced by State.Stopped;
                ' the error stays visible in the log lines written here.
                ProcArgs.State = State.Error
                write.WriteLogText("Произошла ошибка:")
                write.WriteLogText(ex.Message)
            Finally
                write.WriteLogText("")
                ProcArgs.State = State.Stopped
                write.WriteLogText("Импорт закончен.")
            End Try
        End Sub

        ''' <summary>
        ''' Returns the namespace URI of the last GARTAROVersion element, or Nothing if there is none.
        ''' </summary>
        Public Function ImportGARTAROVersion(ByVal fileName As String) As String
            Dim settings As New System.Xml.XmlReaderSettings
            ' Fragment conformance lets the file hold several top-level elements with no single
            ' root; every reading method in this class opens the file with the same settings.
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            ' The whole file is scanned, so when several GARTAROVersion elements exist the
            ' namespace of the last one is returned.
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("GARTAROVersion") Then
                            Me.m_ns = reader.NamespaceURI
                        End If
                End Select
            End While
            reader.Close()
            Return Me.m_ns
        End Function

        Public Sub ReadImportFile(ByVal fileName As String)
            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            Dim deptorDs As New DeptorDS
            Dim workerDS As New WorkerDS
            Dim managerProc As New ManagerProcedureDS
            Dim deptorAccount As New DeptorAccountDS
            Dim account As New AccountDS
            Dim commitment As New CommitmentDS

            ' One forward pass over the file. Each recognised start element is handed to its Get
            ' method, which reads that element's children and fills one row.
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("ManagerProcedure") Then
                            managerProc = GetManProcDS(reader, managerProc)
                            ' Only the first ManagerProcedure row has its description cleared, and
                            ' CreateImportProcedure uses only that first row and the first Deptor
                            ' row.
                            If Not isNote Then
                                managerProc.ManagerProcedure(0).SetdescriptionNull()
                            End If
                        End If
                        If reader.IsStartElement("Deptor") Then
                            deptorDs = GetDeptorDS(reader, deptorDs)
                        End If
                        If reader.IsStartElement("Worker") Then
                            workerDS.Worker.AddWorkerRow(GetWorkerRow(reader, workerDS))
                        End If
                        If reader.IsStartElement("DeptorAccount") Then
                            deptorAccount.DeptorAccount.AddDeptorAccountRow(GetDeptorAccountRow(reader, deptorAccount))
                        End If
                        If reader.IsStartElement("Contact") Then
                            ' Contacts go into the field rather than a local dataset because
                            ' CreateCreditorRegistry needs them again in a later pass.
                            Me.contacts.Contact.AddContactRow(GetContactRow(reader, Me.contacts))
                        End If
                        If reader.IsStartElement("AccountCategory") Then
                            account.AccountCategory.AddAccountCategoryRow(GetAccountCategory(reader, account))
                        End If
                        If reader.IsStartElement("Commitment") Then
                            commitment.Commitment.AddCommitmentRow(GetCommitment(reader, commitment))
                        End If
                    Case System.Xml.XmlNodeType.EndElement
                        ' On an end tag, Skip simply moves past it, the same as Read.
                        reader.Skip()
                End Select
            End While
            reader.Close()
            ' Each category gets a new id here, but CreateImportProcedure creates categories from
            ' their name and type only.
            Dim newList As New List(Of AccountDS.AccountCategoryRow)
            For Each item As AccountDS.AccountCategoryRow In account.AccountCategory
                item.category_id = Guid.NewGuid()
                newList.Add(item)
            Next
            ' Everything read in this pass is saved by CreateImportProcedure, which also sets
            ' m_manprocid for the later steps.
            CreateImportProcedure(deptorDs, workerDS, managerProc, deptorAccount, Me.contacts, newList, commitment)
        End Sub

        Public Sub ImportCreditorRegistry(ByVal fileName As String)
            Dim building As New BuildingDS()
            Dim registryDS As New CreditorRegistryDS()
            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            ' A second pass over the same file that collects only the registry-related elements;
            ' the rows keep the file's ids until CreateBuilding and CreateCreditorRegistry replace
            ' them.
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("Building") Then
                            building.Building.AddBuildingRow(GetBuilding(reader, building))
                        End If
                        If reader.IsStartElement("CreditorClaim") Then
                            registryDS.CreditorClaim.AddCreditorClaimRow(GetCreditorClaim(reader, registryDS))
                        End If
                        ' Elements of both registry names land in the same table; they are
                        ' separated later by queue, not by element name.
                        If reader.IsStartElement("CreditorRegistry") OrElse reader.IsStartElement("CreditorCurRegistry") Then
                            ' An element whose namespace URI equals this marker string is not
                            ' turned into a row.
                            If reader.NamespaceURI <> "Раздел не экспортировался" Then
                                registryDS.CreditorRegistry.AddCreditorRegistryRow(GetCreditorRegistry(reader, registryDS))
                            End If

                        End If
                        If reader.IsStartElement("CreditorClaimHistory") Then
                            registryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(GetCreditorClaimHistory(reader, registryDS))
                        End If
                        If reader.IsStartElement("CreditorClaimPawn") Then
                            registryDS.CreditorClaimPawn.AddCreditorClaimPawnRow(GetCreditorClaimPawn(reader, registryDS))
                        End If
                End Select
            End While
            reader.Close()

            'create building
            CreateBuilding(building, registryDS)
            ' Runs after CreateBuilding because CreateCreditorRegistry copies the registry rows,
            ' and their building_id values must already hold the new building ids by then.
            CreateCreditorRegistry(registryDS, Me.contacts)
        End Sub

        Public Sub ImportIncomeOutcome(ByVal fileName As String)
            ' Holds the rows exactly as the file has them; the field of the same name receives the
            ' copies with new ids.
            Dim importAccount As New AccountDS
            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("Account") Then
                            importAccount.Account.AddAccountRow(GetAccount(reader, importAccount))
                        End If
                        If reader.IsStartElement("AccountTransaction") Then
                            importAccount.AccountTransaction.AddAccountTransactionRow(GetAccountTransaction(reader, importAccount))
                        End If
                    Case System.Xml.XmlNodeType.EndElement
                        reader.Skip()
                End Select
            End While
            reader.Close()

            'AccountBO
            Dim rowAccount As AccountDS.AccountRow

            ' For each account, a copy with a new account_id goes into the field, together with
            ' copies of the transactions whose account_id matched the old one. A transaction whose
            ' account_id matches no account in the file is never copied.
            For Each rowAccount In importAccount.Account
                Dim current As AccountDS.AccountRow = Me.importAccount.Account.NewAccountRow()
                ' ItemArray copies every column, including the manproc_id that GetAccount set,
                ' before the account id is replaced.
                current.ItemArray = rowAccount.ItemArray
                current.account_id = Guid.NewGuid
                For Each rowTransact As AccountDS.AccountTransactionRow In importAccount.AccountTransaction
                    If rowTransact.account_id = rowAccount.account_id Then
                        Dim newRow As AccountDS.AccountTransactionRow = Me.importAccount.AccountTransaction.NewAccountTransactionRow()
                        newRow.ItemArray = rowTransact.ItemArray
                        If Not isNote Then
                            newRow.SetnotesNull()
                        End If
                        newRow.account_id = current.account_id
                        If Not rowTransact.Isdeptor_account_idNull AndAlso Not Me.listIdDANew.Contains(rowTransact.deptor_account_id) Then
                            ' A transaction keeps the deptor account mapped in
                            ' GetAccountTransaction. Only one whose deptor account is not in the
                            ' file gets the id returned by DeptorAccountBO.Create.
                            newRow.deptor_account_id = Me.deptoraccountId
                        End If
                        Me.importAccount.AccountTransaction.AddAccountTransactionRow(newRow)
                    End If
                Next
                Me.importAccount.Account.AddAccountRow(current)
                ' Called once per account with the whole field dataset, which by then also holds
                ' the accounts and transactions added in earlier iterations.
                AccountBO.CreateToImport(Me.importAccount, 0, Nothing)
            Next
        End Sub

        Public Sub ImportFA(ByVal fileName As String)

            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("Finanaliz") Then
                            importFinAnalizDS.Finanaliz.AddFinanalizRow(GetFinanaliz(reader, Me.importFinAnalizDS))
                        End If
                        If reader.IsStartElement("FinanalizData") Then
                            importDataFinAnalizDS.FinanalizData.AddFinanalizDataRow(GetFinanalizData(reader, Me.importDataFinAnalizDS))
                        End If
                    Case System.Xml.XmlNodeType.EndElement
                        reader.Skip()
                End Select
            End While
            reader.Close()

            ' listDate receives date_start and then date_finish for each Finanaliz row in table
            ' order. Example: two rows give [start1, finish1, start2, finish2] when
            ' FinanalizBO.Create receives it.
            Dim listDate As New ArrayList
            For i As Integer = 0 To Me.importFinAnalizDS.Finanaliz.Count - 1
                ' The old id is kept so that FinanalizData rows pointing at it can be found and
                ' moved to the new id. Data rows that match no Finanaliz row keep their ids from
                ' the file.
                Dim oldFinanalizID As Guid = Me.importFinAnalizDS.Finanaliz(i).finanaliz_id
                Dim id As Guid = Guid.NewGuid()
                Me.importFinAnalizDS.Finanaliz(i).manproc_id = Me.m_manprocid
                Me.importFinAnalizDS.Finanaliz(i).finanaliz_id = id
                listDate.Add(Me.importFinAnalizDS.Finanaliz(i).date_start)
                listDate.Add(Me.importFinAnalizDS.Finanaliz(i).date_finish)
                For Each rowData As FinanalizDataDS.FinanalizDataRow In importDataFinAnalizDS.FinanalizData
                    If rowData.finanaliz_id = oldFinanalizID Then
                        rowData.data_id = Guid.NewGuid
                        rowData.finanaliz_id = id
                    End If
                Next
            Next

            ' FinanalizData is saved only when at least one Finanaliz row exists, so a file with
            ' data rows but no Finanaliz rows writes neither.
            If Me.importFinAnalizDS.Finanaliz.Count > 0 Then
                FinanalizBO.Create(Me.importFinAnalizDS, listDate)
                FinanalizDataBO.Create(Me.importDataFinAnalizDS)
            End If
        End Sub

        Public Sub ImportKM(ByVal fileName As String)
            Dim settings As New System.Xml.XmlReaderSettings
            settings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, settings)
            While reader.Read()
                Select Case reader.NodeType
                    Case System.Xml.XmlNodeType.Element
                        If reader.IsStartElement("ItemList") Then
                            Me.m_importKM.ItemList.AddItemListRow(GetKM(reader, Me.m_importKM))
                        End If
                    Case System.Xml.XmlNodeType.EndElement
                        reader.Skip()
                End Select
            End While
            reader.Close()

            ' Saved in one call; GetKM has already given each row a new item_id and the procedure
            ' id, and has translated its bank reference.
            If Me.m_importKM.ItemList.Count > 0 Then
                ItemListBO.Create(Me.m_importKM, Nothing)
            End If
        End Sub


        Public Sub CreateImportProcedure(ByVal importDeptor As DeptorDS, ByVal importWorker As WorkerDS, _
                            ByVal importManProc As ManagerProcedureDS, ByVal importDeptorAccount As DeptorAccountDS, _
                            ByVal importContact As ContactDS, ByVal importAccount As List(Of AccountDS.AccountCategoryRow), _
                            ByVal importCommitment As CommitmentDS)
            'contact
            For Each contactID As Guid In listIDContacts
                ' Each referenced contact is fetched by id. If none is stored, the copy from the
                ' file is saved with its original id and recorded in listNewContact. An id that
                ' matches no Contact element in the file is not created.
                Dim contactDB As ContactDS = ContactBO.GetById(contactID, Nothing)
                If contactDB.Contact.Count = 0 Then
                    For Each rowContactBD As ContactDS.ContactRow In importContact.Contact
                        If rowContactBD.contact_id = contactID Then
                            Dim current As ContactDS.ContactRow = contactDB.Contact.NewContactRow
                            current.ItemArray = rowContactBD.ItemArray
                            contactDB.Contact.AddContactRow(current)
                            ContactBO.Create(contactDB, Nothing)
                            Me.listNewContact.Add(contactID)
                        End If
                    Next
                End If
            Next

            'deptor
            importDeptor.Deptor(0).deptor_id = Guid.NewGuid
            ' Only the first Deptor row is saved, with a new id and the importing manager as
            ' owner.
            importDeptor.Deptor(0).manager_id = Me.m_managerID
            Me.m_deptorId = DeptorBO.Create(importDeptor)
            'worker
            Me.m_procedureId = importManProc.ManagerProcedure(0).procedure_id
            ' procedure_id is taken from the file before the row gets a new manproc_id. The row
            ' itself is saved only at the end, inside the transaction.
            importManProc.ManagerProcedure(0).manproc_id = Guid.NewGuid
            ' GetWorkerRow has already given the workers new ids; here each one is attached to the
            ' new deptor.
            If importWorker.Worker.Count > 0 Then
                For i As Integer = 0 To importWorker.Worker.Count - 1
                    importWorker.Worker(i).deptor_id = Me.m_deptorId
                Next
                WorkerBO.Create(importWorker)
            End If
            'deptor account
            For i As Integer = 0 To importDeptorAccount.DeptorAccount.Count - 1
                importDeptorAccount.DeptorAccount(i).deptor_id = Me.m_deptorId
            Next
            If importDeptorAccount.DeptorAccount.Count > 0 Then
                ' The first account's id is kept. ImportIncomeOutcome uses it for a transaction
                ' whose deptor account is not in the file.
                Me.deptoraccountId = DeptorAccountBO.Create(importDeptorAccount)
            End If

            ' GetNewContact fills currentContact with the contacts that are not yet stored, before
            ' GetOldPropertyToContact overwrites the ones that are.
            If importContact.Contact.Count > 0 Then
                Me.currentContact = GetNewContact(importContact, Me.currentContact)
                If isCheck Then
                    ' With isCheck set, existing contacts that match by id, or by name without
                    ' another INN, are overwritten from the file after their old values are saved
                    ' into description.
                    GetOldPropertyToContact(importContact)
                End If

            End If
            'contact
            If Not Me.currentContact Is Nothing Then
                ' Each new contact is saved and linked to the deptor through DeptorContactsBO;
                ' contacts that were already stored are not linked here.
                ContactBO.Create(Me.currentContact, Nothing)
                For i As Integer = 0 To Me.currentContact.Contact.Count - 1
                    DeptorContactsBO.Insert(importDeptor.Deptor(0).deptor_id, Me.currentContact.Contact(i).contact_id)
                Next
            End If
            Dim listCat As List(Of AccountDS.AccountCategoryRow) = New List(Of AccountDS.AccountCategoryRow)()
            listCat.AddRange(AccountCategoryBO.GetByType("I").AccountCategory)
            listCat.AddRange(AccountCategoryBO.GetByType("E").AccountCategory)
            listCat.AddRange(AccountCategoryBO.GetByType("D").AccountCategory)
            listCat.AddRange(AccountCategoryBO.GetByType("P").AccountCategory)

            Dim newList As List(Of AccountDS.AccountCategoryRow) = _
              importAccount.Where(Function(newRow) listCat.Any(Function(oldRow) oldRow.category_type = _
              newRow.category_type AndAlso oldRow.category_name = _
              newRow.category_name) = False).ToList()
            For Each item As AccountDS.AccountCategoryRow In newList
                AccountCategoryBO.Create(item.category_name, item.category_type)
            Next
            'commitment
            Dim dsBD As CommitmentDS = CommitmentBO.GetAll

            ' Commitments are matched by id and, unlike most imported rows, keep the id from the
            ' file; for the missing ones only the id and the name are copied.
            Dim dsTmp As New CommitmentDS()
            For Each rowImport As CommitmentDS.CommitmentRow In importCommitment.Commitment
                Dim rowDB As CommitmentDS.CommitmentRow = dsBD.Commitment.FindBycommitment_id(rowImport.commitment_id)
                If rowDB Is Nothing Then
                    Dim addRow As CommitmentDS.CommitmentRow = dsTmp.Commitment.NewCommitmentRow
                    addRow.commitment_id = rowImport.commitment_id
                    addRow.commitment_name = rowImport.commitment_name
                    dsTmp.Commitment.AddCommitmentRow(addRow)
                End If
            Next
            If dsTmp.Commitment.Count > 0 Then
                CommitmentBO.Create(dsTmp)
            End If

            ' Only this insert runs inside the transaction. The deptor, workers, deptor accounts,
            ' contacts, categories and commitments saved above are already stored, and the
            ' rollback does not touch them.
            Dim trans As DbTransaction = DBCommon.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try
                importManProc.ManagerProcedure(0).deptor_id = Me.m_deptorId
                importManProc.ManagerProcedure(0).manager_id = Me.m_managerID
                ' m_manprocid is set only when Create returns. If it fails, the BOException ends
                ' StartImport's sequence before any step that would stamp the id.
                m_manprocid = ManagerProcedureBO.Create(importManProc, trans)

                If trans IsNot Nothing Then
                    trans.Commit()
                End If
            Catch ex As Exception
                trans.Rollback()
                Throw New BOException("Ошибка при импорте процедуры", ex)
            End Try

        End Sub

        Public Sub CreateBuilding(ByVal importBuilding As BuildingDS, ByVal importCreditorRegistry As CreditorRegistryDS)
            ' Each building gets a new id, and every registry row whose building_id held the old
            ' id is pointed at the new one first. The building row itself is changed last, so the
            ' comparison keeps using the old id. Example: building b with registry rows r1 and r2
            ' on b ends with b' on all three.
            For Each rowBuilding As BuildingDS.BuildingRow In importBuilding.Building
                Dim id As Guid = Guid.NewGuid()
                For Each rowRegistry As CreditorRegistryDS.CreditorRegistryRow In importCreditorRegistry.CreditorRegistry
                    If Not rowRegistry.Isbuilding_idNull Then
                        If rowRegistry.building_id.Equals(rowBuilding.building_id) Then
                            rowRegistry.building_id = id
                        End If
                    End If
                Next
                rowBuilding.building_id = id
            Next
            ' BuildingBO.Create is skipped when the file has no buildings.
            If importBuilding.Building.Count > 0 Then
                BuildingBO.Create(importBuilding)
            End If
        End Sub

        Public Sub CreateCreditorRegistry(ByVal importCreditorRegistry As CreditorRegistryDS, ByVal importContact As ContactDS)

            ' Ids are rewritten before anything is copied, so addRegistry and curRegistry receive
            ' the new ids and manproc_id.
            GetClaimAndRegistry(importCreditorRegistry)
            GetClaimPawnAndHistory(importCreditorRegistry)

            ' Snapshots of the remapped tables. The loops below copy rows through ItemArray and do
            ' not change importCreditorRegistry itself.
            Dim claimHistoryList As List(Of CreditorRegistryDS.CreditorClaimHistoryRow) = importCreditorRegistry.CreditorClaimHistory.ToList()
            Dim claimPawnList As List(Of CreditorRegistryDS.CreditorClaimPawnRow) = importCreditorRegistry.CreditorClaimPawn.ToList()

            Dim registryList As List(Of CreditorRegistryDS.CreditorRegistryRow) = importCreditorRegistry.CreditorRegistry.ToList()

            For Each row As CreditorRegistryDS.CreditorRegistryRow In registryList
                ' When a registry or claim row names a contact that is not stored, that contact is
                ' created from the file's Contact rows with its original id. A contact absent from
                ' both is not created.
                If Not row.Iscontact_idNull Then
                    Dim currentCon As ContactDS = ContactBO.GetById(row.contact_id, Nothing)
                    If currentCon.Contact.Count = 0 Then
                        For Each rowContactBD As ContactDS.ContactRow In importContact.Contact
                            If rowContactBD.contact_id = row.contact_id Then
                                Dim current As ContactDS.ContactRow = currentCon.Contact.NewContactRow
                                current.ItemArray = rowContactBD.ItemArray
                                currentCon.Contact.AddContactRow(current)
                                ContactBO.Create(currentCon, Nothing)
                            End If
                        Next
                    End If
                End If

                ' Rows are split by queue, not by the element they came from. Example: queues 3
                ' and 100 go to addRegistry and queue 11 goes to curRegistry. addRegistry is saved only
                ' when isRegistry is set, and curRegistry only when isCurRegistry is set.
                If row.queue < 11 OrElse row.queue = 100 Then
                    Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = addRegistry.CreditorRegistry.NewCreditorRegistryRow()
                    rowRegistry.ItemArray = row.ItemArray
                    addRegistry.CreditorRegistry.AddCreditorRegistryRow(rowRegistry)
                Else
                    Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = curRegistry.CreditorRegistry.NewCreditorRegistryRow()
                    rowRegistry.ItemArray = row.ItemArray
                    curRegistry.CreditorRegistry.AddCreditorRegistryRow(rowRegistry)
                End If

            Next

            ' History and pawn rows are not split by queue. Each one goes to whichever datasets
            ' the flags select, and to both when both flags are set.
            For Each rowHist As CreditorRegistryDS.CreditorClaimHistoryRow In claimHistoryList
                If isRegistry Then
                    Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = addRegistry.CreditorClaimHistory.NewCreditorClaimHistoryRow()
                    row.ItemArray = rowHist.ItemArray
                    addRegistry.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
                End If
                If isCurRegistry Then
                    Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = curRegistry.CreditorClaimHistory.NewCreditorClaimHistoryRow()
                    row.ItemArray = rowHist.ItemArray
                    curRegistry.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
                End If
            Next

            For Each rowPawn As CreditorRegistryDS.CreditorClaimPawnRow In claimPawnList
                If isRegistry Then
                    Dim row As CreditorRegistryDS.CreditorClaimPawnRow = addRegistry.CreditorClaimPawn.NewCreditorClaimPawnRow()
                    row.ItemArray = rowPawn.ItemArray
                    addRegistry.CreditorClaimPawn.AddCreditorClaimPawnRow(row)
                End If
                If isCurRegistry Then
                    Dim row As CreditorRegistryDS.CreditorClaimPawnRow = curRegistry.CreditorClaimPawn.NewCreditorClaimPawnRow()
                    row.ItemArray = rowPawn.ItemArray
                    curRegistry.CreditorClaimPawn.AddCreditorClaimPawnRow(row)
                End If
            Next

            ' Claims follow the same split as registry rows, using _queue. Example: a claim with
            ' _queue 10 goes to addRegistry and one with _queue 101 to curRegistry. The split
            ' happens regardless of the flags, which decide only which dataset is saved.
            For Each row As CreditorRegistryDS.CreditorClaimRow In importCreditorRegistry.CreditorClaim
                If Not row.Is_contact_idNull Then
                    Dim currentCon As ContactDS = ContactBO.GetById(row._contact_id, Nothing)
                    If currentCon.Contact.Count = 0 Then
                        For Each rowContactBD As ContactDS.ContactRow In importContact.Contact
                            If rowContactBD.contact_id = row._contact_id Then
                                Dim current As ContactDS.ContactRow = currentCon.Contact.NewContactRow
                                current.ItemArray = rowContactBD.ItemArray
                                currentCon.Contact.AddContactRow(current)
                                ContactBO.Create(currentCon, Nothing)
                            End If
                        Next
                    End If

                End If
                If row._queue < 11 OrElse row._queue = 100 Then
                    Dim rowClaim As CreditorRegistryDS.CreditorClaimRow = addRegistry.CreditorClaim.NewCreditorClaimRow()
                    rowClaim.ItemArray = row.ItemArray
                    addRegistry.CreditorClaim.AddCreditorClaimRow(rowClaim)
                Else
                    Dim rowClaim As CreditorRegistryDS.CreditorClaimRow = curRegistry.CreditorClaim.NewCreditorClaimRow()
                    rowClaim.ItemArray = row.ItemArray
                    curRegistry.CreditorClaim.AddCreditorClaimRow(rowClaim)
                End If

            Next

            ' Both datasets are saved in one transaction, so a failure in either one rolls back
            ' both.
            Dim trans As DbTransaction = DBCommon.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try
                If isRegistry Then
                    CreditorClaimBO.CreateCreditorRegistry(addRegistry, trans)
                End If
                If isCurRegistry Then
                    CreditorClaimBO.CreateCreditorRegistry(curRegistry, trans)
                End If
                trans.Commit()

            Catch ex As Exception
                trans.Rollback()
                Throw New BOException("Ошибка при создании реестра кредиторов", ex)

            End Try

        End Sub

        Public Sub GetClaimAndRegistry(ByVal importCreditorRegistry As CreditorRegistryDS)

            ' Each claim gets a new Guid, and every reference to its old id is rewritten: claim_id
            ' in history and pawn rows, and root_id, next_id, prev_id and claim_ref_id in other
            ' claims. Every claim triggers full scans, so the time grows with the square of the
            ' claim count.
            For Each rowClaim As CreditorRegistryDS.CreditorClaimRow In importCreditorRegistry.CreditorClaim
                Dim guidClaim As Guid = Guid.NewGuid()
                Dim listIdxHist As New List(Of Integer)
                Dim listIdxPawn As New List(Of Integer)
                For i As Integer = 0 To importCreditorRegistry.CreditorClaimHistory.Count - 1
                    If importCreditorRegistry.CreditorClaimHistory(i).claim_id = rowClaim.claim_id Then
                        listIdxHist.Add(i)
                    End If
                Next
                For Each l As Integer In listIdxHist
                    importCreditorRegistry.CreditorClaimHistory(l).claim_id = guidClaim
                Next

                For i As Integer = 0 To importCreditorRegistry.CreditorClaimPawn.Count - 1
                    If importCreditorRegistry.CreditorClaimPawn(i).claim_id = rowClaim.claim_id Then
                        listIdxPawn.Add(i)
                    End If

                Next
                For Each l As Integer In listIdxPawn
                    importCreditorRegistry.CreditorClaimPawn(l).claim_id = guidClaim
                Next

                ' Matches are collected as indices first and written afterwards. The claim's own
                ' claim_id is replaced last, so rowClaim.claim_id keeps the old value through the
                ' whole scan. A claim that is its own root is found by the root scan and gets the
                ' new id there too.
                Dim listIdxRoot As New List(Of Integer)
                Dim listIdxNext As New List(Of Integer)
                Dim listIdxPrev As New List(Of Integer)
                Dim listNewId As New List(Of Integer)
                Dim index As Integer = -1
                For i As Integer = 0 To importCreditorRegistry.CreditorClaim.Count - 1
                    If rowClaim.claim_id = importCreditorRegistry.CreditorClaim(i).root_id Then
                        listIdxRoot.Add(i)
                    End If
                    If Not importCreditorRegistry.CreditorClaim(i).Isnext_idNull Then
                        If rowClaim.claim_id = importCreditorRegistry.CreditorClaim(i).next_id Then
                            listIdxNext.Add(i)
                        End If
                    End If
                    If Not importCreditorRegistry.CreditorClaim(i).Isprev_idNull Then
                        If rowClaim.claim_id = importCreditorRegistry.CreditorClaim(i).prev_id Then
                            listIdxPrev.Add(i)
                        End If
                    End If

                    ' If two claims shared an id, index would end on the last of them, and only
                    ' that one would get the new id.
                    If rowClaim.claim_id = importCreditorRegistry.CreditorClaim(i).claim_id Then
                        index = i
                    End If
                    If Not importCreditorRegistry.CreditorClaim(i).Isclaim_ref_idNull Then
                        If rowClaim.claim_id = importCreditorRegistry.CreditorClaim(i).claim_ref_id Then
                            listNewId.Add(i)
                        End If
                    End If
                Next
                ' Example: claim a, claim b with root_id a and prev_id a, and claim c with next_id
                ' a. After these loops, b.root_id, b.prev_id and c.next_id hold a', and a itself
                ' is renamed to a' below.
                For Each l As Integer In listIdxRoot
                    importCreditorRegistry.CreditorClaim(l).root_id = guidClaim
                Next
                For Each l As Integer In listIdxNext
                    importCreditorRegistry.CreditorClaim(l).next_id = guidClaim
                Next
                For Each l As Integer In listIdxPrev
                    importCreditorRegistry.CreditorClaim(l).prev_id = guidClaim
                Next
                For Each l As Integer In listNewId
                    importCreditorRegistry.CreditorClaim(l).claim_ref_id = guidClaim
                Next
                importCreditorRegistry.CreditorClaim(index).claim_id = guidClaim

                importCreditorRegistry.CreditorClaim(index).manproc_id = m_manprocid
            Next

            'registry
            For Each rowRegistry As CreditorRegistryDS.CreditorRegistryRow In importCreditorRegistry.CreditorRegistry
                ' Registry rows are remapped after all claims. Claim remapping never touches
                ' registry_id, so the claims still carry the file's registry ids when they are
                ' compared here.
                Dim guidRegistry As Guid = Guid.NewGuid()
                Dim listIdxClaim As New List(Of Integer)
                For i As Integer = 0 To importCreditorRegistry.CreditorClaim.Count - 1
                    If importCreditorRegistry.CreditorClaim(i).registry_id = rowRegistry.registry_id Then
                        listIdxClaim.Add(i)
                    End If
                Next
                For Each k As Integer In listIdxClaim
                    importCreditorRegistry.CreditorClaim(k).registry_id = guidRegistry
                Next

                Dim listIdxRoot As New List(Of Integer)
                Dim listIdxNext As New List(Of Integer)
                Dim listIdxPrev As New List(Of Integer)
                Dim index As Integer = -1
                For i As Integer = 0 To importCreditorRegistry.CreditorRegistry.Count - 1
                    If rowRegistry.registry_id = importCreditorRegistry.CreditorRegistry(i).root_id Then
                        listIdxRoot.Add(i)
                    End If
                    If Not importCreditorRegistry.CreditorRegistry(i).Isnext_idNull Then
                        If rowRegistry.registry_id = importCreditorRegistry.CreditorRegistry(i).next_id Then
                            listIdxNext.Add(i)
                        End If
                    End If
                    If Not importCreditorRegistry.CreditorRegistry(i).Isprev_idNull Then
                        If rowRegistry.registry_id = importCreditorRegistry.CreditorRegistry(i).prev_id Then
                            listIdxPrev.Add(i)
                        End If
                    End If
                    If rowRegistry.registry_id = importCreditorRegistry.CreditorRegistry(i).registry_id Then
                        index = i
                    End If
                Next
                For Each l As Integer In listIdxRoot
                    importCreditorRegistry.CreditorRegistry(l).root_id = guidRegistry
                Next
                For Each l As Integer In listIdxNext
                    importCreditorRegistry.CreditorRegistry(l).next_id = guidRegistry
                Next
                For Each l As Integer In listIdxPrev
                    importCreditorRegistry.CreditorRegistry(l).prev_id = guidRegistry
                Next

                importCreditorRegistry.CreditorRegistry(index).registry_id = guidRegistry

                ' manproc_id is stamped here on registry rows, the same way as on claims above.
                importCreditorRegistry.CreditorRegistry(index).manproc_id = m_manprocid
            Next

        End Sub

        Public Sub GetClaimPawnAndHistory(ByVal importCreditorRegistry As CreditorRegistryDS)

            ' Pawns and history rows get new ids with the same collect-then-write scheme as
            ' claims. Their claim_id was already rewritten by GetClaimAndRegistry and is not
            ' touched here.
            For Each rowPawn As CreditorRegistryDS.CreditorClaimPawnRow In importCreditorRegistry.CreditorClaimPawn
                Dim guidPawn As Guid = Guid.NewGuid

                Dim listIdxRoot As New List(Of Integer)
                Dim listIdxNext As New List(Of Integer)
                Dim listIdxPrev As New List(Of Integer)
                Dim index As Integer = -1
                For i As Integer = 0 To importCreditorRegistry.CreditorClaimPawn.Count - 1
                    If rowPawn.pawn_id = importCreditorRegistry.CreditorClaimPawn(i).root_id Then
                        listIdxRoot.Add(i)
                    End If
                    If Not importCreditorRegistry.CreditorClaimPawn(i).Isnext_idNull Then

                        If rowPawn.pawn_id = importCreditorRegistry.CreditorClaimPawn(i).next_id Then
                            listIdxNext.Add(i)
                        End If
                    End If
                    If Not importCreditorRegistry.CreditorClaimPawn(i).Isprev_idNull Then

                        If rowPawn.pawn_id = importCreditorRegistry.CreditorClaimPawn(i).prev_id Then
                            listIdxPrev.Add(i)
                        End If
                    End If

                    If rowPawn.pawn_id = importCreditorRegistry.CreditorClaimPawn(i).pawn_id Then
                        index = i
                    End If

                Next
                For Each l As Integer In listIdxRoot
                    importCreditorRegistry.CreditorClaimPawn(l).root_id = guidPawn
                Next
                For Each l As Integer In listIdxNext
                    importCreditorRegistry.CreditorClaimPawn(l).next_id = guidPawn
                Next

                For Each l As Integer In listIdxPrev
                    importCreditorRegistry.CreditorClaimPawn(l).prev_id = guidPawn
                Next

                importCreditorRegistry.CreditorClaimPawn(index).pawn_id = guidPawn
            Next


            'history
            For Each rowHist As CreditorRegistryDS.CreditorClaimHistoryRow In importCreditorRegistry.CreditorClaimHistory
                ' History rows follow the pawn logic exactly, with hist_id as their own id column.
                Dim guidHist As Guid = Guid.NewGuid

                Dim listIdxRoot As New List(Of Integer)
                Dim listIdxNext As New List(Of Integer)
                Dim listIdxPrev As New List(Of Integer)
                Dim index As Integer = -1
                For i As Integer = 0 To importCreditorRegistry.CreditorClaimHistory.Count - 1
                    If rowHist.hist_id = importCreditorRegistry.CreditorClaimHistory(i).root_id Then
                        listIdxRoot.Add(i)
                    End If
                    If Not importCreditorRegistry.CreditorClaimHistory(i).Isnext_idNull Then

                        If rowHist.hist_id = importCreditorRegistry.CreditorClaimHistory(i).next_id Then
                            listIdxNext.Add(i)
                        End If
                    End If
                    If Not importCreditorRegistry.CreditorClaimHistory(i).Isprev_idNull Then

                        If rowHist.hist_id = importCreditorRegistry.CreditorClaimHistory(i).prev_id Then
                            listIdxPrev.Add(i)
                        End If
                    End If

                    If rowHist.hist_id = importCreditorRegistry.CreditorClaimHistory(i).hist_id Then
                        index = i
                    End If

                Next
                For Each l As Integer In listIdxRoot
                    importCreditorRegistry.CreditorClaimHistory(l).root_id = guidHist
                Next
                For Each l As Integer In listIdxNext
                    importCreditorRegistry.CreditorClaimHistory(l).next_id = guidHist
                Next

                For Each l As Integer In listIdxPrev
                    importCreditorRegistry.CreditorClaimHistory(l).prev_id = guidHist
                Next

                importCreditorRegistry.CreditorClaimHistory(index).hist_id = guidHist
            Next

        End Sub

        ''' <summary>
        ''' Вернем строку Deptor
        ''' </summary>
        ''' <param name="reader">XmlReader</param>
        Public Function GetDeptorDS(ByVal reader As System.Xml.XmlReader, ByVal deptorDs As DeptorDS) As DeptorDS
            ' The row is filled by reflection. For each child element, a DeptorRow property with
            ' the same name is sought, the following text node is read, and the text is stored
            ' through the row's column indexer, so element names must equal column names. DateTime
            ' columns go through CDate; other values are stored as text and converted by the
            ' column.
            Dim row As DeptorDS.DeptorRow = deptorDs.Deptor.NewDeptorRow()
            While reader.IsStartElement("Deptor")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(DeptorDS.DeptorRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            ' An element written with start and end tags but no text yields no
                            ' value, so that column stays null.
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' The two contact references are recorded so that CreateImportProcedure can create
            ' them first when they are missing.
            If Not row.Isifns_idNull Then listIDContacts.Add(row.ifns_id)
            If Not row.Isaccount_contact_idNull Then listIDContacts.Add(row.account_contact_id)
            ' Appends to the passed dataset and returns it, so repeated Deptor elements become
            ' extra rows; CreateImportProcedure uses only the first one.
            deptorDs.Deptor.AddDeptorRow(row)
            Return deptorDs
        End Function

        ''' <summary>
        ''' Вернем строку Worker
        ''' </summary>
        ''' <param name="reader">XmlReader</param>
        Public Function GetWorkerRow(ByVal reader As System.Xml.XmlReader, ByVal workerDS As WorkerDS) As WorkerDS.WorkerRow
            Dim row As WorkerDS.WorkerRow = workerDS.Worker.NewWorkerRow()
            While reader.IsStartElement("Worker")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(WorkerDS.WorkerRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' The file's worker_id is replaced; no other imported row is remapped to the new
            ' worker id.
            row.worker_id = System.Guid.NewGuid
            Return row
        End Function
        ''' <summary>
        ''' Вернем строку DeptorAccount
        ''' </summary>
        ''' <param name="reader">XmlReader</param>
        Public Function GetDeptorAccountRow(ByVal reader As System.Xml.XmlReader, ByVal depAccountDS As DeptorAccountDS) As DeptorAccountDS.DeptorAccountRow
            Dim row As DeptorAccountDS.DeptorAccountRow = depAccountDS.DeptorAccount.NewDeptorAccountRow()
            While reader.IsStartElement("DeptorAccount")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(DeptorAccountDS.DeptorAccountRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' The old id is stored at the same index as its replacement, and GetAccountTransaction
            ' and GetKM use that index to translate references. Parsing order therefore fixes
            ' which index each account gets.
            Me.listIdDAOld.Add(row.deptor_account_id)
            row.deptor_account_id = Guid.NewGuid()
            Me.listIdDANew.Add(row.deptor_account_id)
            Return row
        End Function
        ''' <summary>
        ''' Вернем строку ManagerProcedure
        ''' </summary>
        ''' <param name="reader">XmlReader</param>
        Public Function GetManProcDS(ByVal reader As System.Xml.XmlReader, ByVal managerProcDs As ManagerProcedureDS) As ManagerProcedureDS
            Dim row As ManagerProcedureDS.ManagerProcedureRow = managerProcDs.ManagerProcedure.NewManagerProcedureRow()
            While reader.IsStartElement("ManagerProcedure")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(ManagerProcedureDS.ManagerProcedureRow).GetProperties
                        If reader.Name = mi.Name Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                                reader.Skip()
                            End If
                        End If
                    Next
                End While
            End While
            ' Five contact references are queued for the existence check in CreateImportProcedure.
            If Not row.Isjudge_idNull Then listIDContacts.Add(row.judge_id)
            If Not row.Isnewspaper_contact_idNull Then listIDContacts.Add(row.newspaper_contact_id)
            If Not row.Isowner_contact_idNull Then listIDContacts.Add(row.owner_contact_id)
            If Not row.Isdeclarant_idNull Then listIDContacts.Add(row.declarant_id)
            If Not row.Iscontact_idNull Then listIDContacts.Add(row.contact_id)
            managerProcDs.ManagerProcedure.AddManagerProcedureRow(row)
            Return managerProcDs
        End Function
        ''' <summary>
        ''' Вернем строку Contact
        ''' </summary>
        ''' <param name="reader">XmlReader</param>
        Public Function GetContactRow(ByVal reader As System.Xml.XmlReader, ByVal contactDS As ContactDS) As ContactDS.ContactRow
            Dim row As ContactDS.ContactRow = contactDS.Contact.NewContactRow()
            While reader.IsStartElement("Contact")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(ContactDS.ContactRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                ' A value equal to the single character ¤ is not assigned, so that
                                ' column stays null in the row.
                                If reader.Value <> "¤" Then
                                    row(colName) = reader.Value
                                End If
                                reader.Skip()
                            End If
                        End If
                    Next
                End While
            End While
            ' contact_id keeps the file's value; stored contacts are later matched on that id and
            ' on inn, ogrn and name.
            Return row
        End Function

        Public Function GetAccountCategory(ByVal reader As System.Xml.XmlReader, ByVal account As AccountDS) As AccountDS.AccountCategoryRow
            Dim row As AccountDS.AccountCategoryRow = account.AccountCategory.NewAccountCategoryRow()
            While reader.IsStartElement("AccountCategory")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(AccountDS.AccountCategoryRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                ' Every value is stored as text; the category is later compared
                                ' only on category_type and category_name.
                                row(colName) = reader.Value
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            Return row
        End Function
        Public Function GetCommitment(ByVal reader As System.Xml.XmlReader, ByVal commitment As CommitmentDS) As CommitmentDS.CommitmentRow
            ' Read the same way as the other rows; commitment_id keeps its file value and is used
            ' to look up an existing commitment.
            Dim row As CommitmentDS.CommitmentRow = commitment.Commitment.NewCommitmentRow()
            While reader.IsStartElement("Commitment")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(CommitmentDS.CommitmentRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                row(colName) = reader.Value
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            Return row
        End Function
        Public Function GetBuilding(ByVal reader As System.Xml.XmlReader, ByVal importBuilding As BuildingDS) As BuildingDS.BuildingRow
            Dim row As BuildingDS.BuildingRow = importBuilding.Building.NewBuildingRow()
            While reader.IsStartElement("Building")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(BuildingDS.BuildingRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Double)) Then
                                    row(colName) = CDbl(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' manproc_id is set here, while the file is being parsed, so m_manprocid must already
            ' be set by CreateImportProcedure. building_id keeps the file's value until
            ' CreateBuilding.
            row.manproc_id = Me.m_manprocid
            Return row
        End Function
        Public Function GetCreditorClaim(ByVal reader As System.Xml.XmlReader, ByVal creditorRegistry As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimRow
            ' Decimal columns go through CDec and dates through CDate, both using the thread's
            ' current culture; the ids keep their file values until GetClaimAndRegistry.
            Dim row As CreditorRegistryDS.CreditorClaimRow = creditorRegistry.CreditorClaim.NewCreditorClaimRow()
            While reader.IsStartElement("CreditorClaim")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(CreditorRegistryDS.CreditorClaimRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Decimal)) Then
                                    row(colName) = CDec(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If

                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While

            Return row
        End Function
        Public Function GetCreditorRegistry(ByVal reader As System.Xml.XmlReader, ByVal creditorRegistry As CreditorRegistryDS) As CreditorRegistryDS.CreditorRegistryRow
            Dim row As CreditorRegistryDS.CreditorRegistryRow = creditorRegistry.CreditorRegistry.NewCreditorRegistryRow()
            While reader.IsStartElement("CreditorRegistry") OrElse reader.IsStartElement("CreditorCurRegistry")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(CreditorRegistryDS.CreditorRegistryRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Decimal)) Then
                                    row(colName) = CDec(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' manproc_id is not set here; GetClaimAndRegistry stamps it after the ids are
            ' rewritten.
            Return row
        End Function
        Public Function GetCreditorClaimHistory(ByVal reader As System.Xml.XmlReader, ByVal creditorRegistry As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimHistoryRow
            Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = creditorRegistry.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            While reader.IsStartElement("CreditorClaimHistory")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(CreditorRegistryDS.CreditorClaimHistoryRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Decimal)) Then
                                    row(colName) = CDec(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            Return row
        End Function

        Public Function GetCreditorClaimPawn(ByVal reader As System.Xml.XmlReader, ByVal creditorRegistry As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimPawnRow
            Dim row As CreditorRegistryDS.CreditorClaimPawnRow = creditorRegistry.CreditorClaimPawn.NewCreditorClaimPawnRow()
            While reader.IsStartElement("CreditorClaimPawn")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(CreditorRegistryDS.CreditorClaimPawnRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Decimal)) Then
                                    row(colName) = CDec(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            Return row
        End Function

        Public Function GetAccount(ByVal reader As System.Xml.XmlReader, ByVal importAccount As AccountDS) As AccountDS.AccountRow
            Dim row As AccountDS.AccountRow = importAccount.Account.NewAccountRow()
            While reader.IsStartElement("Account")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(AccountDS.AccountRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                                reader.Skip()
                            End If
                        End If
                    Next
                End While
            End While
            ' manproc_id is stamped while parsing. account_id keeps the file's value because
            ' ImportIncomeOutcome still pairs transactions with it before giving the copy a new
            ' id.
            row.manproc_id = Me.m_manprocid
            Return row
        End Function

        Public Function GetAccountTransaction(ByVal reader As System.Xml.XmlReader, ByVal importAccount As AccountDS) As AccountDS.AccountTransactionRow
            Dim row As AccountDS.AccountTransactionRow = importAccount.AccountTransaction.NewAccountTransactionRow()
            While reader.IsStartElement("AccountTransaction")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(AccountDS.AccountTransactionRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Decimal)) Then
                                    row(colName) = CDec(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                                reader.Skip()
                            End If
                        End If
                    Next
                End While
            End While

            ' A deptor_account_id found in listIdDAOld is replaced by the new id at the same
            ' index. An id missing from the list is kept, and ImportIncomeOutcome handles it
            ' later.
            If Not row.Isdeptor_account_idNull Then
                For i As Integer = 0 To Me.listIdDAOld.Count - 1
                    If row.deptor_account_id = Me.listIdDAOld(i) Then
                        row.deptor_account_id = Me.listIdDANew(i)
                    End If
                Next
            End If

            ' transaction_id is replaced, but account_id is left as in the file so that the
            ' transaction can still be paired with its account.
            row.transaction_id = Guid.NewGuid

            Return row
        End Function

        Public Function GetFinanaliz(ByVal reader As System.Xml.XmlReader, ByVal importFA As FinanalizDS) As FinanalizDS.FinanalizRow
            Dim row As FinanalizDS.FinanalizRow = importFA.Finanaliz.NewFinanalizRow()
            While reader.IsStartElement("Finanaliz")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(FinanalizDS.FinanalizRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                ' _step is assigned through its typed property with CInt instead
                                ' of through the column indexer.
                                If colName = "_step" Then
                                    row._step = CInt(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Double)) Then
                                    row(colName) = CDbl(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' finanaliz_id and manproc_id are rewritten in ImportFA after all rows have been read.
            Return row
        End Function

        Public Function GetFinanalizData(ByVal reader As System.Xml.XmlReader, ByVal importDataFA As FinanalizDataDS) As FinanalizDataDS.FinanalizDataRow
            Dim row As FinanalizDataDS.FinanalizDataRow = importDataFA.FinanalizData.NewFinanalizDataRow()
            While reader.IsStartElement("FinanalizData")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(FinanalizDataDS.FinanalizDataRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Double)) Then
                                    row(colName) = CDbl(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            ' data_id and finanaliz_id are replaced in ImportFA, and only for rows whose Finanaliz
            ' parent is in the file.
            Return row
        End Function

        Public Function GetKM(ByVal reader As System.Xml.XmlReader, ByVal importKM As ItemListDS) As ItemListDS.ItemListRow
            Dim row As ItemListDS.ItemListRow = importKM.ItemList.NewItemListRow()
            While reader.IsStartElement("ItemList")
                While reader.Read() AndAlso reader.IsStartElement()
                    Dim mi As PropertyInfo
                    For Each mi In GetType(ItemListDS.ItemListRow).GetProperties
                        If reader.Name = mi.Name.ToString() Then
                            Dim colName As String = reader.Name
                            If reader.Read() AndAlso reader.HasValue Then
                                If mi.PropertyType.Equals(GetType(DateTime)) Then
                                    row(colName) = CDate(reader.Value)
                                ElseIf mi.PropertyType.Equals(GetType(Double)) Then
                                    row(colName) = CDbl(reader.Value)
                                Else
                                    row(colName) = reader.Value
                                End If
                            End If
                            reader.Skip()
                        End If
                    Next
                End While
            End While
            If Not isNote Then
                row.SetcommentNull()
            End If
            ' bank holds a deptor account id and is translated with the same old/new lists as
            ' transactions; a value not found in the lists keeps the file's id.
            If Not row.IsbankNull Then
                For i As Integer = 0 To Me.listIdDAOld.Count - 1
                    If Me.listIdDAOld(i) = row.bank Then
                        row.bank = Me.listIdDANew(i)
                    End If
                Next
            End If

            row.item_id = Guid.NewGuid()
            row.manproc_id = Me.m_manprocid
            Return row
        End Function

        ''' <summary>
        ''' An imported contact is new only if no contact in the database matches it by id, by inn,
        ''' by ogrn, or by a full name that is not empty when it has neither inn nor ogrn. Example: an imported contact
        ''' with inn 123 and a stored contact with inn 123 is not new. An imported contact with a
        ''' different inn is new even if its name is already stored, because the name counts only
        ''' when both inn and ogrn are empty.
        ''' </summary>
        Public Function GetNewContact(ByVal importContact As ContactDS, ByVal newContacts As ContactDS) As ContactDS
            ' All stored contacts are loaded once, and each imported contact is compared against
            ' every one of them.
            Dim oldContacts As List(Of ContactDS.ContactRow) = ContactBO.GetAll("").Contact.ToList()
            Dim newList As List(Of ContactDS.ContactRow) = _
              importContact.Contact.Where(Function(newRow) oldContacts.Any(Function(oldRow) oldRow.contact_id = newRow.contact_id _
              OrElse (oldRow.ContactFullName = newRow.ContactFullName AndAlso newRow.ContactFullName <> String.Empty AndAlso newRow.IsinnNull AndAlso _
              newRow.IsogrnNull) OrElse (Not newRow.IsinnNull AndAlso oldRow.inn = newRow.inn) OrElse (Not newRow.IsogrnNull AndAlso oldRow.ogrn = newRow.ogrn)) = False).ToList()
            ' Rows are copied into newContacts, which is the caller's dataset and is also
            ' returned; when isNote is false, each copy loses its description.
            For Each item As ContactDS.ContactRow In newList
                Dim currentRow As ContactDS.ContactRow = newContacts.Contact.NewContactRow
                currentRow.ItemArray = item.ItemArray
                If Not isNote Then
                    currentRow.SetdescriptionNull()
                End If
                newContacts.Contact.AddContactRow(currentRow)
            Next
            Return newContacts
        End Function

        Public Sub GetOldPropertyToContact(ByVal importContact As ContactDS)
            ' The candidate list is the imported table itself, so each row matches at least itself
            ' by contact_id, and newContact ends up holding all imported contacts in table order.
            Dim oldContact As List(Of ContactDS.ContactRow) = _
                importContact.Contact.ToList()
            ' newContacts is the full stored contact table; it is changed in place and then passed
            ' to ContactBO.Update in a single call.
            Dim newContacts As ContactDS = ContactBO.GetAll("")
            Dim newContact As List(Of ContactDS.ContactRow) = _
              importContact.Contact.Where(Function(newRow) oldContact.Any(Function(oldRow) oldRow.contact_id = newRow.contact_id _
              OrElse (oldRow.ContactFullName = newRow.ContactFullName AndAlso newRow.IsinnNull AndAlso _
              newRow.IsogrnNull) OrElse (Not newRow.IsinnNull AndAlso oldRow.inn = newRow.inn) OrElse (Not newRow.IsogrnNull AndAlso oldRow.ogrn = newRow.ogrn))).ToList()

            For i As Integer = 0 To newContact.Count - 1
                For j As Integer = 0 To newContacts.Contact.Count - 1
                    ' A name matches only when it is not empty and the two INNs, where both are
                    ' set, are the same: a namesake with another INN is another contact.
                    If (newContacts.Contact(j).ContactFullName = newContact(i).ContactFullName AndAlso newContact(i).ContactFullName <> String.Empty AndAlso _
                    (newContact(i).IsinnNull OrElse newContacts.Contact(j).IsinnNull OrElse newContacts.Contact(j).inn = newContact(i).inn)) OrElse _
                    newContacts.Contact(j).contact_id = newContact(i).contact_id Then
                        ' The stored values are saved into description first. Then every column of
                        ' the imported row is copied over except description, Guid-typed columns
                        ' and DataRow's own members, so the stored contact keeps its ids and Guid
                        ' references. One imported contact can overwrite several stored ones, for
                        ' example two stored namesakes that have no INN.
                        newContacts.Contact(j).description = PropertysContact(newContacts.Contact(j))
                        Dim objectType As Type = GetType(ContactDS.ContactRow)
                        Dim propertiesType As PropertyInfo() = objectType.GetProperties()
                        For Each mi As PropertyInfo In propertiesType
                            If mi.Name.Equals("RowError") OrElse mi.Name.Equals("RowState") OrElse mi.Name.Equals("Table") OrElse _
                            mi.Name.Equals("Item") OrElse mi.Name.Equals("ItemArray") OrElse mi.Name.Equals("HasErrors") OrElse mi.Name.Equals("description") _
                            OrElse mi.PropertyType.Equals(GetType(Guid)) Then
                                Continue For
                            End If
                            newContacts.Contact(j)(mi.Name) = newContact(i)(mi.Name)
                        Next
                    End If
                Next
            Next
            Dim changerGuid As Guid
            ' newContact(0) exists because CreateImportProcedure calls this method only when the
            ' file has contacts.
            ContactBO.Update(newContacts, newContact(0), changerGuid, Nothing)
        End Sub

        ''' <summary>
        ''' Вернем строку свойств контрагента
        ''' </summary>
        ''' <param name="rowContact">row object Contact</param>
        Public Function PropertysContact(ByVal rowContact As ContactDS.ContactRow) As String
            ' Builds a text block of the contact's current values, one labelled line per field and
            ' only for fields that are not null; the two address headings are always written.
            ' Example: a contact with only a name and an INN yields the timestamped header, those
            ' two lines and the two address headings with nothing under them.
            Dim strProperty As String = String.Empty
            strProperty &= String.Format("Свойства контрагента до импорта {0}", DateTime.Now.ToString())

            If Not (rowContact.IsContactFullNameNull()) Then
                strProperty &= String.Format(vbCrLf & "Назавание/ФИО: {0}", rowContact.ContactFullName)
            End If
            If Not (rowContact.IsContactTypeNameNull()) Then
                strProperty &= String.Format(vbCrLf & "Тип: {0}", rowContact.ContactTypeName)
            End If

            If Not (rowContact.IsdirectorNull()) Then
                strProperty &= String.Format(vbCrLf & "Руководитель: {0}", rowContact.director)
            End If

            If Not (rowContact.IsinnNull()) Then
                strProperty &= String.Format(vbCrLf & "ИНН: {0}", rowContact.inn)
            End If

            If Not (rowContact.IskppNull()) Then
                strProperty &= String.Format(vbCrLf & "КПП: {0}", rowContact.kpp)
            End If

            If Not (rowContact.IsogrnNull()) Then
                strProperty &= String.Format(vbCrLf & "ОГРН: {0}", rowContact.ogrn)
            End If

            strProperty &= String.Format(vbCrLf & vbCrLf & "Адрес местонахождения/регистрации: ")

            If Not (rowContact.Ispost_indexNull()) Then
                strProperty &= String.Format(vbCrLf & "Индекс: {0}", rowContact.post_index)
            End If

            If Not (rowContact.Isregion1Null()) Then
                strProperty &= String.Format(vbCrLf & "Субъект РФ, район: {0}", rowContact.region1)
            End If

            If Not (rowContact.IscityNull()) Then
                strProperty &= String.Format(vbCrLf & "Населенный пункт: {0}", rowContact.city)
            End If

            If Not (rowContact.Isa_addressNull()) Then
                strProperty &= String.Format(vbCrLf & "Адрес (улица): {0}", rowContact.a_address)
            End If

            strProperty &= String.Format(vbCrLf & vbCrLf & "Адрес для почтовых уведомлений: ")

            If Not (rowContact.Ispost_index2Null()) Then
                strProperty &= String.Format(vbCrLf & "Индекс: {0}", rowContact.post_index2)
            End If

            If Not (rowContact.Isregion2Null()) Then
                strProperty &= String.Format(vbCrLf & "Субъект РФ, район: {0}", rowContact.region2)
            End If

            If Not (rowContact.Iscity2Null()) Then
                strProperty &= String.Format(vbCrLf & "Населенный пункт: {0}", rowContact.city2)
            End If

            If Not (rowContact.Isa_address2Null()) Then
                strProperty &= String.Format(vbCrLf & "Адрес (улица): {0}", rowContact.a_address2)
            End If

            If Not (rowContact.Isphone_codeNull()) Then
                strProperty &= String.Format(vbCrLf & vbCrLf & "Телефонный код: {0}", rowContact.phone_code)
            End If

            If Not (rowContact.IsphoneNull()) Then
                strProperty &= String.Format(vbCrLf & "Телефон: {0}", rowContact.phone)
            End If

            If Not (rowContact.IsemailNull()) Then
                strProperty &= String.Format(vbCrLf & "Эл. почта: {0}", rowContact.email)
            End If

            If Not (rowContact.IscelphoneNull()) Then
                strProperty &= String.Format(vbCrLf & "Моб. телефон: {0}", rowContact.celphone)
            End If

            If Not (rowContact.IsfaxNull()) Then
                strProperty &= String.Format(vbCrLf & "Факс: {0}", rowContact.fax)
            End If

            If Not (rowContact.Isbank_nameNull()) Then
                strProperty &= String.Format(vbCrLf & vbCrLf & "Банк: {0}", rowContact.bank_name)
            End If

            If Not (rowContact.Isbank_branch_nameNull()) Then
                strProperty &= String.Format(vbCrLf & "Отделение банка: {0}", rowContact.bank_branch_name)
            End If
            If Not (rowContact.Isbank_bikNull()) Then
                strProperty &= String.Format(vbCrLf & "БИК: {0}", rowContact.bank_bik)
            End If

            If Not (rowContact.Isbank_korrschetNull()) Then
                strProperty &= String.Format(vbCrLf & "Корр/счет: {0}", rowContact.bank_korrschet)
            End If

            If Not (rowContact.Isbank_schetNull()) Then
                strProperty &= String.Format(vbCrLf & "Расчетный счет: {0}", rowContact.bank_schet)
            End If

            If Not (rowContact.Isbank_requisitesNull()) Then
                strProperty &= String.Format(vbCrLf & vbCrLf & "Реквизиты банка: {0}", rowContact.bank_requisites)
            End If

            ' The old description goes last, so each overwrite carries the earlier snapshots
            ' inside the new one.
            If Not (rowContact.IsdescriptionNull()) Then
                strProperty &= String.Format(vbCrLf & vbCrLf & "Примечание: {0}", rowContact.description)
            End If

            Return strProperty
        End Function
        ''' <summary>
        ''' These accessors expose ids set during the import. DeptorID and ProcedureID stay empty
        ''' until CreateImportProcedure runs, and ManProcID until ManagerProcedureBO.Create returns.
        ''' </summary>
        Public Function ManagerID() As Guid
            Return Me.m_managerID
        End Function

        Public Function DeptorID() As Guid
            Return Me.m_deptorId
        End Function

        Public Function ProcedureID() As Guid
            Return Me.m_procedureId
        End Function

        Public Function ManProcID() As Guid
            Return Me.m_manprocid
        End Function

        ''' <summary>
        ''' This method and the next one are predicates for the FirstOrDefault lookups in
        ''' DeleteImportData.
        ''' </summary>
        Private Function DeleteImportDataManProcRow(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Boolean
            Return row.manproc_id = Me.m_manprocid
        End Function

        Private Function DeleteImportDataDeptor(ByVal row As DeptorDS.DeptorRow) As Boolean
            Return row.deptor_id = Me.m_deptorId
        End Function

    End Class

End Namespace
