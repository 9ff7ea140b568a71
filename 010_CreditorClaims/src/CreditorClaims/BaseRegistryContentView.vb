' Provides a base for grid-based registry views and a few form command name constants. During
' InitView it attaches the grid's row-adding and group-added events to handlers that subclasses
' must supply. Its DefaultGroups, DefaultColumns and LoadInterface members call the other abstract
' methods, so subclasses decide the content. Its constructor also builds six labels for a totals
' line. PromptPledgeAccount asks the user to confirm the account found for the selected debtor and
' then opens the account form.
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model

Namespace CreditorClaims
	''' <summary>
	''' Base for registry views. It wires grid row and group events to subclasses and lays out a
	''' docked totals line.
	''' </summary>
	Public MustInherit Class BaseRegistryContentView
		Inherits GridSectionControl

		''' <summary>
		''' DefaultGroups returns this list directly each time it is read, with nothing cached.
		''' </summary>
		Protected MustOverride Function GetDefaultGroups() As System.Collections.IList

		Protected MustOverride Function SelectNextRow() As System.Collections.IList

        ''' <summary>
        ''' Called from LoadInterface once the base load has finished.
        ''' </summary>
        Protected MustOverride Sub SelectPreviousRow()

		''' <summary>
		''' This handler and OnGroupAdded are attached to the grid only in InitView, so grid events
		''' before that point do not reach them.
		''' </summary>
		Protected MustOverride Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)

		Protected MustOverride Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)

        ''' <summary>
        ''' ltotal1 and ltotal6 are bold. Only ltotal1 and ltotal5 get fixed text here, and the
        ''' other labels start empty.
        ''' </summary>
        Friend WithEvents ltotal1 As System.Windows.Forms.Label
        Friend WithEvents ltotal2 As System.Windows.Forms.Label
        Friend WithEvents ltotal3 As System.Windows.Forms.Label
        Friend WithEvents ltotal4 As System.Windows.Forms.Label
        Friend WithEvents ltotal5 As System.Windows.Forms.Label
        Friend WithEvents ltotal6 As System.Windows.Forms.Label
        Private mblnWithinInitView As Boolean = True

		Public Sub New()
			' The implicit base constructor runs before this line, so the base members used here,
			' such as pnlBodyBottom, are set before the labels are configured.
			Me.InitializeComponent_BaseRegistryContentView()
        End Sub

#Region "Designer"

        Private Sub InitializeComponent_BaseRegistryContentView()
            Me.ltotal1 = New System.Windows.Forms.Label()
            Me.ltotal2 = New System.Windows.Forms.Label()
            Me.ltotal3 = New System.Windows.Forms.Label()
            Me.ltotal4 = New System.Windows.Forms.Label()
            Me.ltotal5 = New System.Windows.Forms.Label()
            Me.ltotal6 = New System.Windows.Forms.Label()

            Me.pnlBodyBottom.Visible = True

            Me.ltotal1.Name = "ltotal1"
            Me.ltotal1.Dock = DockStyle.Left
            Me.ltotal1.AutoSize = True
            Me.ltotal1.Font = New System.Drawing.Font("Segoe UI", 13.25!, System.Drawing.FontStyle.Bold)
            Me.ltotal1.TextAlign = ContentAlignment.BottomLeft
            Me.ltotal1.Text = "Итого: "

            Me.ltotal2.Name = "ltotal1"
            Me.ltotal2.Dock = DockStyle.Left
            Me.ltotal2.AutoSize = True
            Me.ltotal2.Font = New System.Drawing.Font("Segoe UI", 13.25!)
            Me.ltotal2.TextAlign = ContentAlignment.BottomLeft

            Me.ltotal3.Name = "ltotal1"
            Me.ltotal3.Dock = DockStyle.Left
            Me.ltotal3.AutoSize = True
            Me.ltotal3.Font = New System.Drawing.Font("Segoe UI", 13.25!)
            Me.ltotal3.TextAlign = ContentAlignment.BottomLeft

            Me.ltotal4.Name = "ltotal1"
            Me.ltotal4.Dock = DockStyle.Left
            Me.ltotal4.AutoSize = True
            Me.ltotal4.Font = New System.Drawing.Font("Segoe UI", 13.25!)
            Me.ltotal4.TextAlign = ContentAlignment.BottomLeft

            Me.ltotal5.Name = "ltotal5"
            Me.ltotal5.Dock = DockStyle.Left
            Me.ltotal5.AutoSize = True
            Me.ltotal5.Font = New System.Drawing.Font("Segoe UI", 13.25!)
            Me.ltotal5.TextAlign = ContentAlignment.BottomLeft
            Me.ltotal5.Text = "="

            Me.ltotal6.Name = "ltotal6"
            Me.ltotal6.Dock = DockStyle.Left
            Me.ltotal6.AutoSize = True
            Me.ltotal6.Font = New System.Drawing.Font("Segoe UI", 13.25!, System.Drawing.FontStyle.Bold)
            Me.ltotal6.TextAlign = ContentAlignment.BottomLeft

            Me.Name = "BaseRegistryContentView"
        End Sub

#End Region

        Protected Overrides Sub InitView()
            MyBase.InitView()
			' These lines run after MyBase.InitView, and each call to InitView adds one more
			' subscription to each event.
			AddHandler Me.ContentViewGrid.Grid.AddingDataRow, New Xceed.Grid.AddingDataRowEventHandler(AddressOf Me.OnAddingDataRow)
			AddHandler Me.ContentViewGrid.Grid.GroupAdded, New Xceed.Grid.GroupAddedEventHandler(AddressOf Me.OnGroupAdded)
		End Sub

		Public Overrides Property Controller() As GALRIRIX.Common.UI.Base.IController
			Get
                ' The getter ignores the setter's value and always returns the shared accounting
                ' controller.
                Return AccountingSectionHost.AccountingControllerInstance
            End Get
			Set(ByVal value As GALRIRIX.Common.UI.Base.IController)
				MyBase.Controller = value
			End Set
		End Property

		Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
			Get
				Return Me.GetDefaultGroups()
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
			Get
				' Subclasses supply the default columns through their SelectNextRow override.
				Return Me.SelectNextRow()
			End Get
		End Property

#Region "Data Methods :: LoadInterface"

		Public Overrides Sub LoadInterface(ByVal refresh As Boolean)
			MyBase.LoadInterface(refresh)
            ' This runs after the base load on every call, whether or not refresh is set.
            Me.SelectPreviousRow()
        End Sub

#End Region

		''' <summary>
		''' Each lookup must give exactly one row before the next step runs, so zero or several
		''' matches at any step end the method without showing anything.
		''' </summary>
		Public Sub PromptPledgeAccount()
			' Nothing happens unless a debtor is selected.
			If (Not Me.GARTAROState.DebtorID = Nothing) AndAlso (Not Me.GARTAROState.DebtorID = Guid.Empty) Then
				Dim contacts As ContactDS = BO.ContactBO.FindContactByString("НЕИЗВЕСТНЫЙ БАНК", False)
				Dim contact As ContactDS.ContactRow = Nothing
				' The prompt appears only when exactly one contact matches. No match or several
				' matches skip it silently.
				If contacts.Contact.Count() = 1 Then
					contact = contacts.Contact(0)
				End If
				If contact IsNot Nothing Then
					' The lookup uses both the current debtor and the matched contact's id, so an
					' account registered under another contact is not found.
					Dim deptorAccount As DeptorAccountDS = BO.DeptorAccountBO.GetByDeptorIdAndAccountContactId(Me.GARTAROState.DebtorID, contact.contact_id)
					Dim account As DeptorAccountDS.DeptorAccountRow = Nothing
					' This also requires exactly one account for this debtor under that contact.
					If deptorAccount.DeptorAccount.Count() = 1 Then
						account = deptorAccount.DeptorAccount(0)
					End If
					If account IsNot Nothing Then
						' {0} is the contact's last name and {1} is its account number. Answering
						' No keeps the operations on that account.
						If System.Windows.Forms.MessageBox.Show(String.Format(Space(35) & "ВНИМАНИЕ!" & ControlChars.CrLf & ControlChars.CrLf & "Обнаружены движения денежных средств по Учетной группе Залоговый без указания банковского счета." & ControlChars.CrLf & ControlChars.CrLf & "Мы отнесли эти операции на банковский счет {0} р/с {1}" & ControlChars.CrLf & ControlChars.CrLf & "Указать верный счёт?" & ControlChars.CrLf, contact.lastname, account.account), "Добавление Залогового счета", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
							Dim bridge As DebtorAccountBridge = New DebtorAccountBridge()
							' The form receives the dataset already loaded above together with the
							' found account's deptor_id.
							Dim formAccount As FormDebtorAccount = New FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, bridge, deptorAccount, Me.GARTAROState.ManProcId, account.deptor_id, False)
							' The form opens preset to the found account so the user can correct
							' it.
							formAccount.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(account)
							' The dialog is modal and its result is not checked, so the method
							' returns the same way whether the user saves or cancels.
							formAccount.ShowDialog()
						End If
					End If
				End If
			End If
		End Sub
	End Class

	''' <summary>
	''' These are fixed string constants, so changing a value also changes the name that any code
	''' comparing against it must match.
	''' </summary>
	Public NotInheritable Class FormCommandNames
		Public Const AccountSummaryFiltersDialog As String = "OpenFormAccountSummaryFiltersDialog"
        Public Const ManagerAccountProps As String = "OpenManagerAccountProps"
        Public Const DebtorAccountProps As String = "OpenDebtorAccountProps"
		Public Const PledgeAccountProps As String = "OpenPledgeAccountProps"
		Public Const CashAccountProps As String = "OpenCashAccountProps"
		Public Const DepositAccountProps As String = "OpenDepositAccountProps"
		Public Const FirstGridRowHighlight As String = "HighlightFirstGridRow"
	End Class
End Namespace
