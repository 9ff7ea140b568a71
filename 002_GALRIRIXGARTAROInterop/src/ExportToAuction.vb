' Exports one procedure's property items and receivable debts into a zipped file on a background
' thread, and writes its progress to a WriteLog and to ProcArgs. Export starts ExportData on a new
' thread. ExportData loads the rows, filters them with IsExportable, and builds FixedAssets and
' DebtorDebt objects in _procedure.Massa. Item photos are copied to the temp folder and their
' paths are collected as attachments for SaveZippedAttach. Cancel runs on the calling form's
' thread and uses _paused and _pauseEvent to hold the loops while the user answers. The loops
' check for cancellation before each row.
Imports System.Threading
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.Sys
Imports log4net
Imports System.IO
Imports GALRIRIX.SROExpert.Client
Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DeptorDS
Namespace GALRIRIX.GARTARO.Interop
Public Class ExportToAuction
    Inherits ThreadProc
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(ExportToAuction))
    Private _writeLog As New WriteLog
    Private _procedure As New ManagerProcedure
    ''' <summary>
    ''' Owned by this instance. Reset when a pause begins and Set when it ends, so WaitOne only
    ''' blocks while the current pause is open.
    ''' </summary>
    Private ReadOnly _pauseEvent As EventWaitHandle = New ManualResetEvent(True)
    Private _deptor As DeptorDS
    Private _procedureData As ProcedureDS
    Private _managerId, _procedureId, _deptorId As Guid
    Private _fileName As String
    Private _position As Integer
    ''' <summary>
    ''' True only while Cancel's confirmation dialog is open. Both loops read it before deciding
    ''' whether to wait on _pauseEvent.
    ''' </summary>
    Private _paused As Boolean = False


    Public ReadOnly Property LogReportFile() As String
        Get
            Return _writeLog.LogFileName
        End Get
    End Property

    Public Sub New(ByVal FileName As String, _
                   ByVal ManagerID As System.Guid, _
                   ByVal DeptorID As System.Guid, _
                   ByVal ProcedureID As System.Guid)

        _managerId = ManagerID
        _procedureId = ProcedureID
        _deptorId = DeptorID
        _fileName = FileName
        _deptor = BO.DeptorBO.GetById(DeptorID, Nothing)
        _procedureData = BO.ProcedureBO.GetById(ProcedureID, Nothing)
        _writeLog = New WriteLog

        ' Marks the process as cancellable, so Cancel can be offered for it.
        ProcArgs.CanCanceled = True
    End Sub

    Public Sub Export()
        CurrentThread = New Thread(AddressOf ExportData)
        Start()
    End Sub

    Public Sub ExportData()
        Dim ds As ItemListDS
        Dim debts As DeptorsDebtDS
        Dim details As ManagerProcedureDS.ManagerProcedureRow
        Dim item As ItemListDS.ItemListRow
        Dim deb As DeptorsDebtDS.DeptorsDebtRow
        Dim reportData As ArrayList
        Try
            _writeLog.WriteLogText("Экспорт данных в «Формулу торгов»")
            _writeLog.WriteLogText("")

            ProcArgs.ProcStep = 0

            ' Uses the first ManagerProcedure row. If none exists, indexing throws, and the Catch
            ' below logs the error without writing a file.
            details = BO.ManagerProcedureBO.GetById(_managerId, _procedureId, _deptorId, Nothing).ManagerProcedure(0)

            Dim managerProcedureExchangeID As String = ""

            _procedure = DeptorExporter.GetProcedureData(details.manproc_id, managerProcedureExchangeID)

            ' A fresh list, so Massa holds only the objects added in this run.
            _procedure.Massa = New ArrayList
            _procedure.SetType(ManagerProcedure.TypeKind.AuctionTo)

            reportData = New ArrayList

            ds = BO.ItemListBO.GetList(details.manproc_id)
            debts = BO.DeptorDebtsBO.GetDeptors(details.manproc_id)

            ' The progress range covers every row scanned plus 10 extra steps for saving. For
            ' example, 5 items and 3 debts give Count 18. The loops raise Position to 8, and the
            ' last step jumps it to 18.
            ProcArgs.Count = ds.ItemList.Rows.Count + _
                             debts.DeptorsDebt.Rows.Count + 10

            _position = 1

            _writeLog.WriteLogText("Экспорт имущества")

            For Each item In ds.ItemList.Rows

                ' The pause check comes before IsCancel. WaitOne returns only after Cancel has
                ' stored the user's answer in ThreadCanceled, so IsCancel then sees that answer.
                If _paused Then
                    _pauseEvent.WaitOne()
                End If

                If IsCancel Then
                    ' Leaves without saving the file. Finally still runs, so State ends as Finish
                    ' after IsCancel has set it to Cancel.
                    Return
                End If

                ProcArgs.Position = _position
                _position += 1

                ' Position still advances for skipped rows, so progress tracks rows scanned, not
                ' rows exported.
                If Not IsExportable(item) Then Continue For

                ExportItem(reportData, item)

            Next

            _writeLog.WriteLogText("Экспорт имущества закончен")
            _writeLog.WriteLogText("")
            _writeLog.WriteLogText("Экспорт дебиторской задолжености")

            For Each deb In debts.DeptorsDebt.Rows

                If _paused Then
                    _pauseEvent.WaitOne()
                End If

                If IsCancel Then
                    Return
                End If

                ProcArgs.Position = _position
                _position += 1

                If Not IsExportable(deb) Then Continue For

                ExportDebt(deb)
            Next

            _writeLog.WriteLogText("Экспорт дебиторской задолжености закончен")
            _writeLog.WriteLogText("")
            ProcArgs.Message = "Сохранение в файл..."

            ProcArgs.ProcStep = 1

            ' reportData holds the temp paths of every copied photo. They are zipped together with
            ' the procedure data, using the temp folder as the base.
            _procedure.SaveZippedAttach(_fileName, reportData, Path.GetTempPath())

            _writeLog.WriteLogText("Данные экспортированы в файл:")
            _writeLog.WriteLogText(_fileName)


            ProcArgs.Position = ProcArgs.Count
        Catch ex As Exception
            _logger.Error(ex)
            _writeLog.WriteLogText("Произошла ошибка:")
            _writeLog.WriteLogText(ex.Message)
        Finally

            _writeLog.WriteLogText("")
            _writeLog.WriteLogText("Экспорт закончен.")

            ProcArgs.State = State.Finish
        End Try

    End Sub

    Public ReadOnly Property IsCancel() As Boolean
        Get
            ' Has a side effect: when the thread is cancelled, reading this property also sets
            ' ProcArgs.State to Cancel.
            If ThreadCanceled Then
                ProcArgs.State = State.Cancel
                Return True
            End If

            Return False
        End Get
    End Property

    Private Function IsExportable(ByVal item As ItemListDS.ItemListRow) As Boolean
        ' Exports only items that are unsold, not written off, on the balance and available.
        Return (Not item.item_sold AndAlso _
                Not item.is_write_off AndAlso _
                item.at_balance = True AndAlso _
                item.is_available = True)
    End Function

    Private Function IsExportable(ByVal item As DeptorsDebtDS.DeptorsDebtRow) As Boolean
        ' Exports only debts whose DebtStatus is 0.
        Return item.DebtStatus = 0
    End Function

    Private Sub ExportItem(ByVal attaches As ArrayList, ByVal item As ItemListDS.ItemListRow)

        ProcArgs.Message = "Экспорт объекта: " & item.name
        _writeLog.WriteLogText("Экспортирован объект: " & item.name)

        Dim assetItem As New FixedAssets

        assetItem.name = item.name
        assetItem.notes = item.comment
        assetItem.inventoryNo = item.inventory_number


        ' Nullable columns are tested first, because a typed DataSet accessor throws
        ' StrongTypingException when it reads DBNull. Fields left unset keep their defaults.
        If Not item.Ismade_yearNull Then
            assetItem.year = item.made_year
        End If

        If Not item.IsquantityNull Then
            assetItem.quantity = CDec(item.quantity)
        End If

        assetItem.unit = item.valuta

        If Not item.Isprice_estimationNull Then
            assetItem.costEstimated = CDec(item.price_estimation)
        End If
        assetItem.costNominal = CDec(item.price_permanent)

        assetItem.photos = New ArrayList

        Dim ds As ItemGroupDS
        Dim itemGroup As ItemGroupDS.ItemGroupRow

        ds = BO.ItemGroupBO.GetById(item.group_id)

        itemGroup = CType(ds.ItemGroup.Rows(0), ItemGroupDS.ItemGroupRow)

        assetItem.group = GetAssetGroup(item.group_id)

        _procedure.Massa.Add(assetItem)

        ' Photos are added to assetItem.photos after the item is placed in Massa. That is the same
        ' list object, so they still reach the exported item.
        ExportPhotos(attaches, assetItem.photos, item.item_id)
    End Sub


    Private Sub ExportDebt(ByVal item As DeptorsDebtDS.DeptorsDebtRow)
        ProcArgs.Message = "Экспорт объекта: " & item.DebitorName
        _writeLog.WriteLogText("Экспортирован объект: " & item.DebitorName)

        Dim debtitem As New DebtorDebt

        debtitem.name = "Дебиторская задолженость"
        ' The debtor's name is passed for both of the first two Organization arguments, together
        ' with the INN.
        debtitem.debitor = New Organization(item.DebitorName, item.DebitorName, item.inn)
        debtitem.debitor.factAddress = New Address
        debtitem.debitor.factAddress.line = item.DebitorAddress

        debtitem.notes = item.comment

        If Not item.IsDebtDateNull Then
            debtitem.occurrence = item.DebtDate
        End If

        If Not item.IsDebtValueNull Then
            debtitem.costEstimated = CDec(item.DebtValue)
        End If
        debtitem.costNominal = CDec(item.Summ)


        _procedure.Massa.Add(debtitem)

    End Sub

    ''' <summary>
    ''' Loads the group again by id and uses only its name. Reading the first row throws if no group
    ''' is found.
    ''' </summary>
    Private Function GetAssetGroup(ByVal group_id As Guid) As AssetGroup
        Dim ds As ItemGroupDS
        Dim itemGroup As ItemGroupDS.ItemGroupRow
        ds = BO.ItemGroupBO.GetById(group_id)

        itemGroup = CType(ds.ItemGroup.Rows(0), ItemGroupDS.ItemGroupRow)
        Return New AssetGroup(itemGroup.name, "")
    End Function

    Private Sub ExportPhotos(ByVal attaches As ArrayList, _
                  ByVal assetPhotos As ArrayList, _
                  ByVal itemID As Guid)
        Try
            Dim photoBo As New PhotoBO(itemID, BO.ManagerProcedureBO.GetManProcID(_managerId, _procedureId, _deptorId, Nothing))
            For i As Integer = 0 To photoBo.GetItemsCount - 1
                Dim photo As New FileDocument
                ' Each photo is found by index under photoBo.RootFolder. The file is copied to
                ' <temp>\Photo\<itemID>\<name>, and photo.Path repeats that layout relative to the
                ' temp folder.
                Dim fi As FileInfo = New FileInfo(Path.Combine(photoBo.RootFolder, photoBo.GetItemNameById(i)))
                Dim photoName As String = fi.Name
                Dim tempPathFolder As String = Path.Combine(Path.Combine(Path.GetTempPath(), "Photo"), itemID.ToString)
                Dim tempPath As String = Path.Combine(tempPathFolder, photoName)
                Directory.CreateDirectory(tempPathFolder)
                ' File.Copy without overwrite throws if the target exists, so a file left by an
                ' earlier run is deleted first.
                If File.Exists(tempPath) Then
                    File.Delete(tempPath)
                End If
                File.Copy(fi.FullName, tempPath)
                photo.Name = photoName
                photo.Path = "Photo\" & itemID.ToString
                assetPhotos.Add(photo)
                attaches.Add(tempPath)
                _writeLog.WriteLogText(" -Добавлена фотография: " & fi.Name)
            Next
            If photoBo.GetItemsCount > 0 Then
                _writeLog.WriteLogText("")
            End If
        Catch ex As BOException
            _logger.Error(ex)
        End Try
    End Sub


    Public Overrides Sub Cancel(ByVal form As System.Windows.Forms.Form)
        ' Resets the event before raising _paused, so a worker that sees _paused = True waits
        ' until the dialog is closed.
        _pauseEvent.Reset()
        _paused = True
        ' If the user answers No, ThreadCanceled stays False and the loops continue after Set.
        ThreadCanceled = GALRIRIX.Common.Alert.YesNo(form, "Вы действительно хотите прервать процесс?")

        If ThreadCanceled Then
            ProcArgs.State = State.Cancel
        End If

        _paused = False

        _pauseEvent.Set()
    End Sub

End Class
End Namespace
