' Declares the controls, state, constants and native imports of a Windows Forms dialog for a
' debtor's properties, which is exposed to COM and implements the IExternalDebtor contract. Its
' tabs hold general personal data, previous names, physical properties, bank accounts and
' addresses. Their controls are declared WithEvents so that Handles clauses can attach event
' handlers to them. The two user32 imports work with the menu constants to enable or gray the
' Close command on the form's window menu.
Imports System.Runtime.InteropServices

Namespace CreditorClaims
    <ComVisible(True)>
    Partial Public Class DebtorPropertiesForm
        Inherits System.Windows.Forms.Form
        Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor

        ''' <summary>
        ''' WithEvents lets Handles clauses bind to these controls. Assigning a different control to
        ''' one of these fields moves the attached handlers to the new control.
        ''' </summary>
        Friend WithEvents TabPreviousNames As System.Windows.Forms.TabPage
        Friend WithEvents PanelPreviousNamesFields As System.Windows.Forms.Panel
        ''' <summary>
        ''' Previous names are entered through five separate PersonNameInput controls, numbered 1 to
        ''' 5, rather than through a list.
        ''' </summary>
        Friend WithEvents PreviousFio5Control As PersonNameInput
        Friend WithEvents PreviousFio4Control As PersonNameInput
        Friend WithEvents PreviousFio3Control As PersonNameInput
        Friend WithEvents PreviousFio2Control As PersonNameInput
        Friend WithEvents PreviousFio1Control As PersonNameInput
        Friend WithEvents PanelFormulationExample As System.Windows.Forms.Panel
        Friend WithEvents FormulationExampleBox As System.Windows.Forms.TextBox
        Friend WithEvents FormulationExampleLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalPropsTab As System.Windows.Forms.TabPage
        Friend WithEvents PhysicalPropsControl As Global.PhysicalPropsControl
        Friend WithEvents GeneralPhysicalTab As System.Windows.Forms.TabPage
        Friend WithEvents PhysicalSnilsMaskedBox As System.Windows.Forms.MaskedTextBox
        Friend WithEvents PhysicalBirthPlaceBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalBirthDateMaskedBox As System.Windows.Forms.MaskedTextBox
        Friend WithEvents PhysicalOgrnBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalInnBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalFirstNameBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalMiddleNameBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalLastNameBox As System.Windows.Forms.TextBox
        Friend WithEvents PhysicalBirthPlaceLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalBirthDateLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalPassportDataLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalOgrnLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalSnilsLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalInnLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalWomanRadio As System.Windows.Forms.RadioButton
        Friend WithEvents PhysicalManRadio As System.Windows.Forms.RadioButton
        Friend WithEvents PhysicalSexLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalLastNameLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalFirstNameLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalMiddleNameLabel As System.Windows.Forms.Label
        Friend WithEvents PhysicalBirthDatePicker As GALRIRIX.GARTARO.Common.DatePicker
        Friend WithEvents AccountTab As System.Windows.Forms.TabPage
        Friend WithEvents CardsButton As System.Windows.Forms.Button
        Friend WithEvents NoteLabel As System.Windows.Forms.Label
        Friend WithEvents NoteBox As System.Windows.Forms.TextBox
        Friend WithEvents AccountAddButton As System.Windows.Forms.Button
        Friend WithEvents AccountsList As System.Windows.Forms.ListView
        Friend WithEvents AccountsColumn1 As System.Windows.Forms.ColumnHeader
        Friend WithEvents AccountsColumn2 As System.Windows.Forms.ColumnHeader
        Friend WithEvents AccountsColumn3 As System.Windows.Forms.ColumnHeader
        Friend WithEvents AccountPropsButton As System.Windows.Forms.Button
        Friend WithEvents AccountDeleteButton As System.Windows.Forms.Button
        Friend WithEvents AddressTab As System.Windows.Forms.TabPage
        Friend WithEvents RealAddressGroup As System.Windows.Forms.GroupBox
        Friend WithEvents CopyRealAddressLink As System.Windows.Forms.LinkLabel
        Friend WithEvents CopyAddressCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents RegAddressGroup As System.Windows.Forms.GroupBox
        Friend WithEvents CopyRegAddressLink As System.Windows.Forms.LinkLabel
        Friend WithEvents PhonePickerControl As GALRIRIX.GARTARO.Common.PhonePicker
        Friend WithEvents PropsTabs As System.Windows.Forms.TabControl
        Friend WithEvents BirthPlacePanel As System.Windows.Forms.Panel
        Friend WithEvents BirthPlaceBox As System.Windows.Forms.TextBox
        Friend WithEvents KppBox As System.Windows.Forms.TextBox
        ''' <summary>
        ''' The five leading spaces are part of the value, so anything that displays this text shows
        ''' it indented.
        ''' </summary>
        Private Const AssignText As String = "     Назначить"
        ''' <summary>
        ''' The prompt asks for either a bank name or an account number in one input, so one search
        ''' text must be matched against both.
        ''' </summary>
        Private Const SearchPlaceholderText As String = "Введите наименование банка или номер счета"
        ''' <summary>
        ''' A Boolean field starts as False until code sets it.
        ''' </summary>
        Private IsLoaded As Boolean
        Private _deptorDataSet As GALRIRIX.GARTARO.Data.DeptorDS
        Private DebtorAccountData As GALRIRIX.GARTARO.Data.DeptorAccountDS
        ''' <summary>
        ''' Starts as False like any Boolean field, so a newly created form reports no changes.
        ''' </summary>
        Private HasChanges As Boolean
        Private PhysicIncomes As List(Of GALRIRIX.GARTARO.Domain.Debtor.PhysicIncomes)
        Private LoaderHelper As ListViewColumnSorter
        ''' <summary>
        ''' ReadOnly fields can be set only in a declaration or in a constructor of this class, so
        ''' these values stay fixed for the form's lifetime.
        ''' </summary>
        Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
        Private ReadOnly ProjectName As String
        ''' <summary>
        ''' Equals 0xF060, the Win32 SC_CLOSE command identifier for the Close item of a window
        ''' menu.
        ''' </summary>
        Private Const SysCommandClose As Integer = 61536
        ''' <summary>
        ''' These are MF_ENABLED (0) and MF_GRAYED (1). Because MF_BYCOMMAND is also 0, passing
        ''' either flag alone makes EnableMenuItem treat its item argument as a command identifier
        ''' such as SysCommandClose, not as a position.
        ''' </summary>
        Private Const MenuEnabled As Integer = 0
        Private Const MenuGrayed As Integer = 1

        ''' <summary>
        ''' With bRevert False, returns a handle to the window menu for changes. With True, it
        ''' resets the menu to its default and returns zero.
        ''' </summary>
        <DllImport("user32", EntryPoint:="GetSystemMenu")>
        Private Shared Function GetSystemMenu(hWnd As IntPtr, bRevert As Boolean) As IntPtr
        End Function

        ''' <summary>
        ''' Returns the item's previous state (0 or 1 for these flags), or -1 when no item with the
        ''' given identifier exists.
        ''' </summary>
        <DllImport("user32", EntryPoint:="EnableMenuItem")>
        Private Shared Function EnableMenuItem(hMenu As IntPtr, uIDEnableItem As Integer, uEnable As Integer) As Integer
        End Function
    End Class
End Namespace
