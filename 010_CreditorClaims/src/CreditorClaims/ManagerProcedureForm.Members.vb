' Declares the controls, identifiers and per-tab state of the manager procedure form, and exposes
' part of that state through the two implemented interfaces. The constructor builds the controls,
' rebinds the toolbar image list, and reports the form caption as a screen view to Google
' Analytics. The manager, procedure and managed procedure Guids start as Guid.Empty, most per-tab
' loaded and changed flags start False, and the appeal, measure and subsidiary lists start empty.
' Read-only properties return the stored identifiers, the first ManagerProcedure row of
' _managerProcedureData, the progress ratio, whether all tabs are ready, and a lazily built
' attached files folder path.
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

    ''' <summary>
    ''' Declared WithEvents so that methods of the class can handle these controls' events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents listRepr As ListRepresentation
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents btnCancel As FormButton
    Friend WithEvents btnOk As FormButton
    Friend WithEvents tipValidation As Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As Windows.Forms.ContextMenu
    Friend WithEvents mnuSortSubsidiaryPopup As Windows.Forms.ContextMenu
    Friend WithEvents btnMove As FormButton
    Friend WithEvents btnClose As FormButton
    Friend WithEvents ilsCommands As Windows.Forms.ImageList
    Friend WithEvents tabOther As Windows.Forms.TabPage
    Friend WithEvents tabPropsRep As Windows.Forms.TabPage
    Friend WithEvents tabMemo As Windows.Forms.TabPage
    Friend WithEvents tabTeam As Windows.Forms.TabPage
    Friend WithEvents txtDescription As Windows.Forms.TextBox
    Friend WithEvents txtNote As Windows.Forms.TextBox
    Friend WithEvents ctlTeamGrid As ClickEditDataGrid
    Friend WithEvents ctlToolBar As Windows.Forms.ToolBar
    Friend WithEvents btnAddSpecialist As Windows.Forms.ToolBarButton
    Friend WithEvents btnEditSpecialist As Windows.Forms.ToolBarButton
    Friend WithEvents btnDeleteSpecialist As Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As Windows.Forms.ToolBarButton
    Friend WithEvents tabProjectGroup As Windows.Forms.TabPage
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents tabAbuse As System.Windows.Forms.TabPage
    Friend WithEvents lstAppeals As Windows.Forms.ListBox
    Friend WithEvents tlbAppeals As Windows.Forms.ToolBar
    Friend WithEvents btnAddAppeal As Windows.Forms.ToolBarButton
    Friend WithEvents btnEditAppeal As Windows.Forms.ToolBarButton
    Friend WithEvents btnDeleteAppeal As Windows.Forms.ToolBarButton
    Friend WithEvents btnPackageRequests As RedFormButton
    Friend WithEvents tabMeasure As System.Windows.Forms.TabPage
    ''' <summary>
    ''' ElementHost embeds WPF content in a Windows Forms page; the measure and subsidiary tabs show
    ''' their content through such hosts.
    ''' </summary>
    Friend WithEvents ehMeasureList As Windows.Forms.Integration.ElementHost
    Friend WithEvents lblOtherInformation As Windows.Forms.Label
    Friend WithEvents lblNoteInformation As Windows.Forms.Label
    Friend WithEvents tabSubsidiary As Windows.Forms.TabPage
    Friend WithEvents ehSubsidiaryTabPage As Windows.Forms.Integration.ElementHost
    Friend WithEvents pnlAppealsList As Windows.Forms.Panel
    Friend WithEvents pnlAppealsToolbar As Windows.Forms.Panel
    Friend WithEvents lblProjectGroupTitle As Windows.Forms.Label
    Friend WithEvents btnChangerProcedureProjectGroup As Windows.Forms.Button
    Friend WithEvents lblProjectGroupTitleLabel As Windows.Forms.Label
    Friend WithEvents tabPublishInfo As Windows.Forms.TabPage
    Friend WithEvents wbAdditionalInfo As Windows.Forms.WebBrowser
    Friend WithEvents tabPropsGeneral As Windows.Forms.TabPage
    Friend WithEvents wbPublishInfo As Windows.Forms.WebBrowser
    Friend WithEvents wbMainInfo As Windows.Forms.WebBrowser
    Friend WithEvents wbManProcTeam As Windows.Forms.WebBrowser
    Friend WithEvents lblAdvert1 As Windows.Forms.Label
    Friend WithEvents lnkSendEmail As Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert3 As Windows.Forms.Label
    Friend WithEvents lnkAboutEnterprise As Windows.Forms.LinkLabel
    Friend WithEvents lblAdvert2 As Windows.Forms.Label
    Friend WithEvents tabNote As Windows.Forms.TabPage
    Friend WithEvents tabAttacedFiles As Windows.Forms.TabPage
    Friend WithEvents wbAttacedFiles As Windows.Forms.WebBrowser
    Friend WithEvents previewHandlerHost As GALRIRIX.GARTARO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents photoPreview As Windows.Forms.PictureBox

#Region "Объявление переменных и свойств формы"

    ''' <summary>
    ''' Public field rather than property, so any code holding the form can read or overwrite it; it
    ''' starts as ProcedureEvent.None.
    ''' </summary>
    Public LastCommand As ProcedureEvent = ProcedureEvent.None

    Private _cancelMoveOnMissingPhotos As Boolean = True

    ''' <summary>
    ''' Each identifier starts as Guid.Empty, so code reading one before it is assigned gets Empty
    ''' rather than a real id.
    ''' </summary>
    Private _managerId As Guid = Guid.Empty

    ''' <summary>
    ''' Процедура упрощ/бан-ва
    ''' </summary>
    Private _procedureId As Guid = Guid.Empty

    Private _deptorId2 As Guid = Guid.Empty

    ''' <summary>
    ''' Менеджерская процедура
    ''' </summary>
    Private _manProcId As Guid = Guid.Empty

    Private _selectedIds As New List(Of Guid)

    ''' <summary>
    ''' Eleven fixed subfolder names in Russian, from the general folder through inventory; the
    ''' array is a plain field, so its order is the order code indexing it will see.
    ''' </summary>
    Private _subfolderNames() As String = New String() {"Общие", "Корреспонденция", "Договоры", _
                                                        "Приказы", "Исковые заявления", "Торги", _
                                                        "Собрания кредиторов", "Комитет кредиторов", "Собрания работников", _
                                                        "Отчеты", "Инвентаризация"}

    Private _isLoading As Boolean = False

    Private _continueDateChanged As Boolean = False

    Private _isDateFixed As Boolean = False

    Private _currentItemId As Guid = Guid.Empty

    Private _currentTabIndex As Integer = 0

    Private _teamData As New GALRIRIX.GARTARO.Data.ManagerProcedureTeamDS()

    Private _userProcedureData As New GALRIRIX.GARTARO.Data.UserProcedureDS()

    ''' <summary>
    ''' Список обращений в управляемой процедуре
    ''' </summary>
    Private _appeals As New List(Of GALRIRIX.GARTARO.Model.Procedures.AppealItem)

    Private _measures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)

    Private _subsidiaries As New List(Of GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo)

    Private _documentMeasures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)

    Private _appealsBindingSource As New BindingSource

    Private _measuresBindingSource As New BindingSource

    ''' <summary>
    ''' Each per-tab loaded flag starts False at construction.
    ''' </summary>
    Private _isGeneralTabLoaded As Boolean = False

    Private _isPublishTabLoaded As Boolean = False

    Private _hasRdPlan As Boolean = False

    Private _isTeamTabLoaded As Boolean = False

    Private _isAppealsLoaded As Boolean = False

    Private _isMeasuresLoaded As Boolean = False

    Private _isSubsidiaryLoaded As Boolean = False

    Private _isDirtyGeneral As Boolean = False

    ''' <summary>
    ''' Unlike _isDirtyGeneral, this flag starts True, so the team data counts as dirty before any
    ''' edit.
    ''' </summary>
    Private _isDirtyTeam As Boolean = True

    Private _generalTab As New ManProcGeneralTab

    Private _publishInfoTab As New ManProcPublishInfoTab

    Private _additionalTab As New ManProcAdditionalTab

    Private _teamTab As New ManProcTeamTab

    Private _isGeneralChanged As Boolean = False

    Private _additionalTabReady As Boolean = False

    Private _isAdditionalChanged As Boolean = False

    Private _isTeamChanged As Boolean = False

    Private _procedureStatus As String = String.Empty

    ''' <summary>
    ''' Starts at 1.0, which GetCurrentRatio returns until other code assigns a new value.
    ''' </summary>
    Private _progressPercent As Double = 1.0

    ''' <summary>
    ''' Six rows of command key and Russian caption: column 0 holds the key and column 1 the
    ''' caption, so _validationGrid(1, 0) is ViewSort and _validationGrid(1, 1) is its caption.
    ''' </summary>
    Private _validationGrid(,) As String = {{"ViewRefresh", "Обновить"}, _
        {"ViewSort", "Сортировать по"}, _
        {"AddCreditor", "Добавить кредитора предприятия из списка"}, _
        {"ShowCreditorProps", "Свойства кредитора"}, _
        {"CreditorDelete", "Удалить кредитора предприятия"}, _
        {"SumAssign", "Процентное распределение суммы по кредиторам третей очереди"}}

    ''' <summary>
    ''' One element holding a comma-separated list; splitting it on commas gives six entries, four
    ''' command keys and two '-' entries, with ViewRefresh and ViewSort absent.
    ''' </summary>
    Private _pendingFileNames() As String _
        = {"AddCreditor,-,ShowCreditorProps,CreditorDelete,-,SumAssign"}

    Private _savedAttachments() As String = {"name"}

    ''' <summary>
    ''' The same six keys as column 0 of _validationGrid, in the same order.
    ''' </summary>
    Private _deletedAttachments() As String _
        = {"ViewRefresh", "ViewSort", "AddCreditor", "ShowCreditorProps", "CreditorDelete", "SumAssign"}

    Public Sub New()
        InitializeComponent()
        ' Clearing the image list first makes the next line a real change of the property, even if
        ' the toolbar already references ilsCommands.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
        ' Runs after InitializeComponent, so Text holds whatever caption that call set, and that
        ' caption is sent as the screen name.
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' Путь к папке с приложенными файлами
    ''' </summary>
    Private ReadOnly Property GetAttacedFilesPath() As String
        Get
            ' The path is built only on the first call and cached in _procedureStatus; later calls
            ' return the cached value even if _manProcId has changed since then.
            If String.IsNullOrEmpty(_procedureStatus) Then
                _procedureStatus = IO.Path.Combine(GALRIRIX.GARTARO.Data.BO.FileStorageBO.GetProcedureFolderPath(_manProcId),
                                                    "Приложенные файлы")

            End If
            Return _procedureStatus
        End Get
    End Property

    Private ReadOnly _
        Property _isAllTabsReady As Boolean
        Get
            ' VB And on Booleans evaluates all four flags and returns True only when every one is
            ' True; a single False flag, such as an untouched team tab, makes the whole result
            ' False.
            Return _isGeneralChanged And _additionalTabReady And _isAdditionalChanged _
                   And _isTeamChanged
        End Get
    End Property

    ''' <summary>
    ''' Идентификатор управляемой процедуры
    ''' </summary>
    Public ReadOnly Property ManProcId() As System.Guid Implements IManagerProcedurePropsExternal.ManProcId, IManagerProcedureForm.ManProcId
        Get
            Return _manProcId
        End Get
    End Property


    ''' <summary>
    ''' Идентификатор соответствующей процедуры
    ''' </summary>
    Public ReadOnly Property ProcedureId() As Guid Implements IManagerProcedurePropsExternal.ProcedureId
        Get
            Return _procedureId
        End Get
    End Property

    ''' <summary>
    ''' Свойство-строчка в соответствующем DS
    ''' </summary>
    Public ReadOnly Property ManagerProcedurePropsRow() As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow _
        Implements IManagerProcedurePropsExternal.ManagerProcedurePropsRow
        Get
            ' Indexes row 0 directly, so the ManagerProcedure table must already hold at least one
            ' row; with an empty table the indexer throws instead of returning Nothing.
            Return _managerProcedureData.ManagerProcedure(0)
        End Get
    End Property


    Public ReadOnly Property GetCurrentRatio() As Double Implements IManagerProcedureForm.GetCurrentRatio
        Get
            ' Reports the stored ratio as is, 1.0 unless other code has updated _progressPercent.
            Return _progressPercent
        End Get
    End Property


#End Region

End Class
End Namespace
