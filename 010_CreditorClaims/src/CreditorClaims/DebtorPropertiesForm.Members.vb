' Builds the form's instance state and runs its construction sequence. The constructor first lets
' the designer create the controls, then points the code-side control fields at them, so every
' later step must run after that. It then sets both passport links from the support end date and
' the license id, configures the lookup restricted to LFilters.ContactsTax, attaches a column
' sorter to the accounts list and reports the screen to analytics.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.CS
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data.Interfaces
Imports log4net
Imports GALRIRIX.GARTARO.Data.DataModels
Imports GALRIRIX.GARTARO.Data.Interfaces.ApplySettingsEntries
Imports GALRIRIX.GARTARO.SharpUtils
Imports GALRIRIX.GARTARO.Support
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports GALRIRIX.GARTARO.UIBase.Attributes
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.WebForms.DataModels.BrowsersExternal.Debtors
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports GALRIRIX.GARTARO.WebForms.Services.Debtor
Imports GALRIRIX.GARTARO.Data.DataModels.ResidentialAddressInfo

Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
    Inherits Form
    Implements IExternalDebtor

    ''' <summary>
    ''' The logger is named after the form type, so every instance of this form writes under the
    ''' same logger name.
    ''' </summary>
    Private ReadOnly Log As ILog = (LogManager.GetLogger(GetType(DebtorPropertiesForm)))

#Region "Members"
    Dim DebtorId As Guid = Guid.Empty
    Dim DebtorAccountId As Guid = Guid.Empty

    Dim PhysicalId As Guid = Guid.Empty

    Dim ProjectGroupId As Guid = Guid.Empty

    Dim AccountRows As List(Of DebtorPropertiesForm.AccountListItem) = New List(Of DebtorPropertiesForm.AccountListItem)

    Dim PhysicalModel As DebtorPhysicalModel = New DebtorPhysicalModel

    Dim IsBusy As Boolean = False

    Dim IsInitialized As Boolean = True
#End Region

#Region "Controls"
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents btnAccountProps As Button
#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The designer creates these controls under other names than the code uses.
        AccountsList = lstAccounts
        btnAccountDel = AccountDeleteButton
        tbSearchDebtorAccount = SearchAccountBox
        txtNote = NoteBox

        ' Add any initialization after the InitializeComponent() call.
        lnkPreviousPassport.SupportIsActive = (GartaroState.MaxSupportDate >= Date.Now)
        ' Date.Now carries the time of day, so a MaxSupportDate stored at midnight already
        ' compares as expired for the rest of that day.
        lnkPassport.SupportIsActive = (GartaroState.MaxSupportDate >= Date.Now)
        ' Both links get the same license id as their token.
        lnkPreviousPassport.Token = LicenseService.License.license_id
        lnkPassport.Token = LicenseService.License.license_id

        linkIFNS.Init(New LookupSettings("Выбор ИФНС", New LookupFilter() {LFilters.ContactsTax}, TypeLookup.SoftukLookup), True)

        ' The sorter must be attached after AccountsList is pointed at lstAccounts; before that
        ' line AccountsList is Nothing and setting its sorter would throw.
        LoaderHelper = New ListViewColumnSorter
        Me.AccountsList.ListViewItemSorter = LoaderHelper

        'Analytics
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

End Class
End Namespace
