' Declares the editor form's designer controls and its state fields, and handles the form's
' construction and teardown. The constructor builds the controls through InitializeComponent and
' then reports the screen to Google Analytics under the form's caption. Dispose undoes event
' wiring before it releases anything: it calls UnsubscribeStateEvents and detaches
' RecordPhotoStatistic from the bidding preparation page's StateChanged event, then disposes the
' designer components and calls the base Dispose. The identifier fields start at Guid.Empty and
' the flags at False, so they read as those defaults until assigned.
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports gartaro.datamart
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field lets methods with Handles clauses bind to the control's events, and
    ''' assigning a new control to the field moves those handlers to it automatically.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TabBiddingPreparation As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtItemNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtInventoryNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtMadeYear As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPriceBalance As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPricePermanent As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPriceEstimation As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comboGroups As System.Windows.Forms.ComboBox
    Friend WithEvents cbExclude As System.Windows.Forms.CheckBox
    Friend WithEvents cbItemDeposit As System.Windows.Forms.CheckBox
    Friend WithEvents lblItemDeptosit As System.Windows.Forms.Label
    Friend WithEvents imgArrows As System.Windows.Forms.ImageList
    Friend WithEvents pnlMoney As System.Windows.Forms.Panel
    Friend WithEvents txtSum As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents comboValuta As System.Windows.Forms.ComboBox
    Friend WithEvents comboType6Types As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents cbQuantityUnit As System.Windows.Forms.ComboBox
    Friend WithEvents pnlObject As System.Windows.Forms.Panel
    Friend WithEvents cmbClaim As System.Windows.Forms.ComboBox
    Friend WithEvents dtpWriteOffDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents mtbWriteOffDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtWriteOffReason As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents cbIsWriteOff As System.Windows.Forms.CheckBox
    Friend WithEvents cbIsAvailable As System.Windows.Forms.CheckBox
    Friend WithEvents cbAtBalance As System.Windows.Forms.CheckBox
    Friend WithEvents cbContinueCreation As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tbPhotoBar As System.Windows.Forms.ToolBar
    Friend WithEvents lstAttachedFiles As System.Windows.Forms.ListBox
    Friend WithEvents tbAddNewPhoto As System.Windows.Forms.ToolBarButton
    Friend WithEvents cbPredprosmotr As System.Windows.Forms.CheckBox
    Friend WithEvents txtSpisokFotografij As System.Windows.Forms.Label
    Friend WithEvents PhotoImageList As System.Windows.Forms.ImageList
    Friend WithEvents odOpenPhoto As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tbDelPhoto As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbShow As System.Windows.Forms.ToolBarButton
    Friend WithEvents ItemSold1 As ItemSoldControl
    Friend WithEvents ItemOwnedbyMortgagee As MortgageeItemEditor
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents cmbAssestTag As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pvClaims As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents pvGroup As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents lstAccount As System.Windows.Forms.ListBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblKadastrNumber As System.Windows.Forms.Label
    Friend WithEvents txtKadastNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblAppointmentObject As System.Windows.Forms.Label

#Region "Private Members"
    ''' <summary>
    ''' Shared, so one logger named after ItemEditForm serves every instance of the form and is
    ''' created once, when the type is first used.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ItemEditForm))

    ''' <summary>
    ''' Guid.Empty marks an identifier as not yet set; test against it rather than Nothing, because
    ''' Guid is a value type and never holds Nothing.
    ''' </summary>
    Protected ItemGuid As Guid = Guid.Empty
    Protected _claimId As Guid = Guid.Empty
    Protected ParentId As Guid = Guid.Empty
    Protected ProcessId As Guid = Guid.Empty
    ''' <summary>
    ''' Without an initializer GroupType starts at 0.
    ''' </summary>
    Protected GroupType As Integer

    ''' <summary>
    ''' Both flags start False because Boolean fields without initializers default to False.
    ''' </summary>
    Protected SelectFirstOnLoad As Boolean
    Protected _isCloning As Boolean

    ''' <summary>
    ''' These data set fields start as Nothing because, unlike _accountData below, nothing creates
    ''' them here, so they must be assigned before any member is used.
    ''' </summary>
    Protected _itemData As GALRIRIX.GARTARO.Data.ItemListDS
    Protected DebtorAccountData As GALRIRIX.GARTARO.Data.DeptorAccountDS
    Private _accountItems As List(Of AccountChoice)

    ''' <summary>
    ''' Created with the form, so items can be added to GroupIds without a null check; it starts
    ''' empty.
    ''' </summary>
    Protected GroupIds As List(Of Guid) = New List(Of Guid)()
    Protected IsConfirmed As Boolean
    Protected IsReadOnly As Boolean

    ''' <summary>
    ''' State flags that all start False; the explicit False initializers only restate the Boolean
    ''' default.
    ''' </summary>
    Private _isUpdating As Boolean
    Private _isPhotoLoaded As Boolean = False
    Private _isGroupChanged As Boolean = False
    Private _estimationPriceSelected As Boolean = False
    Private _isValidating As Boolean = False
    Private _isInitialized As Boolean = False
    Private _isClosing As Boolean = False
    ''' <summary>
    ''' Nullable, so Nothing means no group has been recorded, which stays distinct from every real
    ''' Guid, Guid.Empty included.
    ''' </summary>
    Private _lastGroupId As System.Nullable(Of Guid) = Nothing
    Private _isContinueCreating As Boolean = False
    Private _biddingTabTracked As Boolean = False
    Private _isEditing As Boolean = False

    Private _attachedFile As GARTARO.Data.CS.AttachedFile.AttachedFile

    ''' <summary>
    ''' A Public field, so code outside the form can read and replace it directly.
    ''' </summary>
    Public _realEstateInfo As GALRIRIX.GARTARO.Model.RealEstateInfo
    ''' <summary>
    ''' Created together with the form, so it is not Nothing at first use unless something reassigns
    ''' it.
    ''' </summary>
    Private _accountData As GALRIRIX.GARTARO.Data.AccountDS = New GALRIRIX.GARTARO.Data.AccountDS()

    ''' <summary>
    ''' ReadOnly, so it can be assigned only in its declaration or in a constructor of this class,
    ''' and the reference cannot change after construction.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
#End Region
    Private m_ListSearchTree As GALRIRIX.GARTARO.UI.GARTAROSection

#Region "Controller"
    ''' <summary>
    ''' Controller interface
    ''' </summary>
    Private _controller As GALRIRIX.Common.UI.Base.IController
#End Region

#Region "Construction/Destruction"
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent, so the screen name sent is the caption as the designer
        ' setup left it; placed above that call it would report the caption from before setup.
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ''' <summary>
    ''' The parameter named disposing plays the usual disposing role. True means an explicit Dispose
    ''' call, False means finalization.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Runs first, while the child controls still exist, so state event handlers come off
        ' before any component is released.
        Me.UnsubscribeStateEvents()

        'Delete Is needed To prevent Is-dipsosed error when show form again
        Try
            ' Detaching keeps the page from calling back into this disposed form if it raises
            ' StateChanged later, and the empty Catch lets disposal go on even if the removal
            ' throws.
            RemoveHandler biddingPreparationPage.StateChanged, AddressOf RecordPhotoStatistic
        Catch
        End Try
        ' Designer components are released only on an explicit Dispose (disposing True), never from
        ' the finalizer. _components may be Nothing when the designer created no components, hence
        ' the null check.
        If disposing AndAlso _components IsNot Nothing Then
            ' Releases everything registered in the container with one call instead of one per
            ' control field.
            _components.Dispose()
        End If
        ' The base call comes last and runs regardless of disposing. The form's own handle and child
        ' controls therefore outlive the unsubscribe and detach steps above.
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
End Namespace
