' Builds a dialog form around a parameter grid and a toolbar. The constructor must run
' InitializeComponent first, because every later step touches controls it creates. It then
' configures the grid as a display-only table, loads the toolbar icons, and records a horizontal
' DPI scale factor. The remaining declarations hold the form's controls, identifiers, datasets,
' state flags and helper objects.
Imports System.ComponentModel
Imports System.Windows.Forms.Integration
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Reports

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' ConfigureParamGrid runs after InitializeComponent because ctlParamGrid is created there.
    ''' Called any earlier, the grid would be Nothing and the first access would throw
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ConfigureParamGrid()

        ' The image list is filled before it is assigned to ctlToolBar, so the toolbar receives
        ' the complete set of icons at once.
        Dim m_list As ImageList = New ImageList

        m_list.ColorDepth = ColorDepth.Depth16Bit
        m_list.ImageSize = New Size(20, 20)
        ' Any pixel in these images that is exactly Magenta is drawn transparent, letting the
        ' icons blend with the toolbar background.
        m_list.TransparentColor = Color.Magenta

        ' ToolBarButton icons are picked by ImageIndex into this list, so the add order (refresh
        ' 0, sort 1, open 2 … edit 6) fixes which icon each button shows. Inserting or reordering
        ' entries shifts the icons of later buttons.
        m_list.Images.Add(IconList.GetImage("refresh.gif"))
        m_list.Images.Add(IconList.GetImage("sort.gif"))
        m_list.Images.Add(IconList.GetImage("open.gif"))
        m_list.Images.Add(IconList.GetImage("del.gif"))
        m_list.Images.Add(IconList.GetImage("outcome.gif"))
        m_list.Images.Add(IconList.GetImage("SaveTo.png"))
        m_list.Images.Add(IconList.GetImage("edit.gif"))

        ' The toolbar's ImageList is cleared before the new list is assigned.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = m_list

        ' CreateGraphics forces the form's window handle to be created. The Using block disposes
        ' the Graphics object once the DPI has been read.
        Using currentGraphics As Graphics = CreateGraphics()
            Dim horzDPI As Single = currentGraphics.DpiX

            Dim standard96DPI As Single = 96

            ' The factor is measured against 96 DPI, which counts as 100% scaling. For example,
            ' 120 DPI gives 120 / 96 = 1.25, and 96 DPI gives 1.0.
            _dpiScale = horzDPI / standard96DPI
        End Using
    End Sub

    ''' <summary>
    ''' Makes the grid read-only, disables cell navigation and hides the row selector, so the grid
    ''' only displays rows. It also styles the column header row.
    ''' </summary>
    Private Sub ConfigureParamGrid()
        ' The handler is attached before any rows are loaded, so SubscribeCellValueChanged runs
        ' for each data row the grid adds from then on.
        AddHandler ctlParamGrid.Grid.AddingDataRow, AddressOf SubscribeCellValueChanged
        ctlParamGrid.Grid.Font = New Font("Segoe UI", 10.25!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))

        ctlParamGrid.Grid.AllowCellNavigation = False
        ctlParamGrid.Grid.ReadOnly = True
        ctlParamGrid.Grid.RowSelectorPane.Visible = False
        ctlParamGrid.Grid.RowSelectorPane.Width = 0
        ctlParamGrid.Grid.ShowTreeLines = False
        ctlParamGrid.Grid.BorderStyle = BorderStyle.None

        ' Precondition: the grid's first fixed header row must be a MyColumnManagerRow. Any other
        ' type makes CType throw InvalidCastException.
        Dim r As MyColumnManagerRow = CType(ctlParamGrid.Grid.FixedHeaderRows(0), MyColumnManagerRow)
        r.AllowSort = False
        r.Height = 30
        r.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
        r.ForeColor = System.Drawing.Color.Black
        r.Font = New Font("Segoe UI", 10.25!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
    End Sub

    ''' <summary>
    ''' Follows the standard dispose pattern. The component container is disposed only on an
    ''' explicit dispose, never from a finalizer. The base Dispose is called in every case.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Controls"

    ''' <summary>
    ''' The RGB triple 50, 137, 182 gives a medium blue.
    ''' </summary>
    Private _accentColor As Color = Color.FromArgb(50, 137, 182)
    Private _components As IContainer

    Friend WithEvents Panel1 As Panel
    Friend WithEvents tabProps As TabControl
    Friend WithEvents btnOk As FormButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtDeadline As TextBox
    Friend WithEvents lblDeadlineDescription As Label
    Friend WithEvents chkDone As CheckBox
    Friend WithEvents tabArchive As TabPage
    Friend WithEvents Panel3 As Panel
    Friend WithEvents mnuSortPopup As ContextMenu
    Friend WithEvents ctlToolBar As ToolBar
    Friend WithEvents btnSort As ToolBarButton
    Friend WithEvents btnRefresh As ToolBarButton
    Friend WithEvents Panel7 As Panel
    Friend WithEvents Panel8 As Panel
    Friend WithEvents Panel9 As Panel

#End Region

#Region "VARS"

    Friend ActionState As TypedComboBox = New TypedComboBox()
    Private _procedureId As System.Guid
    Private _managerId As System.Guid
    Private _procedureId2 As System.Guid
    Private ContextId As System.Guid
    Private ActionId As System.Guid
    Private DocumentId As System.Guid
    Private ArchiveFolderId As System.Guid
    Private ShowAll As Boolean = False
    Private _pageIndex As Integer = 0
    Private _allowEdit As Boolean
    Private IsNotDocumentTab As Boolean = True
    Private _dialogConfirmed As Boolean
    Private InitialDone As Boolean
    Private DeadlineEdited As Boolean
    Private DeadlineModified As Boolean
    Private DeadlineCleared As Boolean
    Private InitialHidden As Boolean
    Private ActionData As ActionDS
    Private ViewData As ViewMngProcActionDS
    Private ArchiveData As DocumentArchiveDS = New DocumentArchiveDS()
    Private _procedureData As ManagerProcedureDS
    Private ItemList As New List(Of DocumentTypeItem)()
    Private CurrentAction As ViewMngProcActionDS.ViewMngProcActionRow

    Protected _parentForm As Form

    Private _generationContext As New GenerationContext()

    Private _generator As BaseGenerator

    ''' <summary>
    ''' Starts as Nothing, so no callback is held until one is assigned.
    ''' </summary>
    Private _onChanged As System.Action(Of DocumentGenerationForm) = Nothing
    Private ReadOnly _access As MailOutGenerator

    Protected Const _selectPlaceholder As String = "Выбрать…"

    Private IsDone As Boolean = False
    Private IsDoneUserSet As Boolean = False
    ''' <summary>
    ''' Set once in the constructor from the measured horizontal DPI; a value of 1.0 means 96 DPI.
    ''' </summary>
    Private _dpiScale As Double
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private DealJson As String = String.Empty
    Private _continueReasonNote As String = String.Empty
    Private _reasonSummary As String = "Выбрать…"

    Private _continueReason As [Enum]

    Private SpecialTypeIds As Long() = New Long() {10373L, 10056L, 10376L, 10325L, 10439L, 10438L, 10436L, 10057L, 274L, 10313L, 411L, 10446L, 390L, 10260L, 10100L, 10130L, 10410L, 10428L, 10391L, 10055L, 272L, 10067L, 284L, 10225L, 406L, 10244L, 373L, 10218L, 349L, 10455L, 10457L, 10473L, 10476L, 495L}
    Private ManagerSignIds As Long() = New Long() {11L, 50L, 47L, 51L, 186L, 214L, 274L, 411L, 423L, 424L, 425L, 426L, 427L, 428L, 431L, 432L, 435L, 436L, 444L, 445L, 453L, 454L, 455L, 456L, 457L, 458L, 459L, 460L, 461L, 465L, 464L, 470L, 471L, 472L, 473L, 474L, 478L, 479L, 480L, 496L, 10050L, 10057L, 10163L, 10313L, 10325L, 10373L, 10376L, 10392L, 10422L, 10436L, 10438L, 10439L, 10443L, 10444L, 10446L, 10508L, 10509L, 10510L, 10511L, 10523L, 10524L, 10525L, 10526L, 10527L, 10528L, 10529L, 10530L, 10531L, 10532L, 10533L, 10534L, 10540L, 10541L, 10542L, 10543L, 10550L, 10551L, 10596L, 10597L, 10598L, 10599L, 10600L, 10601L, 10602L, 10603L, 10604L, 10605L, 10606L}
    Private InternalData As New InternalDS
    Private PrimaryPropRow As InternalDS.PropsRow
    Private SecondaryPropRow As InternalDS.PropsRow
    Private TertiaryPropRow As InternalDS.PropsRow

#End Region

#Region "Private variables"
    Private ParamGridSettings As GridSettings
    Private Controller As ParamsHelper
    Private _h2Handler As HelperHandler
    Private _i2Helper As SignHelper

    ''' <summary>
    ''' Shared, so every instance of the form writes through one logger named after this type.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DocumentGenerationForm))
#End Region
End Class
End Namespace
