' Imports fixed-asset and debtor-debt sale results from a zipped auction export into the stored
' item and debt tables, running on a worker thread. Import starts the thread on Init, which calls
' InitParser to load and check the file and then ImportAssets to walk the assets. Each linked,
' sold asset has its stored row updated. Unlinked, unsold and changed assets go into three lists
' that ImportWrite prints as the report. Cancel pauses the loop on a shared event while the user
' confirms. PercentCreditor and PercentClaim separately parse a four-number string into number,
' queue, part and table.
Imports System.IO
Imports Galririx.KMImport
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Data

Namespace GALRIRIX.GARTARO.Interop
    ''' <summary>
    ''' Holds the four numbers parsed from a creditor string; each stays -1 and Valid stays False
    ''' when the pattern does not match.
    ''' </summary>
    Public Class PercentCreditor
        Public _Number As Integer = -1
        Public _Queue As Integer = -1
        Public _Part As Integer = -1
        Public _Table As Integer = -1
        Public Valid As Boolean = False

        Public Sub New(ByVal value As String, ByVal queue As Integer)
            Parse(value, queue)
        End Sub

        Private Sub Parse(ByVal value As String, ByVal queue As Integer)
            Dim match As Match
            ' Each number must be followed by exactly one character before its comma, and the next
            ' is preceded by one, e.g. "[12], [3], [1], [2]" gives 12, 3, 1, 2. The lazy digits
            ' grow until the following character-then-comma fits, and the match must reach the end
            ' of the string.
            Dim regex As New Regex("(?<creditor>\d+?).,\s*.(?<queue>\d+?).,\s*.(?<part>\d+?).,\s*.(?<table>\d+?).$")
            match = regex.Match(value)
            Valid = match.Success
            If Valid Then
                ' Integer.Parse throws OverflowException for a digit run beyond Int32, which the
                ' constructor does not catch.
                _Number = Integer.Parse(match.Result("${creditor}"))
                _Queue = Integer.Parse(match.Result("${queue}"))
                ' A parsed queue of 3 is promoted to 10 only when the caller's queue is 10; other
                ' values are kept as parsed, so "[12], [3], [1], [2]" with queue 10 gives _Queue
                ' 10.
                If _Queue = 3 AndAlso queue = 10 Then
                    _Queue = 10
                End If

                _Part = Integer.Parse(match.Result("${part}"))
                _Table = Integer.Parse(match.Result("${table}"))
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Same parse as PercentCreditor with the first group named claim; the rules and the 3-to-10
    ''' queue promotion are identical.
    ''' </summary>
    Public Class PercentClaim
        Public _Number As Integer = -1
        Public _Queue As Integer = -1
        Public _Part As Integer = -1
        Public _Table As Integer = -1
        Public Valid As Boolean = False

        Public Sub New(ByVal value As String, ByVal queue As Integer)
            Parse(value, queue)
        End Sub

        Private Sub Parse(ByVal value As String, ByVal queue As Integer)
            Dim match As Match
            Dim regex As New Regex("(?<claim>\d+?).,\s*.(?<queue>\d+?).,\s*.(?<part>\d+?).,\s*.(?<table>\d+?).$")
            match = regex.Match(value)
            Valid = match.Success
            If Valid Then
                _Number = Integer.Parse(match.Result("${claim}"))
                _Queue = Integer.Parse(match.Result("${queue}"))
                If _Queue = 3 AndAlso queue = 10 Then
                    _Queue = 10
                End If
                _Part = Integer.Parse(match.Result("${part}"))
                _Table = Integer.Parse(match.Result("${table}"))
            End If
        End Sub
    End Class

    Public Class ImportFromAuction
        Inherits GALRIRIX.Common.Sys.ThreadProc

        Public _LogReport As New Common.WriteLog
        Private _Manager As New GALRIRIX.SROExpert.Client.ManagerProcedure
        Private _FileName As String

        Private _AssetNotLink As ArrayList
        Private _AssetNotSold As ArrayList
        Private _AssetChanged As ArrayList

        Private _WaitCancelResult As Boolean = False

        ''' <summary>
        ''' Shared by all instances, like CancelWait below, so a Cancel on one import releases a
        ''' loop waiting in any other.
        ''' </summary>
        Private Shared _Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ImportFromAuction))
        Private Shared CancelWait As System.Threading.EventWaitHandle = New System.Threading.AutoResetEvent(False)

        Public ReadOnly Property LogReportFile() As String
            Get
                Return _LogReport.LogFileName
            End Get
        End Property


        ''' <summary>
        ''' Sets CanCanceled so the hosting progress UI can offer Cancel; the file is only read
        ''' later, on the worker thread.
        ''' </summary>
        Public Sub New(ByVal FileName As String)
            _FileName = FileName
            _LogReport = New Common.WriteLog
            ProcArgs.CanCanceled = True
        End Sub


        Public Sub Import()

            ' Init becomes the thread body, so all parsing, database updates and report writing
            ' happen off the caller's thread.
            CurrentThread = New System.Threading.Thread(AddressOf Me.Init)
            Start()
        End Sub

        Public Sub Init()
            Try
                _LogReport.WriteLogText("Импорт данных из «Формулы торгов»")
                ' Step 0 covers loading and checking the file; step 1 is entered only if
                ' InitParser accepts it.
                ProcArgs.ProcStep = 0
                ProcArgs.Message = "Анализ данных..."
                If InitParser() Then
                    ProcArgs.ProcStep = 1
                    ProcArgs.Message = "Импортирование данных..."
                    ImportAssets()
                End If

            Catch ex As System.Exception
                _Log.Error(ex)
                _LogReport.WriteLogText("Произошла ошибка:")
                _LogReport.WriteLogText(ex.Message)
            Finally
                _LogReport.WriteLogText("")
                _LogReport.WriteLogText("Импорт закончен.")
                ' This runs on every exit path, so the state ends as Complited even after an
                ' error, unless the import was cancelled.
                If ProcArgs.State <> GALRIRIX.Common.Sys.State.Cancelled Then
                    ProcArgs.State = GALRIRIX.Common.Sys.State.Complited
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Returns False, after writing a reason to the report, when the file is missing, is not an
        ''' auction export, has no Massa, or throws while loading. A True result guarantees
        ''' _Manager.Massa is set, which ImportAssets relies on for Count.
        ''' </summary>
        Public Function InitParser() As Boolean
            Try
                If Not File.Exists(_FileName) Then
                    _LogReport.WriteLogText(String.Format("Файл '{0}' с данными для импорта, не найден.", _FileName))
                    Return False
                Else
                    _Manager = GALRIRIX.SROExpert.Client.ManagerProcedure.LoadZipped(_FileName)

                    If _Manager.dataKind <> GALRIRIX.SROExpert.Client.ReportMetainfo.TypeKind.AuctionTo OrElse _Manager.Massa Is Nothing Then
                        _LogReport.WriteLogText(String.Format("Файл '{0}', не имеет данные для импорта из торгов", _FileName))
                        Return False
                    End If
                End If
                Return True
            Catch ex As System.Exception
                _Log.Error(ex)
                _LogReport.WriteLogText(String.Format("Файл '{0}', с данными для импорта, имеет неизвестный формат.", _FileName))
                Return False
            End Try
        End Function

#Region "Methods"
        ''' <summary>
        ''' Creates the three result lists fresh, so each run's report holds only that run's assets.
        ''' </summary>
        Private Sub ImportAssets()

            _AssetNotLink = New ArrayList
            _AssetNotSold = New ArrayList
            _AssetChanged = New ArrayList

            ' The bar reserves the first 30% for the analysis step. With 100 assets, Count is 130,
            ' Position starts at 30, and each imported asset adds one until it reaches 130.
            ProcArgs.Count = Convert.ToInt32(_Manager.Massa.Count * 1.3)
            ProcArgs.Position = Convert.ToInt32(_Manager.Massa.Count * 0.3)

            Dim i As Integer = ProcArgs.Position + 1
            For Each asset As GALRIRIX.SROExpert.Client.AssetBase In _Manager.Massa
                ' Errors are caught per asset, so one failing asset is logged and skipped while
                ' the loop continues. Its position step is skipped too, since i only advances
                ' after a successful import.
                Try
                    ' While Cancel is showing its confirmation, _WaitCancelResult is True and the
                    ' loop blocks here until Cancel calls Set.
                    If _WaitCancelResult Then CancelWait.WaitOne()
                    If IsCancel Then Exit For

                    ProcArgs.Message = "Импорт объекта: " + asset.name

                    ' An asset of neither type is not imported and appears in none of the report
                    ' lists.
                    If TypeOf asset Is GALRIRIX.SROExpert.Client.FixedAssets Then
                        ImportProperty(CType(asset, GALRIRIX.SROExpert.Client.FixedAssets))
                    End If

                    If TypeOf asset Is GALRIRIX.SROExpert.Client.DebtorDebt Then
                        ImportDebtDebtor(CType(asset, GALRIRIX.SROExpert.Client.DebtorDebt))
                    End If
                    ProcArgs.Position = i
                    i = i + 1
                Catch ex As System.Exception
                    _Log.Error(ex)
                    _LogReport.WriteLogText(String.Format("Ошибка при импортировании объекта '{0}'", asset.name))
                End Try
            Next
            ImportWrite()
        End Sub

        ''' <summary>
        ''' Writes each non-empty list as a report section. _AssetChanged holds database rows rather
        ''' than assets, so each row is dispatched by type to print its sale details.
        ''' </summary>
        Private Sub ImportWrite()
            If _AssetNotLink.Count > 0 Then
                _LogReport.WriteLogText("")
                _LogReport.WriteLogText("Объекты без привязки к ПАУ и не импортированные:")
                For Each item0 As GALRIRIX.SROExpert.Client.AssetBase In _AssetNotLink
                    _LogReport.WriteLogText(String.Format(" - '{0}'", item0.name))
                Next
            End If
            If _AssetNotSold.Count > 0 Then
                _LogReport.WriteLogText("")
                _LogReport.WriteLogText("Объекты не проданные и не импортированные:")
                For Each item1 As GALRIRIX.SROExpert.Client.AssetBase In _AssetNotSold
                    _LogReport.WriteLogText(String.Format(" - '{0}'", item1.name))
                Next
            End If

            If _AssetChanged.Count > 0 Then
                _LogReport.WriteLogText("")
                _LogReport.WriteLogText("Объекты у которых была изменена информация о продаже:")
                For Each item2 As Object In _AssetChanged
                    If TypeOf item2 Is ItemListDS.ItemListRow Then
                        ChangedItem(CType(item2, ItemListDS.ItemListRow))
                    End If

                    If TypeOf item2 Is DeptorsDebtDS.DeptorsDebtRow Then
                        ChangedDebt(CType(item2, DeptorsDebtDS.DeptorsDebtRow))
                    End If
                Next
            End If
        End Sub

        Private Sub ChangedItem(ByVal item As ItemListDS.ItemListRow)
            _LogReport.WriteLogText(String.Format(" - '{0}'", item.name))
            ' Takes the first procedure row for the item's manproc_id to find the debtor name and
            ' procedure name for the report.
            Dim man As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(item.manproc_id, Nothing).ManagerProcedure(0)
            _LogReport.WriteLogText(String.Format("      Предприятие: {0}", DeptorBO.GetDeptorName(man.deptor_id, Nothing, Nothing)))

            Dim proc As ProcedureDS = ProcedureBO.GetById(man.procedure_id, Nothing)
            If proc.Procedure.Rows.Count > 0 Then
                _LogReport.WriteLogText(String.Format("      Процедура: {0}", proc.Procedure(0).readablename))
            End If

            _LogReport.WriteLogText(String.Format("      дата договора: {0}", item.date_sold.ToShortDateString))
            _LogReport.WriteLogText(String.Format("      цена продажи: {0}", item.price_sold))
            _LogReport.WriteLogText(String.Format("      номер договора: {0}", item.sold_contract_number))
        End Sub

        ''' <summary>
        ''' Mirrors ChangedItem for a debt row, printing the debtor name instead of the item name
        ''' and quoting each sale value.
        ''' </summary>
        Private Sub ChangedDebt(ByVal item As DeptorsDebtDS.DeptorsDebtRow)
            _LogReport.WriteLogText(String.Format(" - '{0}'", item.DebitorName))
            Dim man As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(item.manproc_id, Nothing).ManagerProcedure(0)
            _LogReport.WriteLogText(String.Format("      Предприятие: {0}", DeptorBO.GetDeptorName(man.deptor_id, Nothing, Nothing)))

            Dim proc As ProcedureDS = ProcedureBO.GetById(man.procedure_id, Nothing)
            If proc.Procedure.Rows.Count > 0 Then
                _LogReport.WriteLogText(String.Format("      Процедура: {0}", proc.Procedure(0).readablename))
            End If

            _LogReport.WriteLogText(String.Format("      дата договора: '{0}'", item.date_sold.ToShortDateString))
            _LogReport.WriteLogText(String.Format("      цена продажи: '{0}'", item.price_sold))
            _LogReport.WriteLogText(String.Format("      номер договора: '{0}'", item.sold_contract_number))
        End Sub

        ''' <summary>
        ''' An asset with a link but no matching row in the item table is skipped silently and goes
        ''' into no list.
        ''' </summary>
        Private Sub ImportProperty(ByVal asset As GALRIRIX.SROExpert.Client.FixedAssets)
            If asset.link Is Nothing Then
                _AssetNotLink.Add(asset)
            Else
                Dim ListDS As ItemListDS = ItemListBO.GetById(asset.link.id)
                If ListDS.ItemList.Rows.Count > 0 Then
                    Dim _List As ItemListDS.ItemListRow = ListDS.ItemList(0)

                    If asset.sale Is Nothing Then
                        _AssetNotSold.Add(asset)
                    Else
                        ' The sale date, amount and contract number are copied from the auction
                        ' record, and the row is saved at once, so earlier assets stay written
                        ' even if the run is later cancelled.
                        _List.item_sold = True
                        _List.date_sold = asset.sale.date
                        _List.price_sold = Convert.ToDouble(asset.sale.amount)
                        _List.sold_contract_number = asset.sale.number
                        ItemListBO.Update(ListDS, Nothing)
                        _AssetChanged.Add(_List)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Follows ImportProperty for debts. A missing link goes to _AssetNotLink, a missing row is
        ''' skipped, and an unsold debt goes to _AssetNotSold.
        ''' </summary>
        Private Sub ImportDebtDebtor(ByVal asset As GALRIRIX.SROExpert.Client.DebtorDebt)
            If asset.link Is Nothing Then
                _AssetNotLink.Add(asset)
            Else
                Dim ListDS As DeptorsDebtDS = DeptorDebtsBO.GetByID(asset.link.id)
                If ListDS.DeptorsDebt.Rows.Count > 0 Then
                    Dim _List As DeptorsDebtDS.DeptorsDebtRow = ListDS.DeptorsDebt(0)

                    If asset.sale Is Nothing Then
                        _AssetNotSold.Add(asset)
                    Else
                        _List.item_sold = True
                        ' Unlike fixed assets, a sold debt also has its status set to sold (3, as 013's
                        ' DebtorDebtUpdateAnalyse reads it).
                        _List.DebtStatus = CByte(3)
                        _List.date_sold = asset.sale.date
                        _List.price_sold = Convert.ToDouble(asset.sale.amount)
                        _List.sold_contract_number = asset.sale.number
                        ' Saved per asset like item rows, and the row is kept in _AssetChanged for
                        ' the report.
                        DeptorDebtsBO.Update(ListDS)
                        _AssetChanged.Add(_List)
                    End If
                End If
            End If
        End Sub
#End Region


        ''' <summary>
        ''' Reading this property also sets the state to Cancelled, so the Finally block in Init
        ''' will not overwrite it with Complited.
        ''' </summary>
        Public ReadOnly Property IsCancel() As Boolean
            Get
                If ThreadCanceled Then
                    ProcArgs.State = GALRIRIX.Common.Sys.State.Cancelled
                    Return True
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Runs on the UI thread. Reset plus the flag make the import loop wait at its next asset
        ''' while the dialog is open, and Set releases it. An AutoResetEvent set with no waiter
        ''' stays signalled until one WaitOne passes.
        ''' </summary>
        Public Overrides Sub Cancel(ByVal form As System.Windows.Forms.Form)
            CancelWait.Reset()
            _WaitCancelResult = True
            ThreadCanceled = GALRIRIX.Common.Alert.YesNo(form, "Вы действительно хотите прервать процесс?")
            If ThreadCanceled Then
                ProcArgs.State = GALRIRIX.Common.Sys.State.Cancelled
            End If
            _WaitCancelResult = False
            CancelWait.Set()
        End Sub

    End Class

End Namespace
