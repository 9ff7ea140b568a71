' Writes one bankruptcy procedure, with its debtor, workers, accounts, contacts, lookup
' categories, commitments, creditor registries, financial analysis, estate items and
' income/expense records, to an XML file on a worker thread. Export starts the thread on
' StartExport, which creates the shared writer _xtw and calls the Export* methods in a fixed
' order; each writes its rows as sibling elements through WriteXml. Constructor flags choose which
' sections are written; a section that is switched off writes an empty placeholder element
' instead. ExportCancel and Dispose close the same writer, so they expect StartExport to have
' created it already.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports System.IO
Imports System.Xml
Imports GALRIRIX.Common.Sys
Imports System.Threading
Imports System.Windows.Forms
Imports log4net

Namespace GALRIRIX.GARTARO.Interop
    ''' <summary>
    ''' The state behind ProcArgs and CurrentThread comes from ThreadProc; here that state is set by
    ''' StartExport and ExportCancel and read by the caller.
    ''' </summary>
    Public Class ProcedureExport
        Inherits ThreadProc

#Region "Свойства"

        ''' <summary>
        ''' When False, note, description and comment columns are set to DBNull before writing, so
        ''' WriteXml leaves those elements out.
        ''' </summary>
        Private _isNote As Boolean
        Private _isCreditorRegistry As Boolean
        Private _isCurRegistry As Boolean
        Private _version As String
        ''' <summary>
        ''' Takes the plain-text run log, kept apart from the log4net _logger.
        ''' </summary>
        Private _writeLog As New WriteLog
        ''' <summary>
        ''' Created in StartExport and shared by every Export* method; StartExport, ExportCancel and
        ''' Dispose can each close it.
        ''' </summary>
        Private _xtw As XmlWriter
        Private _isFinanaliz As Boolean
        Private _isMassa As Boolean
        Private _isOutcome As Boolean
        ''' <summary>
        ''' The procedure id keys the procedure, contacts, registry, financial analysis, estate and
        ''' account sections.
        ''' </summary>
        Private _manProcId As Guid
        Private _deptorID As Guid
        ''' <summary>
        ''' Compared with two fixed ids in StartExport to choose the debtor writer, and passed to
        ''' the contact filter.
        ''' </summary>
        Private _procID As Guid
        ''' <summary>
        ''' Export replaces this with a fresh event for each run and hands it to the thread, which
        ''' closes it on success; ExportCancel resets it.
        ''' </summary>
        Private _exportStop As New ManualResetEvent(False)
        Private _fileName As String
        Private _isBuilderDeptor As Boolean
        Private _logger As ILog = LogManager.GetLogger(GetType(ProcedureExport))

#End Region

        ''' <summary>
        ''' Only stores the ids and options; nothing is read or written until Export runs.
        ''' </summary>
        Public Sub New(ByVal manProc As Guid, ByVal deptorId As Guid, ByVal procedure As Guid, ByVal fileName As String,
                       ByVal isNote As Boolean, ByVal isCreditorRegistry As Boolean, ByVal version As String,
                       ByVal isCurRegistry As Boolean, ByVal isFinanaliz As Boolean, ByVal isMassa As Boolean,
                       ByVal isOutcome As Boolean, Optional ByVal isBuilderDeptor As Boolean = False)
            _manProcId = manProc
            _deptorID = deptorId
            _procID = procedure
            _isNote = isNote
            _isCreditorRegistry = isCreditorRegistry
            _isCurRegistry = isCurRegistry
            _isFinanaliz = isFinanaliz
            _isMassa = isMassa
            _isOutcome = isOutcome
            _version = version
            _fileName = fileName
            _isBuilderDeptor = isBuilderDeptor
        End Sub

        ''' <summary>
        ''' Calls Close on _xtw, so it expects StartExport to have created the writer; the ids are
        ''' then set to Guid.Empty.
        ''' </summary>
        Public Sub Dispose()
            _xtw.Close()
            _deptorID = Guid.Empty
            _manProcId = Guid.Empty
            _procID = Guid.Empty
        End Sub

#Region "Методы"
        '―――――――――――――――――――――――――――――――――――――――――――――
        ' Название: Export
        ' Описание: Инициализация процесса экспорта
        '―――――――――――――――――――――――――――――――――――――――――――――
        Public Sub Export()
            ' StartExport runs on this new thread, and the event is passed as its argument, not
            ' read from the field.
            Me.CurrentThread = New Thread(New ParameterizedThreadStart(AddressOf StartExport))
            _exportStop = New ManualResetEvent(False)
            Me.CurrentThread.Start(CObj(_exportStop))
            ' The calling thread blocks for 1.5 seconds after the worker has started, then
            ' returns.
            Thread.Sleep(1500)
        End Sub

        '―――――――――――――――――――――――――――――――――――――――――――――
        ' Название: ExportCancel
        ' Описание: Отмена экспорта
        '―――――――――――――――――――――――――――――――――――――――――――――
        Public Sub ExportCancel(ByVal form As Form)
            ' Cancel and CanCanceled are set before the abort, so the state is already Cancel when
            ' StartExport's Catch block runs and that block keeps it.
            _exportStop.Reset()
            Me.ProcArgs.State = State.Cancel
            Me.ProcArgs.CanCanceled = True
            _xtw.Close()
            Me.CurrentThread.Abort()
        End Sub

        '―――――――――――――――――――――――――――――――――――――――――――――
        ' Название: StartExport
        ' Описание: Метод, в котором производится экспорт
        '―――――――――――――――――――――――――――――――――――――――――――――
        Public Sub StartExport(ByVal objectToEvent As Object)
            Try
                Dim exportStop As ManualResetEvent = DirectCast(objectToEvent, ManualResetEvent)
                ' A run whose State is already Completed writes nothing; only the Finally lines go
                ' to the log.
                If Not Me.ProcArgs.State.ToString = State.Completed.ToString Then
                    _writeLog.WriteLogText("Экспорт процедуры")
                    _logger.Info("Начат экспорт процедуры")
                    _writeLog.WriteLogText("")
                    Dim xtws As New XmlWriterSettings
                    xtws.Indent = True
                    ' Fragment conformance lets the file hold many top-level sibling elements with
                    ' no single root, which is what the Export* methods produce.
                    xtws.ConformanceLevel = ConformanceLevel.Fragment
                    _xtw = XmlWriter.Create(_fileName, xtws)
                    ' State is set to None only after the file has been created, so a failure to
                    ' create it ends with the Exception state.
                    Me.ProcArgs.State = State.None
                    ExportManProc(_xtw, _manProcId)
                    ' ProcArgs.Count is set to 10 after each section; the same assignment is
                    ' repeated below.
                    Me.ProcArgs.Count = 10
                    ' These two procedure ids route to ExportPhysicalDeptor, which copies the
                    ' debtor's own name into the manager name fields; every other id uses
                    ' ExportDeptor.
                    If _procID.ToString = "0000000a-0000-0000-0000-000000000000" _
                        OrElse _procID.ToString = "00000009-0000-0000-0000-000000000000" Then
                        ExportPhysicalDeptor(_xtw, _deptorID)
                        Me.ProcArgs.Count = 10
                    Else
                        ExportDeptor(_xtw, _deptorID)
                        Me.ProcArgs.Count = 10
                    End If
                    ExportWorker(_xtw, _deptorID)
                    Me.ProcArgs.Count = 10
                    ExportDeptorAccount(_xtw, _deptorID)
                    Me.ProcArgs.Count = 10
                    ExportProcedureContacts(_xtw, _procID, _deptorID, _manProcId)
                    Me.ProcArgs.Count = 10
                    ' Lookup categories and commitments are written with no procedure or debtor
                    ' filter.
                    ExportServiesLookup(_xtw)
                    Me.ProcArgs.Count = 10
                    ExportCommitment(_xtw)
                    Me.ProcArgs.Count = 10
                    ExportRegistry(_xtw, _manProcId)
                    Me.ProcArgs.Count = 10
                    ExportFinAnaliz(_xtw, _manProcId)
                    Me.ProcArgs.Count = 10
                    ExportKM(_xtw, _manProcId)
                    Me.ProcArgs.Count = 10
                    ExportIncomeOutcome(_xtw, _manProcId)
                    Me.ProcArgs.Count = 10
                    ' The writer is closed before State becomes Completed, so a caller that sees
                    ' Completed can open a finished file.
                    _xtw.Close()
                    Me.ProcArgs.State = State.Completed
                    exportStop.Close()
                    _logger.Info("Экспорт завершён")
                End If
            Catch ex As Exception
                ' A cancel from ExportCancel has already set Cancel; this check keeps it from
                ' being replaced with Exception.
                If Not Me.ProcArgs.State.ToString = State.Cancel.ToString Then
                    Me.ProcArgs.State = State.Exception
                End If
                _writeLog.WriteLogText("Произошла ошибка:")
                _writeLog.WriteLogText(ex.Message)
                Me.CurrentThread.Abort()
            Finally
                ' Runs on success, failure and cancel alike, so the log always ends with the same
                ' closing lines.
                _writeLog.WriteLogText("")
                _writeLog.WriteLogText("Экспорт закончен.")
            End Try
        End Sub
#End Region

#Region " Приватные функции "
#Region "Экспорт ответов"
        ''' <summary>
        ''' Collects the property names in the order given by the PropertyInfo array.
        ''' </summary>
        Public Function GetFieldsNameDataSet(ByVal propertyInfo As Reflection.PropertyInfo()) As ArrayList
            Dim fields As New ArrayList
            For Each p As Reflection.PropertyInfo In propertyInfo
                fields.Add(p.Name)
            Next
            Return fields
        End Function

        ''' <summary>
        ''' Copies the row values into a list; WriteXml pairs them by index with the names from
        ''' GetFieldsNameDataSet.
        ''' </summary>
        Public Function GetValueFields(ByVal value As Object()) As ArrayList
            Dim values As New ArrayList
            For Each o As Object In value
                values.Add(o)
            Next
            Return values
        End Function

        ''' <summary>
        ''' Writes one child element per value, named by the property at the same index, so the
        ''' property list must be at least as long as the value array.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter, ByVal propertyInfo As Reflection.PropertyInfo(), ByVal value As Object())
            Dim fields As ArrayList = Me.GetFieldsNameDataSet(propertyInfo)
            Dim values As IList = Me.GetValueFields(value)
            For i As Integer = 0 To values.Count - 1
                ' Null columns hold DBNull, whose ToString is an empty string, so they and empty
                ' strings write no element; the listed names are DataRow's own properties.
                ' Example: a description set to null writes no description element.
                If (Not values(i).ToString = String.Empty) AndAlso (Not fields(i) = "RowError") AndAlso _
                    (Not fields(i) = "Table") AndAlso (Not fields(i) = "Item") AndAlso (Not fields(i) = "RowState") AndAlso _
                (Not fields(i) = "ItemArray") AndAlso (Not fields(i) = "HasErrors") Then
                    writer.WriteElementString(fields(i).ToString, values(i).ToString)
                End If
            Next
            values.Clear()
        End Sub

        Public Sub ExportPhysicalDeptor(ByVal writer As XmlWriter, ByVal deptorID As Guid)
            _logger.Info("Экспорт данных о должнике")
            ' Only row 0 is read, so the debtor id must load at least one row; otherwise the index
            ' throws and StartExport records Exception.
            Dim ds As DeptorDS = DeptorBO.GetById(deptorID, Nothing)
            ' Only the loaded row is changed before writing; nothing here saves it back.
            ds.Deptor(0).manager_firstname = ds.Deptor(0).first_name
            ds.Deptor(0).manager_lastname = ds.Deptor(0).last_name
            ds.Deptor(0).manager_middlename = ds.Deptor(0).middle_name
            writer.WriteStartElement(ds.Deptor.TableName)
            Me.WriteXml(writer, GetType(DeptorDS.DeptorRow).GetProperties, ds.Deptor(0).ItemArray)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        Public Sub ExportDeptor(ByVal writer As XmlWriter, ByVal deptorID As Guid)
            _logger.Info("Экспорт данных о должнике")
            ' Same precondition as the physical-person case: row 0 must exist.
            Dim ds As DeptorDS = DeptorBO.GetById(deptorID, Nothing)
            writer.WriteStartElement(ds.Deptor.TableName)
            Me.WriteXml(writer, GetType(DeptorDS.DeptorRow).GetProperties, ds.Deptor(0).ItemArray)
            writer.WriteEndElement()
            writer.Flush()
        End Sub

        Public Sub ExportWorker(ByVal writer As XmlWriter, ByVal deptorID As Guid)
            _logger.Info("Экспорт данных о работниках")

            ' Writes one Worker element per row, possibly none.
            Dim ds As WorkerDS = WorkerBO.GetByDeptorId(deptorID, Nothing)
            For i As Integer = 0 To ds.Worker.Count - 1
                writer.WriteStartElement(ds.Worker.TableName)
                Me.WriteXml(writer, GetType(WorkerDS.WorkerRow).GetProperties, ds.Worker(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub

        Public Sub ExportManProc(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            _logger.Info("Экспорт данных о процедуре")

            ' The version element and the row element are written together for each row, so the
            ' version comes before each procedure row in the file.
            Dim ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcID, Nothing)
            For i As Integer = 0 To ds.ManagerProcedure.Count - 1
                ' Done before WriteXml so that, with notes off, the description element is left
                ' out.
                If _isNote = False Then
                    ds.ManagerProcedure(i).SetdescriptionNull()
                End If
                ' The version is passed as the namespace URI of an empty GARTAROVersion element, not
                ' as its text, so a reader has to take it from the namespace. It is written once
                ' per procedure row: never if there are no rows, and repeatedly if there are
                ' several.
                writer.WriteStartElement("GARTAROVersion", _version)
                writer.WriteEndElement()
                writer.WriteStartElement(ds.ManagerProcedure.TableName)
                Me.WriteXml(writer, GetType(ManagerProcedureDS.ManagerProcedureRow).GetProperties, ds.ManagerProcedure(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub

        Public Sub ExportFinAnaliz(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            If _isFinanaliz = True Then
                _logger.Info("Экспорт финанализа")

                ' Each analysis header is followed at once by its own data rows, so a reader can
                ' assign data rows to the header just before them.
                Dim ds As FinanalizDS = FinanalizBO.GetList(manProcID)
                Dim ds2 As FinanalizDataDS
                For i As Integer = 0 To ds.Finanaliz.Count - 1
                    ds2 = FinanalizDataBO.GetList(ds.Finanaliz(i).finanaliz_id)
                    writer.WriteStartElement(ds.Finanaliz.TableName)
                    Me.WriteXml(writer, GetType(FinanalizDS.FinanalizRow).GetProperties, ds.Finanaliz(i).ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                    For Each r As FinanalizDataDS.FinanalizDataRow In ds2.FinanalizData
                        writer.WriteStartElement(ds2.FinanalizData.TableName)
                        Me.WriteXml(writer, GetType(FinanalizDataDS.FinanalizDataRow).GetProperties, r.ItemArray)
                        writer.WriteEndElement()
                        writer.Flush()
                    Next
                Next
            Else
                ' The placeholder uses the section name, with a fixed note as namespace URI and no
                ' content, so the file shows that the section was switched off.
                writer.WriteStartElement("Finanaliz", "Раздел не экспортировался")
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        Public Sub ExportProcedureContacts(ByVal writer As XmlWriter, ByVal procID As Guid, ByVal deptorID As Guid,
                                           ByVal manProcId As Guid)
            _logger.Info("Экспорт данных о контрагентах")

            ' The filter fills an empty ContactDS; contacts named in the debtor and procedure
            ' records that the filter does not return are then added.
            Dim ds As ContactDS = New ContactDS
            Dim dsCont As ContactDS = ContactBO.GetByFilter(ds, procID, deptorID, String.Empty, New ArrayList, True)
            'Дополним справочник из полей наших организации
            Dim ddsDeptor As GALRIRIX.GARTARO.Data.DeptorDS = DeptorBO.GetById(deptorID, Nothing)
            ' Each referenced contact is added only when its id column is not null, and the lookup
            ' by id must return at least one row.
            If Not ddsDeptor.Deptor(0).Isifns_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(ddsDeptor.Deptor(0).ifns_id, Nothing).Contact(0)
                ' A DataRow can belong to one table only, so the fetched row is copied into a new
                ' row of dsCont's table and not added directly.
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                ' Contacts are kept unique by contact_id. Example: when judge_id and declarant_id
                ' name the same contact, it is added once.
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            If Not ddsDeptor.Deptor(0).Isaccount_contact_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(ddsDeptor.Deptor(0).account_contact_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            'Дополним справочник из полей процедуры
            Dim dtMan As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId, Nothing)
            ' Only the first procedure row supplies the judge, contact, newspaper, declarant and
            ' owner references.
            If Not dtMan.ManagerProcedure(0).Isjudge_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(dtMan.ManagerProcedure(0).judge_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            If Not dtMan.ManagerProcedure(0).Iscontact_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(dtMan.ManagerProcedure(0).contact_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            If Not dtMan.ManagerProcedure(0).Isnewspaper_contact_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(dtMan.ManagerProcedure(0).newspaper_contact_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            If Not dtMan.ManagerProcedure(0).Isdeclarant_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(dtMan.ManagerProcedure(0).declarant_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If

            If Not dtMan.ManagerProcedure(0).Isowner_contact_idNull Then
                Dim dt As ContactDS.ContactRow = ContactBO.GetById(dtMan.ManagerProcedure(0).owner_contact_id, Nothing).Contact(0)
                Dim dr As ContactDS.ContactRow = dsCont.Contact.NewContactRow
                dr.ItemArray = dt.ItemArray
                Dim result = dsCont.Contact.Any(Function(c) c.contact_id = dr.contact_id)
                If result = False Then
                    dsCont.Contact.AddContactRow(dr)
                End If
            End If


            ' The description is removed after the merge, so the added contacts follow the notes
            ' option too.
            For i As Integer = 0 To dsCont.Contact.Count - 1
                If _isNote = False Then
                    dsCont.Contact(i).SetdescriptionNull()
                End If
                writer.WriteStartElement(dsCont.Contact.TableName)
                Me.WriteXml(writer, GetType(ContactDS.ContactRow).GetProperties, dsCont.Contact(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub


        Public Sub ExportDeptorAccount(ByVal writer As XmlWriter, ByVal deptorID As Guid)
            _logger.Info("Экспорт данных о счетах")

            ' With notes off, each account loses its account_note column before writing.
            Dim dt As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(deptorID)
            For i As Integer = 0 To dt.DeptorAccount.Count - 1
                If _isNote = False Then
                    dt.DeptorAccount(i).Setaccount_noteNull()
                End If
                writer.WriteStartElement(dt.DeptorAccount.TableName)
                Me.WriteXml(writer, GetType(DeptorAccountDS.DeptorAccountRow).GetProperties, dt.DeptorAccount(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub

        Public Sub ExportIncomeOutcome(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            If _isOutcome = True Then
                _logger.Info("Экспорт доходов/расходов")

                ' Each account element is followed by its type 1 transactions and then its type 2
                ' transactions, so transactions come after the account they belong to.
                Dim dsAccount As AccountDS = AccountBO.GetAll(manProcID)
                Dim dsTransaction As AccountDS
                For j As Integer = 0 To dsAccount.Account.Count - 1
                    If Not _isNote Then
                        dsAccount.Account(j).SetnotesNull()
                    End If
                    writer.WriteStartElement(dsAccount.Account.TableName)
                    Me.WriteXml(writer, GetType(AccountDS.AccountRow).GetProperties, dsAccount.Account(j).ItemArray)
                    writer.WriteEndElement()
                    ' With notes off, the notes column of each transaction is also set to null.
                    dsTransaction = AccountTransactionBO.GetByTypeAccountId(dsAccount.Account(j).account_id, 1)
                    For i As Integer = 0 To dsTransaction.AccountTransaction.Count - 1
                        If Not _isNote Then
                            dsTransaction.AccountTransaction(i).SetnotesNull()
                        End If
                        writer.WriteStartElement(dsTransaction.AccountTransaction.TableName)
                        Me.WriteXml(writer, GetType(AccountDS.AccountTransactionRow).GetProperties, dsTransaction.AccountTransaction(i).ItemArray)
                        writer.WriteEndElement()
                        writer.Flush()
                    Next

                    dsTransaction = AccountTransactionBO.GetByTypeAccountId(dsAccount.Account(j).account_id, 2)
                    For i As Integer = 0 To dsTransaction.AccountTransaction.Count - 1
                        If Not _isNote Then
                            dsTransaction.AccountTransaction(i).SetnotesNull()
                        End If
                        writer.WriteStartElement(dsTransaction.AccountTransaction.TableName)
                        Me.WriteXml(writer, GetType(AccountDS.AccountTransactionRow).GetProperties, dsTransaction.AccountTransaction(i).ItemArray)
                        writer.WriteEndElement()
                        writer.Flush()
                    Next
                Next
            Else
                ' The placeholder is named AccountTransaction, not Account.
                writer.WriteStartElement("AccountTransaction", "Раздел не экспортировался")
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        Public Sub ExportKM(ByVal writer As XmlWriter, ByVal manProcID As Guid)
            If _isMassa = True Then
                _logger.Info("Экспорт конкурсной массы")
                ' Estate items: with notes off, the comment column is left out.
                Dim ds As ItemListDS = ItemListBO.GetList(manProcID)
                For i As Integer = 0 To ds.ItemList.Count - 1
                    If _isNote = False Then
                        ds.ItemList(i).SetcommentNull()
                    End If
                    writer.WriteStartElement(ds.ItemList.TableName)
                    Me.WriteXml(writer, GetType(ItemListDS.ItemListRow).GetProperties, ds.ItemList(i).ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                Next
            Else
                ' The estate placeholder is named after the ItemList table.
                writer.WriteStartElement("ItemList", "Раздел не экспортировался")
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        ''' <summary>
        ''' Called only from ExportCreditorRegistry for builder debtors, so buildings come before
        ''' the registry claims.
        ''' </summary>
        Public Sub ExportBuilding(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            Dim ds As BuildingDS = BuildingBO.GetByManProc(manProcId)
            For i As Integer = 0 To ds.Building.Count - 1
                writer.WriteStartElement(ds.Building.TableName)
                Me.WriteXml(writer, GetType(BuildingDS.BuildingRow).GetProperties, ds.Building(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub

        Public Sub ExportRegistry(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            ' Claims are loaded first, and the registry rows are then filled into the same
            ' dataset, which both registry sections share.
            Dim creditorRegistry As CreditorRegistryDS = CreditorClaimBO.GetAllByManProcId(manProcId)
            CreditorRegistryBO.GetAllByManProcId(manProcId, creditorRegistry)
            Me.ExportCreditorRegistry(writer, manProcId, creditorRegistry)
            ' Count is set again between the main and current registry parts.
            Me.ProcArgs.Count = 10
            Me.ExportCreditorCurRegistry(writer, manProcId, creditorRegistry)
        End Sub

        Public Sub ExportCreditorRegistry(ByVal writer As XmlWriter, ByVal manProcId As Guid, ByVal creditorRegistry As CreditorRegistryDS)
            ' Claims with queue up to 10 or exactly 100 belong here; 11 to 99 go to the current
            ' section. Example: queue 3 or 100 here, 50 there, 150 in neither.
            If _isCreditorRegistry = True Then
                _logger.Info("Экспорт реестра кредиторов")
                If _isBuilderDeptor Then
                    ExportBuilding(writer, manProcId)
                End If

                Dim registry As New List(Of CreditorRegistryDS.CreditorRegistryRow)
                ' The filter uses the claim's _queue column, while the registry filter below uses
                ' queue on registry rows.
                Dim creditosClaim = (From cc As CreditorRegistryDS.CreditorClaimRow In creditorRegistry.CreditorClaim.Rows
                                     Where (cc._queue < 11 OrElse cc._queue = 100)).ToList()
                For k As Integer = 0 To creditosClaim.Count - 1

                    Dim cc = creditosClaim(k)
                    ' The claim's registry row supplies the root_id, so each claim's registry_id
                    ' must match a loaded registry row.
                    Dim creditorReg As CreditorRegistryDS.CreditorRegistryRow = creditorRegistry.CreditorRegistry.Where(Function(cr) cr.registry_id = cc.registry_id).
                        FirstOrDefault
                    ' Collects every registry row that shares this root and passes the same queue
                    ' filter, so all related registry rows of a claim are gathered.
                    Dim cred = (From cr As CreditorRegistryDS.CreditorRegistryRow In creditorRegistry.CreditorRegistry.Rows
                                Where (cr.root_id = creditorReg.root_id AndAlso (cr.queue < 11 OrElse cr.queue = 100))).ToList()

                    For Each cre As CreditorRegistryDS.CreditorRegistryRow In cred
                        ' The lambda below compares against this iteration's row.
                        Dim cr = cre
                        ' The registry list is kept unique by registry_id across all claims.
                        ' Example: two claims under one root with three registry rows write three
                        ' registry elements, not six.
                        If Not registry.Any(Function(reg) reg.registry_id = cr.registry_id) Then
                            registry.Add(cr)
                        End If
                    Next

                    ' Claims are written as they are processed; the gathered registry rows are
                    ' written only after the last claim.
                    writer.WriteStartElement(creditorRegistry.CreditorClaim.TableName)
                    Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorClaimRow).GetProperties, cc.ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                Next

                For i As Integer = 0 To registry.Count - 1
                    writer.WriteStartElement(creditorRegistry.CreditorRegistry.TableName)
                    Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorRegistryRow).GetProperties, registry(i).ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                Next

                ' Claim history and pledges are written here when the main registry is on; the
                ' current section writes them only when it is off, so they appear at most once.
                Me.ExportClaimHistoryAndPawn(writer, manProcId)
            Else
                writer.WriteStartElement("CreditorRegistry", "Раздел не экспортировался")
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        Public Sub ExportCreditorCurRegistry(ByVal writer As XmlWriter, ByVal manProcId As Guid, ByVal creditorRegistry As CreditorRegistryDS)
            If _isCurRegistry = True Then
                _logger.Info("Экспорт текущих требований")
                Dim registry As New List(Of CreditorRegistryDS.CreditorRegistryRow)
                ' Same steps as the main registry, with the queue range limited to 11 through 99.
                Dim creditosClaim = (From cc As CreditorRegistryDS.CreditorClaimRow In creditorRegistry.CreditorClaim.Rows
                                     Where (cc._queue > 10 AndAlso cc._queue < 100)).ToList()
                For k As Integer = 0 To creditosClaim.Count - 1

                    Dim cc = creditosClaim(k)
                    Dim creditorReg As CreditorRegistryDS.CreditorRegistryRow = creditorRegistry.CreditorRegistry.Where(Function(cr) cr.registry_id = cc.registry_id).
                        FirstOrDefault
                    Dim cred = (From cr As CreditorRegistryDS.CreditorRegistryRow In creditorRegistry.CreditorRegistry.Rows
                                Where (cr.root_id = creditorReg.root_id AndAlso cr.queue > 10 AndAlso cr.queue < 100)).ToList()

                    For Each cre As CreditorRegistryDS.CreditorRegistryRow In cred
                        Dim cr = cre
                        If Not registry.Any(Function(reg) reg.registry_id = cr.registry_id) Then
                            registry.Add(cr)
                        End If
                    Next

                    writer.WriteStartElement(creditorRegistry.CreditorClaim.TableName)
                    Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorClaimRow).GetProperties, cc.ItemArray)
                    writer.WriteEndElement()
                Next

                For i As Integer = 0 To registry.Count - 1
                    ' A fixed element name marks these as current registry rows, so readers can
                    ' tell them from main registry rows of the same table.
                    writer.WriteStartElement("CreditorCurRegistry")
                    Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorRegistryRow).GetProperties, registry(i).ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                Next

                ' Example: main on writes history in the main section; only current on writes it
                ' here; both off writes none.
                If _isCreditorRegistry = False Then
                    Me.ExportClaimHistoryAndPawn(writer, manProcId)
                End If
            Else
                writer.WriteStartElement("CreditorCurRegistry", "Раздел не экспортировался")
                writer.WriteEndElement()
                writer.Flush()
            End If
        End Sub

        Public Sub ExportClaimHistoryAndPawn(ByVal writer As XmlWriter, ByVal manProcId As Guid)
            ' History rows are loaded first, and pledges are then filled into the same dataset
            ' before they are written.
            Dim dt As CreditorRegistryDS = CreditorClaimHistoryBO.GetAllByManProcId(manProcId)
            For i As Integer = 0 To dt.CreditorClaimHistory.Count - 1
                writer.WriteStartElement(dt.CreditorClaimHistory.TableName)
                Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorClaimHistoryRow).GetProperties, dt.CreditorClaimHistory(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next

            CreditorClaimPawnBO.GetList(manProcId, dt)
            For i As Integer = 0 To dt.CreditorClaimPawn.Count - 1
                writer.WriteStartElement(dt.CreditorClaimPawn.TableName)
                Me.WriteXml(writer, GetType(CreditorRegistryDS.CreditorClaimPawnRow).GetProperties, dt.CreditorClaimPawn(i).ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub

        Public Sub ExportServiesLookup(ByVal writer As XmlWriter)
            Dim dsLookup As AccountDS
            Dim arrLoopUp As New ArrayList
            ' The categories are written by type in the order I, E, D, P.
            arrLoopUp.Add(AccountCategoryBO.GetByType("I"))
            arrLoopUp.Add(AccountCategoryBO.GetByType("E"))
            arrLoopUp.Add(AccountCategoryBO.GetByType("D"))
            arrLoopUp.Add(AccountCategoryBO.GetByType("P"))


            ' The ArrayList holds AccountDS objects, and each is read through the loop variable
            ' typed as AccountDS.
            For Each dsLookup In arrLoopUp
                For j As Integer = 0 To dsLookup.AccountCategory.Count - 1
                    writer.WriteStartElement(dsLookup.AccountCategory.TableName)
                    Me.WriteXml(writer, GetType(AccountDS.AccountCategoryRow).GetProperties, dsLookup.AccountCategory(j).ItemArray)
                    writer.WriteEndElement()
                    writer.Flush()
                Next
            Next
        End Sub

        Public Sub ExportCommitment(ByVal writer As XmlWriter)
            _logger.Info("Экспорт данных об обязательствах")
            ' Every commitment is written with no filter by procedure.
            Dim ds As CommitmentDS = CommitmentBO.GetAll
            For Each k As CommitmentDS.CommitmentRow In ds.Commitment
                writer.WriteStartElement(ds.Commitment.TableName)
                Me.WriteXml(writer, GetType(CommitmentDS.CommitmentRow).GetProperties, k.ItemArray)
                writer.WriteEndElement()
                writer.Flush()
            Next
        End Sub
#End Region

#End Region
    End Class
End Namespace
