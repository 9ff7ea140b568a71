' Declares the controls and private state of a Windows Forms dialog whose summary describes
' adding, changing and deleting a creditor claim. The dialog is split into general, history and
' pawn tab pages, each with its own toolbar, sort menu and grid where needed, plus the validation,
' loading and archive flags that the form's code reads. The class is marked ComVisible and
' implements IExternalCreditor, so COM clients can see it through that interface.
Namespace CreditorClaims
''' <summary>
''' форма добавления/изменения/удаления требования кредитора
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

    'Требуется для конструктора форм Windows Forms
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Hosts the three tab pages declared below: tbpGeneral, tbpHistory and tbpPawn.
    ''' </summary>
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbpHistory As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblDateIn As System.Windows.Forms.Label
    Friend WithEvents lblClaimNo As System.Windows.Forms.Label
    Friend WithEvents lblClaimDate As System.Windows.Forms.Label
    Friend WithEvents lblClaimDocumentType As System.Windows.Forms.Label
    Friend WithEvents lblIncludeReason As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumTitle As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    ''' <summary>
    ''' dtpDateIn, DatePicker2 and DatePicker3 all use the custom DatePicker rather than the
    ''' standard DateTimePicker, so their value and events follow that control's rules.
    ''' </summary>
    Friend WithEvents dtpDateIn As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents DatePicker2 As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Uses the older ContextMenu class rather than ContextMenuStrip, so its items are MenuItem
    ''' objects; mnuSortPawnPopup plays the same role for the pawn tab.
    ''' </summary>
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents DatePicker3 As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents txtExcludeReason As System.Windows.Forms.TextBox
    Friend WithEvents cbExclude As System.Windows.Forms.CheckBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The claim amount is entered through CurrencyTextBox, so parsing and formatting follow that
    ''' control.
    ''' </summary>
    Friend WithEvents txtClaimSumRub As GALRIRIX.GARTARO.Common.CurrencyTextBox
    Friend WithEvents txtClaimNo As System.Windows.Forms.TextBox
    Friend WithEvents cbInclude As System.Windows.Forms.CheckBox
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' The history and pawn lists both use ClickEditDataGrid, each driven by its own ToolBar of
    ''' add, change, delete, refresh and sort buttons.
    ''' </summary>
    Friend WithEvents ctlHistoryGrid As ClickEditDataGrid
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblClaimSum As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblPaidSum As System.Windows.Forms.Label
    Friend WithEvents lblRestSum As System.Windows.Forms.Label
    Friend WithEvents linkCreditor As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents cmbCreditorPercent As System.Windows.Forms.ComboBox
    Friend WithEvents lblExcludeReason As System.Windows.Forms.Label
    Friend WithEvents lblExcludeDate As System.Windows.Forms.Label
    Friend WithEvents tbpPawn As System.Windows.Forms.TabPage
    Friend WithEvents btnAddPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPawnProperties As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDelPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefreshPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSortPawn As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSortPawnPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ctlPawnToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents pnlPawnInfoRestart As System.Windows.Forms.Panel
    Friend WithEvents pnlHistInfoRestart As System.Windows.Forms.Panel
    Friend WithEvents ctlPawnGrid As ClickEditDataGrid
    Friend WithEvents lblCommitment As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared without WithEvents, unlike every other control here, so its events can't be bound
    ''' with Handles clauses and need AddHandler instead.
    ''' </summary>
    Friend Commitment As GALRIRIX.GARTARO.UIBase.UI.UCCommitment

#Region "Поля формы"
    ''' <summary>
    ''' Because this is a Const, its value is compiled into each place that uses it.
    ''' </summary>
    Private Const _searchPrompt As String = "Введите наименование, ИНН или ОГРН"

    ''' <summary>
    ''' All Boolean flags here start as False until the form's code sets them.
    ''' </summary>
    Private _isArchiveRecord As Boolean
    Private _isArchiveWithGroup As Boolean
    ''' <summary>
    ''' Holds typed dataset rows from CreditorRegistryDS, so it can carry several claim rows at
    ''' once; it is Nothing until assigned.
    ''' </summary>
    Private _creditorClaimRows As List(Of GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow)
    Private _procedureNumber As String
    Private _managerProcedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private _managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow
    Private _isAmountValid As Boolean
    Private _isDocumentValid As Boolean
    Private _isCreditorLocked As Boolean
    Private _isCommitmentLoaded As Boolean
    Private _isPawnMode As Boolean
    Private _isHistoryLoaded As Boolean
    Private _isSavePending As Boolean
    Private _isRestartNeeded As Boolean
    Private _contactData As GALRIRIX.GARTARO.Analytics.Serialization.ContactFull
    Private _creditor As GALRIRIX.GARTARO.CreditorRegistry.Models.Кредитор
    ''' <summary>
    ''' ReadOnly, so it can only be assigned in its declaration or in a constructor of this class
    ''' and then stays fixed for the form's lifetime.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    ''' <summary>
    ''' Shared, so every instance of the form writes through one log4net logger, which is created
    ''' when the type is initialized and named after CreditorClaimForm2.
    ''' </summary>
    Private Shared _classLogger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorClaimForm2))
#End Region

End Class
End Namespace
