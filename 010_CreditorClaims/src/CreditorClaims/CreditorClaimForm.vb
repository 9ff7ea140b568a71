' Declares the main partial class of a COM-visible Windows Forms window for one creditor claim,
' implementing IExternalCreditor. Its fields hold the form's state: the claim and procedure
' identifiers, editing and dirty flags, three separate CreditorRegistryDS datasets, co-owner and
' excluded contact lists, and the selected creditor's details. The constructor builds the controls
' and then binds both toolbars to one shared image list. Dispose releases the component container
' before the base form.
Imports GALRIRIX.GARTARO.Common.Helpers
Imports GALRIRIX.GARTARO.UIBase.Lookup.ListLookup
Imports GALRIRIX.GARTARO.Common.Db
Imports log4net
Imports GALRIRIX.GARTARO.Analytics.Client
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Common.CS.Services
Imports GALRIRIX.GARTARO.Common.TaskParam
Imports GALRIRIX.GARTARO.Common.SearchParam
Imports GALRIRIX.GARTARO.Data.CS.DataServices
Imports GALRIRIX.GARTARO.Data.AutoSaves
Imports GALRIRIX.GARTARO.UIBase.BrowserExternal.Creditor
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports GALRIRIX.GARTARO.ManagerTask.Creditors
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.Helpers
Imports GALRIRIX.GARTARO.CreditorRegistry.Models

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class CreditorClaimForm
    Inherits System.Windows.Forms.Form
    Implements IExternalCreditor

#Region "Локальные переменные"

    ''' <summary>
    ''' Shared, so every instance of the form writes through this single logger.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(CreditorClaimForm))

    'Заявитель
    'Коментарии

    Private _claimId As Guid = Guid.Empty
    Private _claimKind As Byte = 0
    Private _claimSubKind As Byte = 1
    Private _manProcId As Guid = Guid.Empty
    Private _buildingId As Guid = Guid.Empty
    Private _allowEditing As Boolean = True
    Private _isDirty As Boolean
    Private _isLoaded As Boolean
    ''' <summary>
    ''' Starts at DateTime.MaxValue, the largest DateTime, so until assigned it is later than any
    ''' real date.
    ''' </summary>
    Private _minDate As DateTime = DateTime.MaxValue
    Private _isValidated As Boolean = False
    Private _excludeReasonText As String = String.Empty
    Private _noteText As String = String.Empty
    ''' <summary>
    ''' Each of the three datasets gets its own new instance, so filling or changing one leaves the
    ''' other two untouched.
    ''' </summary>
    Private _claimDataSet As GALRIRIX.GARTARO.Data.CreditorRegistryDS = New GALRIRIX.GARTARO.Data.CreditorRegistryDS()
    Private _originalDataSet As GALRIRIX.GARTARO.Data.CreditorRegistryDS = New GALRIRIX.GARTARO.Data.CreditorRegistryDS()
    Private _groupRegistryData As GALRIRIX.GARTARO.Data.CreditorRegistryDS = New GALRIRIX.GARTARO.Data.CreditorRegistryDS()
    ''' <summary>
    ''' Both lists start empty rather than Nothing, so they can be read and added to without a null
    ''' check.
    ''' </summary>
    Private _coOwnerIds As List(Of Guid) = New List(Of Guid)()
    Private _excludedContactIds As List(Of Guid) = New List(Of Guid)()
    Private _selectedIndex As Integer = 0
    Private _hasChanges As Boolean = False
    Private _isArbitrMenu As Boolean
    Private _creditorTagEnabled As Boolean
    Private _isArchived As Boolean
    Private _selectedContactId As Guid = Guid.Empty
    Private _creditorName As String = String.Empty
    Private _creditorCode As String = String.Empty
    Private _contactDetails As GALRIRIX.GARTARO.Analytics.Serialization.ContactFull = Nothing
    Private _creditor As GALRIRIX.GARTARO.CreditorRegistry.Models.Кредитор = Nothing
    Private _buildingSumValue As Decimal
    Private _buildingRestValue As Decimal
    Private _previousSum As Decimal
    Private _previousRest As Decimal
    Private _logAction As String = String.Empty
    Private _logDetails As String = String.Empty
    Private _includeReason As String = String.Empty
    Private _dpiScale As Double = 1.0

    ''' <summary>
    ''' ReadOnly, so only a constructor can assign it; the parameterless constructor below leaves it
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _isInitialized As Boolean = False

#End Region

    Public Sub New()
        InitializeComponent()
        ' Setting Nothing first makes the next assignment a real change even if ImageList already
        ' held ilsCommands, so each toolbar rebinds to the list.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
        ctlCoOwnersToolbar.ImageList = Nothing
        ctlCoOwnersToolbar.ImageList = ilsCommands
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call, when disposing is
        ' True; the base form is disposed in both cases.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
