' Builds a creditor claim form that implements IExternalCreditor, and releases its component
' container when the form is disposed. The constructor creates the designer controls first, then
' points three toolbars at the shared ilsCommands image list. The fields hold the claim, creditor,
' contact and collateral identifiers, along with status flags, display texts and dataset
' instances, for the life of each form.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Domain
Imports log4net
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form
    Implements IExternalCreditor
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        'Add any initialization after the InitializeComponent() call
        InitializeComponent()
        ' Each toolbar's ImageList is cleared first and then set to ilsCommands, so the list
        ' assigned here, after InitializeComponent has run, replaces any list the designer set.
        ctlCoOwnersToolbar.ImageList = Nothing
        ctlCoOwnersToolbar.ImageList = ilsCommands
        ctlPawnToolBar.ImageList = Nothing
        ctlPawnToolBar.ImageList = ilsCommands
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only when disposing is True, which is an explicit Dispose
        ' call. The base Dispose runs in both cases.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Controls "

#End Region

#Region "Fields"
    ''' <summary>
    ''' The public Guid fields start as Guid.Empty, and Part starts at 1 while Queue starts at 0.
    ''' </summary>
    Public ClaimId As Guid = Guid.Empty
    Public Queue As Integer = 0
    Public Part As Integer = 1
    Public ManprocId As Guid = Guid.Empty
    Private _creditorIdentifier As Guid = Guid.Empty
    ''' <summary>
    ''' _forceDelete and _hasChanges start as True, while every other Boolean field here starts as
    ''' False.
    ''' </summary>
    Private _forceDelete As Boolean = True
    ''' <summary>
    ''' Starts at Date.MaxValue, which is later than any real date, instead of the default Date
    ''' value.
    ''' </summary>
    Private _claimDateIn As Date = Date.MaxValue
    Private _hasExcludeDate As Boolean = False
    Private _excludeDate As String = String.Empty
    Private _excludeReason As String = String.Empty
    Private _hasChanges As Boolean = True
    Private _isExcluded As Boolean = False
    Private _isIncluded As Boolean = False
    Private _isArchived As Boolean = False
    Public FormSettings As SettingFlagsHolder = New SettingFlagsHolder()
    ''' <summary>
    ''' Three separate CreditorRegistryDS instances are created for each form, so no dataset is
    ''' shared between these fields.
    ''' </summary>
    Private _registryData As CreditorRegistryDS = New CreditorRegistryDS()
    Public RegistryDataSet As CreditorRegistryDS = New CreditorRegistryDS()
    Private _coOwnerDataSet As CreditorRegistryDS = New CreditorRegistryDS()
    Private _coOwnerIds As List(Of Guid) = New List(Of Guid)
    Private _checkedCoOwnerIds As List(Of Guid) = New List(Of Guid)
    Private _historySelectionCount As Integer = 0
    Private _itemCount As Integer = 0
    Private _forceCreate As Boolean = False
    Private _isCreditorSelected As Boolean = False
    Private _isPayerFromClaim As Boolean = False
    Private _canVote As Boolean = False
    Private _isCreditorLocked2 As Boolean = False
    Public ContactId As Guid = Guid.Empty
    Private _claimNumberText As String = String.Empty
    Private _creditorNumberText As String = String.Empty
    Private _creditorNameText As String = String.Empty
    Private _isCoOwned As Boolean = False
    Private _creditorInnText As String = String.Empty
    Private _creditorOgrnText As String = String.Empty
    Private _addressText As String = String.Empty
    Private _emailText As String = String.Empty
    Private _isEditing As Boolean = False
    Private _contactId As Guid = Guid.Empty
    Private _contactName As String = String.Empty
    Private _contactDetails As String = String.Empty
    ''' <summary>
    ''' Field initializers run during construction, so DirectCast throws InvalidCastException when
    ''' the form is created if the controller instance is not a MainMenuController.
    ''' </summary>
    Private _claimContext As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)
    Private _commentText As String = String.Empty
    Private _logDetails As String = String.Empty
    Private _caseBookId As Guid = Guid.Empty
    Private _claimSumValue As Double = 1
    Friend _isForced As Boolean = False
    Private _itemListData As ItemListDS = New ItemListDS()
    Private _itemInfos As List(Of GALRIRIX.GARTARO.Model.ItemInfo.ItemInfo) = New List(Of GALRIRIX.GARTARO.Model.ItemInfo.ItemInfo)
    Private _collateralId As Guid = Guid.Empty
    Private _isCollateralSelected As Boolean = False
    Private _hasChanges2 As Boolean = False
    ''' <summary>
    ''' Each form instance gets its own logger reference, named after the CreditorClaimForm2 type.
    ''' </summary>
    Private _instanceLogger As ILog = LogManager.GetLogger(GetType(CreditorClaimForm2))
    Private _isClaimNotVote As Boolean = False
#End Region
End Class
End Namespace
