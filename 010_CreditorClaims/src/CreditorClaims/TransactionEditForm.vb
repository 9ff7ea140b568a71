' Holds the controls and working state of a tabbed Windows Forms dialog with OK and Cancel
' buttons, account and category pickers, dates, amount, claim queue, notes and attached files. The
' constructor first builds the child controls through InitializeComponent and only then attaches
' two handlers to the category lookup, so that its text changes reach OnAccountTypeSelected and
' its create-item request reaches AddNewAccountingCategory. Dispose detaches the same two handlers
' before releasing the component container. The flag, text and identifier fields declared here are
' instance state that the form's methods read and set over its lifetime.
Namespace CreditorClaims
Partial Public Class TransactionEditForm
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the form's methods handle these controls' events through Handles clauses;
    ''' each field stays Nothing until InitializeComponent assigns it, which is why the constructor
    ''' wires cmbCategory only after that call.
    ''' </summary>
    Friend WithEvents tcProps As System.Windows.Forms.TabControl
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    Friend WithEvents lblAccountTarget As System.Windows.Forms.Label
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents imglButton As System.Windows.Forms.ImageList
    Friend WithEvents lblAmount As System.Windows.Forms.Label
    Friend WithEvents lblAccountSource As System.Windows.Forms.Label
    Friend WithEvents lblAccountTargetText As System.Windows.Forms.Label
    Friend WithEvents lblTransactionDate As System.Windows.Forms.Label
    Friend WithEvents tbAmount As System.Windows.Forms.TextBox
    Friend WithEvents cmbAccountTarget As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAccountSource As System.Windows.Forms.ComboBox
    Friend WithEvents tbNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblSubcategory As System.Windows.Forms.Label
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lblDebtorAccountTarget As System.Windows.Forms.Label
    Friend WithEvents tbSubcategory As System.Windows.Forms.TextBox
    Friend WithEvents dpTransactionDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents lblDocNum As System.Windows.Forms.Label
    Friend WithEvents tbDocNum As System.Windows.Forms.TextBox
    Friend WithEvents lblDocType As System.Windows.Forms.Label
    Friend WithEvents tbDocType As System.Windows.Forms.TextBox
    Friend WithEvents pvAccountSource As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents pvAccountTarget As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents listDebit As GALRIRIX.GARTARO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents dpPaymentDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents lblPaymentDate As System.Windows.Forms.Label
    Friend WithEvents tbPayer As System.Windows.Forms.TextBox
    Friend WithEvents tbPaymentBasing As System.Windows.Forms.TextBox
    Friend WithEvents gbBasing As System.Windows.Forms.GroupBox
    Friend WithEvents linkPayer As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPayer As System.Windows.Forms.Label
    Friend WithEvents btnMoreAccountTransaction As System.Windows.Forms.Button
    Friend WithEvents cmbCurClaimsQueue As System.Windows.Forms.ComboBox
    Friend WithEvents linkCurClaimRow As System.Windows.Forms.LinkLabel
    Friend WithEvents cbOutcomeOnProcedure As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpenFormDialogCreateClaimCur As System.Windows.Forms.CheckBox
    Friend WithEvents lblHelpOutcomeOnProcedure As System.Windows.Forms.Label
    Friend WithEvents lblFullNameClaimQuque As System.Windows.Forms.Label
    Friend WithEvents cbIsConfirmed As System.Windows.Forms.CheckBox
    Friend WithEvents pvCurClaim As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents linkCalCulationOfAmount As System.Windows.Forms.LinkLabel
    Friend WithEvents ttCurClaimInfo As System.Windows.Forms.ToolTip
    Friend WithEvents tabAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents pnlFileList As System.Windows.Forms.Panel
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents pnlPreview As System.Windows.Forms.Panel
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblPrintFile As System.Windows.Forms.Label
    Friend WithEvents lblOpenAttachFolder As System.Windows.Forms.Label
    Friend WithEvents lbAttachedFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblWarningAboutActualData As System.Windows.Forms.Label
    Friend WithEvents cmbDebtorAccountTarget As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDebtorAccountSource As System.Windows.Forms.ComboBox
    Friend WithEvents lblDebtorAccountSource As System.Windows.Forms.Label
    Friend WithEvents cbAutoBasing As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCategory As GALRIRIX.GARTARO.UIBase.Lookup.FilterableLookup.UCFilterableCombobox
    ''' <summary>
    ''' ElementHost is the Windows Forms control that hosts a WPF element inside a Windows Forms
    ''' layout.
    ''' </summary>
    Friend WithEvents elCategory As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents mtbPaymentDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbTransactionDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpClaimInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblCurClaimsQueue As System.Windows.Forms.Label
    Friend WithEvents tlpNotes As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents tlpAccountInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblAccountSourceText As System.Windows.Forms.Label
    Friend WithEvents tlpTransactionInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpBasing As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTransactionSource As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSubcategory As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTabPropsGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pbAttachedFile As System.Windows.Forms.PictureBox

    Private _managerProcId As Guid
    Dim _accountData As New GALRIRIX.GARTARO.Data.AccountDS
    Private _debtorAccountData As GALRIRIX.GARTARO.Data.DeptorAccountDS
    Private _debtorAccountItems As List(Of DebtorAccountItem)
    Private _accountItems As List(Of DebtorAccountItem)
    Private _creditorRegistryData As New GALRIRIX.GARTARO.Data.CreditorRegistryDS
    Public FormSettings As New SettingFlagsHolder
    ''' <summary>
    ''' A log4net logger named after TransactionEditForm; ReadOnly, so it is fixed once the instance
    ''' is created.
    ''' </summary>
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(TransactionEditForm))

    ''' <summary>
    ''' Public, so a caller can assign it before the form is shown; it holds Guid.Empty until
    ''' something is assigned.
    ''' </summary>
    Public TransactionId As Guid = Guid.Empty

#Disable Warning IDE0032 ' Use auto property
    Private _accountingType As GALRIRIX.GARTARO.Data.DBCommon.AccountingTypeEnum
#Enable Warning IDE0032 ' Use auto property
    Private _accountId As Guid

    Private IsCopy As Boolean
    Private _accountCategory As GALRIRIX.GARTARO.Data.BO.AccountCategoryCash
    Private _isNewTransaction As Boolean

    Dim _createdLogText As String = String.Empty
    Dim _changedLogText As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to a Decimal yields its default value, 0D, so the amount starts at zero
    ''' rather than as a missing value.
    ''' </summary>
    Dim _amountValue As Decimal = Nothing
    Dim _docNumberText As String = String.Empty
    Dim _categoryName As String

    Public CurrentAccount As New GALRIRIX.GARTARO.Data.AccountDS
    ''' <summary>
    ''' Nullable, so unlike the Guid fields next to it, this starts with no value instead of
    ''' Guid.Empty, and code reading it has to check HasValue.
    ''' </summary>
    Dim DebtorDebtId As Guid?
    Dim ContactId As Guid
    Dim CurClaimId As Guid = Guid.Empty
    Dim CurClaimQueue As Int32
    Dim CurClaimNumberLine As Int32 = 0
    Dim IsDebtorPayment As Boolean = False
    Dim DebtorDebtUpdated As Boolean = False

    ''' <summary>
    ''' Display texts for the payment queues: five entries for the non-physical case and four for
    ''' the physical one; the second queue has identical text in both sets, while the first, third
    ''' and later queues differ.
    ''' </summary>
    Dim NonPhysicalQueue1 As String = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Dim NonPhysicalQueue2 As String = "в 2-ю очередь (заработная плата)"
    Dim NonPhysicalQueue3 As String = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
    Dim NonPhysicalQueue4 As String = "в 4-ю очередь (эксплуатационные платежи)"
    Dim NonPhysicalQueue5 As String = "в 5-ю очередь (иные платежи)"
    Dim PhysicalQueue1 As String = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Dim PhysicalQueue2 As String = "в 2-ю очередь (заработная плата)"
    Dim PhysicalQueue3 As String = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
    Dim PhysicalQueue4 As String = "в 4-ю очередь (иные платежи)"
    ''' <summary>
    ''' Parenthesised variants of the same queue descriptions; Queue4FullName carries the
    ''' non-physical fourth-queue wording, while the physical fourth queue has its own
    ''' PhysicalQueue14Name.
    ''' </summary>
    Dim NonPhysicalQueue11Name As String = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Dim NonPhysicalQueue12Name As String = "(2 очередь, это: заработная плата)"
    Dim NonPhysicalQueue13Name As String = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
    Dim Queue4FullName As String = "(4 очередь, это: эксплуатационные платежи)"
    Dim NonPhysicalQueue15Name As String = "(5 очередь, это: иные платежи)"
    Dim PhysicalQueue11Name As String = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Dim PhysicalQueue12Name As String = "(2 очередь, это: заработная плата)"
    Dim PhysicalQueue13Name As String = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
    Dim PhysicalQueue14Name As String = "(4 очередь, это: иные платежи)"

    ''' <summary>
    ''' Fixed integer positions kept as instance fields: the physical and non-physical values differ
    ''' by one (5 and 6 here, 4 and 5 for the defaults), and Queue12Index through Queue15Index run
    ''' from 1 to 4 after CategoryAIndex at 0.
    ''' </summary>
    Dim CurClaimPhysicalIndex As Int32 = 5
    Dim CurClaimNonPhysicalIndex As Int32 = 6
    Dim CategoryAIndex As Int32 = 0
    Dim Queue12Index As Int32 = 1
    Dim Queue13Index As Int32 = 2
    Dim Queue14Index As Int32 = 3
    Dim Queue15Index As Int32 = 4
    Dim PhysicalDefaultIndex As Int32 = 4
    Dim NonPhysicalDefaultIndex As Int32 = 5

    ''' <summary>
    ''' Every flag from here to IsMainSource starts False except IsOutcomeOnProcedure, which starts
    ''' True.
    ''' </summary>
    Dim IsCategoryA As Boolean = False
    Dim IsCategoryB As Boolean = False
    Dim IsCategoryC As Boolean = False
    Dim IsManagerProcedure As Boolean = False
    Dim IsMoreTransactionsEnabled As Boolean = False
    Dim IsCurClaimLinked As Boolean = False
    Dim _isChanged As Boolean = False
    Dim IsPhysical As Boolean = False
    Dim _amountSelectPending As Boolean = False
    Dim IsOutcomeOnProcedure As Boolean = True
    Dim _isConfirmedChecked As Boolean = False
    Dim _amountChanged As Boolean = False
    Dim _categoryChanged As Boolean = False
    Dim _claimStatusChanged As Boolean = False
    Dim IsOwnFundsSource As Boolean = False
    Dim IsMainSource As Boolean = False

    Dim _attachedFileNames As New List(Of String)
    Dim _categoryFilterText As String = String.Empty
    Dim _payerText As String = String.Empty
    ''' <summary>
    ''' DefaultPaymentBasing and _docNumHint start with identical template text made of
    ''' underscore-joined placeholder words for document type, number, expense kind or income
    ''' source, and a note in parentheses.
    ''' </summary>
    Dim DefaultPaymentBasing As String = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"
    Dim _docNumHint As String = "Тип_документа № Номер_документа Вид_расхода/Источник_поступления (Примечание)"

    ''' <summary>
    ''' Field initializers run before the constructor body, so this object already exists when
    ''' InitializeComponent is called.
    ''' </summary>
    Dim _debtorInnResolver As New LivingWageBridge

    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

    Dim _photoService As GALRIRIX.GARTARO.FM.PhotoBO

    Dim _isFormLoaded As Boolean = False

    Dim _attachedFiles As GARTARO.Data.CS.AttachedFile.AttachedFile

#Disable Warning IDE0032 ' Use auto property
    Private DebtRepaymentAmount As Decimal = Nothing
#Enable Warning IDE0032 ' Use auto property

    ''' <summary>
    ''' Starts as Guid.Empty, the same initial value as CurClaimId.
    ''' </summary>
    Dim _openedClaimId As Guid = Guid.Empty

    Public Sub New()
        InitializeComponent()
        ' These handlers are attached after InitializeComponent because cmbCategory is Nothing
        ' until that call assigns it, and AddHandler on a Nothing instance throws
        ' NullReferenceException.
        AddHandler cmbCategory.TextChanged, AddressOf OnAccountTypeSelected
        AddHandler cmbCategory.CreateItemClicked, AddressOf AddNewAccountingCategory
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed cleanup runs only when disposing is True; on the finalizer path with False,
        ' other managed objects may already be finalized, so only the base call runs.
        If disposing Then
            ' Guards against a partly built form in which InitializeComponent failed before
            ' creating cmbCategory; RemoveHandler with AddressOf matches the delegates added in
            ' the constructor because they name the same methods on the same instance, so the
            ' control drops its references back to this form.
            If cmbCategory IsNot Nothing Then
                RemoveHandler cmbCategory.TextChanged, AddressOf OnAccountTypeSelected
                RemoveHandler cmbCategory.CreateItemClicked, AddressOf AddNewAccountingCategory
            End If
            If _components IsNot Nothing Then _components.Dispose()
        End If
        ' The base Dispose runs in both cases, so the Form still releases its window handle and
        ' its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
