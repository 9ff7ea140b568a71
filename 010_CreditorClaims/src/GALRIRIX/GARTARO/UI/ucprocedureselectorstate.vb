' Keeps the state behind a procedure picker: the visible list, the selected procedure, the search
' text and whether search and creation are available. InitProcedures loads the procedures the
' current user may see, sorts them into _allProcedures and copies them into the bound Procedures
' collection. It then picks the current procedure and builds a fresh ProcedureSearchQueue over the
' same list. Later edits to TextSearch or SearchFromBeginning enqueue the text on that queue. Its
' SearchCompleted event feeds the matches back through FillProceduresList, so the UI sees only the
' Procedures collection and the property-change events.
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' Состояние списка процедур
    ''' </summary>
    Public Class UCProcedureSelectorState
        Inherits NotifyPropertyChanged
        ''' <summary>
        ''' One logger shared by every instance; used to trace the create-button availability check.
        ''' </summary>
        Private Shared _log As ILog = LogManager.GetLogger(GetType(UCProcedureSelectorState))

        ''' <summary>
        ''' Количество закрытых процедур
        ''' </summary>
        Private _countOfClosedProcs As Integer = 0

        ''' <summary>
        ''' Возвращает количество закрытых процедур
        ''' </summary>
        Public ReadOnly Property CountOfClosedProcs As Integer
            Get
                Return _countOfClosedProcs
            End Get
        End Property

        ''' <summary>
        ''' Set only through TextSearch; also read when SearchFromBeginning changes so the same text
        ''' is searched again.
        ''' </summary>
        Private _textSearch As String
        ''' <summary>
        ''' Текст поиска
        ''' </summary>
        Public Property TextSearch As String
            Get
                Return _textSearch
            End Get
            Set(ByVal value As String)
                ' The text is stored before the change event and the enqueue, so both see the new
                ' value.
                _textSearch = value
                OnPropertyChanged("TextSearch")
                'перезапускаем поиск
                If _searchQueue IsNot Nothing Then
                    _searchQueue.Enqueue(_textSearch)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Заголовок кнопки скрыть/показать закрытые процедуры
        ''' </summary>
        Public ReadOnly Property TitleShowClosed As String
            Get
                ' The caption follows the persisted show-closed setting; IIf returns Object, which
                ' is converted to String on return.
                Return IIf(Settings.Instance.AManagerProcedureShowClosed, "Скрыть закрытые", "Показать закрытые")
            End Get
        End Property

        ''' <summary>
        ''' Возвращает доступность возможности создания новой процедуры
        ''' </summary>
        Public ReadOnly Property IsEnabledButton As Boolean
            Get
                _log.Debug("Проверяем доступность кнопки:")
                _log.DebugFormat("Признак триала: {0}", LicenseChecker.IsTrial().ToString)

                ' Outside the enterprise mode no permission check is made, so only the trial lock
                ' below can disable creation.
                Dim garcon = True
                Try
                    If Common.Common.g_IsEnterprise Then
                        garcon = Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Global.GARTARO.Common.CS.AppCommands.ManagerProcedure.Create)
                    End If
                Catch ex As Exception
                    ' Any failure in the permission check disables the button instead of
                    ' propagating out of the binding.
                    _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                    garcon = False
                End Try

                ' Both conditions must hold: the user may create procedures and the trial is not
                ' locked.
                Return garcon AndAlso (Not LicenseChecker.IsTrialLocked())
            End Get
        End Property

        Private _isSearchVisible As Boolean
        ''' <summary>
        ''' Возвращает признак видимости строки поиска
        ''' </summary>
        Public ReadOnly Property IsSearchVisible As Boolean
            Get
                Return _isSearchVisible
            End Get
        End Property

        Private _currentProcedure As BaseProcedureItem
        ''' <summary>
        ''' Возвращает АУ
        ''' </summary>
        Public ReadOnly Property CurrentProcedure As BaseProcedureItem
            Get
                Return _currentProcedure
            End Get
        End Property

        Private _allProcedures As New List(Of ProcedureItem)
        ''' <summary>
        ''' Возвращает всевозможные АУ
        ''' </summary>
        Public ReadOnly Property AllProcedures As List(Of ProcedureItem)
            Get
                Return _allProcedures
            End Get
        End Property

        Private _procedures As New ObjectModel.ObservableCollection(Of ProcedureItem)()
        ''' <summary>
        ''' Возвращает доступные АУ
        ''' </summary>
        Public ReadOnly Property Procedures As ObjectModel.ObservableCollection(Of ProcedureItem)
            Get
                Return _procedures
            End Get
        End Property

        ''' <summary>
        ''' DirectCast throws if the shared controller is not a MainMenuController; every use of
        ''' ManProcId goes through here.
        ''' </summary>
        Private ReadOnly Property AppState() As GartaroState
            Get
                Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Public Property SearchFromBeginning As Boolean
            Get
                Return Settings.Instance.ASearchProceduresFromStrBegin
            End Get
            Set(value As Boolean)
                ' The mode is persisted in Settings, so the getter reflects it across instances;
                ' re-enqueuing the current text reruns the search under the new mode.
                Settings.Instance.ASearchProceduresFromStrBegin = value
                OnPropertyChanged("SearchFromBeginning")
                'перезапускаем поиск
                If _searchQueue IsNot Nothing Then
                    _searchQueue.Enqueue(_textSearch)
                End If
            End Set
        End Property

        Public Sub New()
            InitProcedures()
        End Sub

        ''' <summary>
        ''' Rebuilds everything from the database; also called by Refresh. Order matters: the list
        ''' must be filled before SetCurrentProcedure and before the new queue captures
        ''' _allProcedures.
        ''' </summary>
        Public Sub InitProcedures()
            Dim viewResult As viewManagerProcedureListDS
            Dim availableProcedureGuidList As List(Of Guid)

            If _searchQueue IsNot Nothing Then
                Try
                    ' The old queue is detached before disposal so its completions no longer reach
                    ' FillProceduresList.
                    RemoveHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed
                Catch ex As Exception
                End Try
                _searchQueue.Dispose()
            End If

            ' Resets the search so the rebuilt list starts unfiltered.
            Me.TextSearch = String.Empty

            ' Read before FillProceduresList, which compares it with the list size to choose the
            ' empty-list placeholder.
            _countOfClosedProcs = ManagerProcedureBO.GetCountClosed()

            _allProcedures = New List(Of ProcedureItem)()
            viewResult = Nothing
            availableProcedureGuidList = Nothing
            If Common.Common.g_IsEnterprise Then
                ' Enterprise mode loads every procedure and then filters by permission below;
                ' otherwise the query is limited to the current manager.
                viewResult = ViewManagerProcedureListBO.GetManagerProcedureList(Settings.Instance.AManagerProcedureShowClosed)

                Dim upController = New UserPermissionController(DB.g_Connection)
                Dim availableProjectGroups As List(Of ProjectGroup) = upController.GetAvailableProjectGroup(GartaroState.CurrentUser, 4)
                ' GUIDs of procedures reachable through the project groups available to the
                ' current user.
                availableProcedureGuidList = upController.GetAvailableProceduresIdByProjectGroupList(availableProjectGroups)
            Else
                viewResult = ViewManagerProcedureListBO.GetManagerProcedureListByManager(Settings.Instance.AManagerProcedureShowClosed, GartaroState.Manager_ID)
            End If

            For Each procedureRow In viewResult.ViewManagerProcedureList
                ' The flag marks the row whose id equals the procedure currently open in the
                ' application.
                Dim procItem As New ProcedureItem(procedureRow, procedureRow.manproc_id = Me.AppState.ManProcId)
                If Common.Common.g_IsEnterprise Then
                    ' In enterprise mode rows whose id is not in the permitted list are dropped.
                    If availableProcedureGuidList.Contains(procedureRow.manproc_id) Then
                        _allProcedures.Add(procItem)
                    End If
                Else
                    _allProcedures.Add(procItem)
                End If
            Next

            ' Open procedures come before closed ones, and each group is ordered by title.
            _allProcedures.Sort(New ProcedureComparer)
            FillProceduresList(_allProcedures)
            OnPropertyChanged("IsEnabledButton")
            OnPropertyChanged("TitleShowClosed")

            SetCurrentProcedure()

            ' The new queue searches the freshly built list, so a search always works on the
            ' current data.
            _searchQueue = New ProcedureSearchQueue(_allProcedures)
            AddHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed
        End Sub

        ''' <summary>
        ''' The bound collection is emptied and refilled in place, so the UI keeps the same
        ''' collection instance and receives change notifications.
        ''' </summary>
        Private Sub FillProceduresList(foundProcedures As IList(Of ProcedureItem))
            For i As Integer = _procedures.Count - 1 To 0 Step -1
                _procedures.RemoveAt(i)
            Next
            For Each item In foundProcedures
                _procedures.Add(item)
            Next
            ' A placeholder row is shown instead of an empty list. Example: 3 closed, closed
            ' hidden, list empty → 3 >= 0 gives AllProceduresIsClosedItem; 5 loaded, 2 closed,
            ' search matches none → 2 < 5 gives SearchEmptyProcedureItem. With nothing loaded and
            ' no closed ones, 0 >= 0 also gives AllProceduresIsClosedItem.
            If _procedures.Count = 0 Then
                'поиск не дал результатов, отобразим это на интерфейсе
                If _countOfClosedProcs >= _allProcedures.Count Then
                    _procedures.Add(New AllProceduresIsClosedItem)
                Else
                    _procedures.Add(New SearchEmptyProcedureItem)
                End If
            End If
            OnPropertyChanged("Procedures")
        End Sub

        ''' <summary>
        ''' Runs whenever the search queue raises SearchCompleted; matches replace the whole visible
        ''' list.
        ''' </summary>
        Private Sub SearchProcedure_Completed(foundProcedures As IList(Of ProcedureItem))
            FillProceduresList(foundProcedures)
        End Sub

        Private Sub SetCurrentProcedure()
            ' No visible and no closed procedures at all: the selection becomes the
            ' create-procedure item.
            If _allProcedures.Count = 0 AndAlso _countOfClosedProcs = 0 Then
                _currentProcedure = New CreateProcedureItem()
            Else
                ' True when the current item is a ProcedureItem with a non-empty Id that no longer
                ' matches, by Equals, any entry in _allProcedures.
                Dim isNotAvailableCurrent As Boolean = TypeOf _currentProcedure Is ProcedureItem AndAlso _
                                         DirectCast(_currentProcedure, ProcedureItem).Id <> Nothing AndAlso _
                                         _allProcedures.FirstOrDefault(Function(item) item.Equals(_currentProcedure)) Is Nothing 'нет такой процедуры в списке доступных

                'обновляем текущую процедуру только если она пустая или не доступна или если текущая процедура ManProcId не равна id текущей процедуры или currentProcedure =new CreateProcedureItem() - из-за этого не подсвечивался элемент при создании процедуры
                If TypeOf _currentProcedure Is CreateProcedureItem OrElse _currentProcedure Is Nothing OrElse _currentProcedure.Id <> Me.AppState.ManProcId OrElse isNotAvailableCurrent Then
                    ' If the list is empty, an existing selection is left as it is; only a Nothing
                    ' selection is replaced below.
                    If _allProcedures.Count > 0 Then
                        ' With no procedure open in the application, the first sorted item becomes
                        ' current and the application is switched to it.
                        If (Me.AppState.ManProcId = Guid.Empty) Then
                            _currentProcedure = _allProcedures.First()
                            Dim state = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                            Dim manProc = ManagerProcedureBO.GetByManProcId(_currentProcedure.Id)
                            ' If no database row is found for that id, the application is switched
                            ' to empty ids instead.
                            If manProc.ManagerProcedure.Count = 0 Then
                                state.SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                            Else
                                With manProc.ManagerProcedure(0)
                                    state.SwitchManagerProcedure(.manager_id, .deptor_id, .procedure_id)
                                End With
                            End If
                        Else
                            ' Otherwise the item matching the open procedure is selected; Nothing
                            ' when it is not in the list.
                            _currentProcedure = _allProcedures.FirstOrDefault(Function(item) item.Id = Me.AppState.ManProcId)
                        End If
                    End If

                    ' Nothing found: show the select-procedure prompt and clear the application's
                    ' open procedure.
                    If _currentProcedure Is Nothing Then
                        _currentProcedure = New SelectProcedureItem()
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                    End If
                End If
            End If
            OnPropertyChanged("CurrentProcedure")
        End Sub


        ''' <summary>
        ''' InitProcedures already calls SetCurrentProcedure; here it runs again on the rebuilt
        ''' list.
        ''' </summary>
        Public Sub Refresh()
            InitProcedures()
            SetCurrentProcedure()
        End Sub

        Public Sub UpdateSearchVisible(pIsSizeChanged As Boolean)
            ' The search row stays visible while the caller reports a size change or while any
            ' search text is present.
            _isSearchVisible = pIsSizeChanged OrElse Not String.IsNullOrEmpty(TextSearch)
            OnPropertyChanged("IsSearchVisible")
        End Sub

        ''' <summary>
        ''' Created at the end of InitProcedures; until then setters skip enqueuing.
        ''' </summary>
        Private _searchQueue As ProcedureSearchQueue = Nothing
    End Class

    ''' <summary>
    ''' Orders ProcedureItems with open ones first, then by title with the culture-sensitive
    ''' String.Compare.
    ''' </summary>
    Public Class ProcedureComparer
        Implements IComparer(Of ProcedureItem)

        Public Function Compare(x As ProcedureItem, y As ProcedureItem) As Integer Implements IComparer(Of ProcedureItem).Compare
            ' Example: x open, y closed → -1, so x sorts earlier; both open or both closed fall
            ' through to the title comparison.
            If Not x.IsClosed And y.IsClosed Then
                Return -1
            End If
            If x.IsClosed And Not y.IsClosed Then
                Return 1
            End If

            Return String.Compare(x.Title, y.Title)
        End Function
    End Class

    ''' <summary>
    ''' Shows its panel only when the bound value is a SelectProcedureItem; every other value,
    ''' including Nothing, collapses it.
    ''' </summary>
    <System.Windows.Data.ValueConversion(GetType(Object), GetType(Boolean))>
    Public Class PanelEmptyConverter
        Implements System.Windows.Data.IValueConverter
#Region " IValueConverter Members "

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Return IIf(TypeOf value Is SelectProcedureItem, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            ' One-way only; nothing is converted back.
            Return Nothing
        End Function


#End Region

    End Class
End Namespace
