' A user control that edits an item's sale details (price, sale date, contract number) and links
' to the related account transactions. One of the two load methods fills the fields from a data
' row, and LoadFromItemRow also stores the item key and transaction set that the link handlers use
' later. Edits and visibility changes go through one handler that enables the dependent fields and
' raises ContentChanged. ValidateFields applies rules only while the price box is enabled.
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class ItemSoldControl
	Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		InitializeComponent()

		'This call is required by the Windows Form Designer.

		'Add any initialization after the InitializeComponent() call

		GoogleAnalytics.Instance.SendScreen(Me.Text)

	End Sub

#End Region

	''' <summary>
	''' Raised after every field edit, enabled-state change or visibility change; it can fire twice
	''' for one edit when an empty price is refilled.
	''' </summary>
	Public Event ContentChanged As EventHandler

	Public Property PriceSold() As String
		Get
			Return txtPriceSold.Text
		End Get
		Set(ByVal Value As String)
			txtPriceSold.Text = Value
		End Set
	End Property

	Public Property SoldContractNumber() As String
		Get
			Return txtSoldContractNumber.Text
		End Get
		Set(ByVal Value As String)
			txtSoldContractNumber.Text = Value
		End Set
	End Property

	Public Property SoldDate() As String
		Get
			Return mtbSoldDate.Text
		End Get
		Set(ByVal Value As String)
			mtbSoldDate.Text = Value
		End Set
	End Property

	''' <summary>
	''' Reads true only when the price box is enabled and the control itself is visible; setting it
	''' changes only the price box, and the handler below brings the other fields into line.
	''' </summary>
	Public Property ItemSold() As Boolean
		Get
			Return txtPriceSold.Enabled AndAlso Me.Visible
		End Get
		Set(ByVal Value As Boolean)
			txtPriceSold.Enabled = Value
		End Set
	End Property

	Private mItemKey As Guid = Guid.Empty
	Private mCreditorRegistry As AccountDS

	''' <summary>
	''' Hides or shows the related-record links by the number of transactions in CreditorRegistry;
	''' the link handlers later open rows 0 and 1 of that same set.
	''' </summary>
	Public Sub LoadFromItemRow(ByVal Item As ItemListDS.ItemListRow, ByVal CreditorRegistry As AccountDS)
		txtPriceSold.Enabled = DBCommon.BoolDBValue(Item, "item_sold")
		txtPriceSold.Text = DBCommon.StringDBValue(Item, "price_sold", DBCommon.DBTypeEnum.Currency)
		' The contract number is loaded only together with a date; otherwise both fields are
		' cleared.
		If Not Item.Isdate_soldNull() Then
			mtbSoldDate.Text = DBCommon.DateDBValue(Item, "date_sold").ToShortDateString
			txtSoldContractNumber.Text = DBCommon.StringDBValue(Item, "sold_contract_number", DBCommon.DBTypeEnum.Text)
		Else
			mtbSoldDate.Text = ""
			txtSoldContractNumber.Text = ""
		End If
		mItemKey = Item.manproc_id
		mCreditorRegistry = CreditorRegistry
		' With none, all links are hidden; with exactly one, only the income link is shown.
		If mCreditorRegistry.AccountTransaction.Count = 0 Then
			lblRelatedRecords.Visible = False
			lnkIncome.Visible = False
			lnkTransfer.Visible = False
		ElseIf mCreditorRegistry.AccountTransaction.Count = 1 Then
			lblRelatedRecords.Visible = False
			lnkIncome.Visible = True
			lnkIncome.Text = "Связанный доход"
			lnkTransfer.Visible = False
		Else
			lblRelatedRecords.Visible = True
			lnkIncome.Visible = True
			' With two or more rows, the transfer link is shown only when exactly two rows share
			' type 3 (checked first) or type 1; for example, three rows with types 3, 3 and 1 pick
			' the type-3 caption.
			If mCreditorRegistry.AccountTransaction.Where(Function(row) row.transaction_type = 3).Count = 2 Then
				lnkTransfer.Visible = True
				lnkTransfer.Text = "Перенос задатка"
			ElseIf mCreditorRegistry.AccountTransaction.Where(Function(row) row.transaction_type = 1).Count = 2 Then
				lnkTransfer.Visible = True
				lnkTransfer.Text = "Поступление задатка"
			Else
				lnkTransfer.Visible = False
			End If
		End If
	End Sub

	Public Sub LoadFromDebtorRow(ByVal Item As DeptorsDebtDS.DeptorsDebtRow)
		txtPriceSold.Enabled = DBCommon.BoolDBValue(Item, "item_sold")
		txtPriceSold.Text = DBCommon.StringDBValue(Item, "price_sold", DBCommon.DBTypeEnum.Currency)
		' Unlike LoadFromItemRow, a null date leaves the date and contract fields unchanged, and
		' the item key and registry are not set.
		If Not Item.Isdate_soldNull() Then
			mtbSoldDate.Text = DBCommon.DateDBValue(Item, "date_sold").ToShortDateString
			txtSoldContractNumber.Text = DBCommon.StringDBValue(Item, "sold_contract_number", DBCommon.DBTypeEnum.Text)
		End If
	End Sub

	Private Sub Item_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged, txtPriceSold.TextChanged, txtPriceSold.EnabledChanged, mtbSoldDate.TextChanged, txtSoldContractNumber.TextChanged
		txtSoldContractNumber.Enabled = txtPriceSold.Enabled
		mtbSoldDate.Enabled = txtPriceSold.Enabled
		dtpSoldDate.Enabled = txtPriceSold.Enabled
		' Writing a formatted zero re-enters this handler through TextChanged, but the text is no
		' longer blank, so the recursion stops after one level.
		If txtPriceSold.Text.Trim = "" Then
			txtPriceSold.Text = Util.FormatCurrency(0)
		End If
		RaiseEvent ContentChanged(Me, EventArgs.Empty)
	End Sub

	Public Sub ValidateFields(ByVal context As Validation.ValidationContext)
		If txtPriceSold.Enabled Then
			context.ValidateRequired(mtbSoldDate)
			context.ValidateDate(mtbSoldDate, False)
			context.ValidateRequired(txtSoldContractNumber, -1, False)
			' A sold item needs a price of at least 0.01; when not sold, all three fields are
			' forced valid so stale errors clear.
			context.ValidateCurrency(txtPriceSold, 0.01, Double.MaxValue)
		Else
			context.MarkValid(mtbSoldDate)
			context.MarkValid(txtSoldContractNumber)
			context.MarkValid(txtPriceSold)
		End If
	End Sub

	Private Sub mtbSoldDate_Enter(ByVal sender As System.Windows.Forms.MaskedTextBox, ByVal e As System.EventArgs) Handles mtbSoldDate.Enter, mtbSoldDate.Click
		' When the box holds only its literal mask characters, the caret is moved to the start
		' after the pending focus or click handling finishes, hence BeginInvoke.
		If sender.Text = "  .  ." Then
			Me.BeginInvoke(New MethodInvoker(Sub()
												 sender.Select(0, 0)
											 End Sub))
		End If
	End Sub

	Private Sub txtToBank_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceSold.Click
		txtPriceSold.SelectAll()
	End Sub

	Private Sub lnkIncome_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkIncome.LinkClicked
		' Opens the first stored transaction for the item key saved by LoadFromItemRow; the link
		' is visible only when that set has at least one row.
		Using form As TransactionEditForm = New TransactionEditForm(mItemKey, mCreditorRegistry.AccountTransaction.Item(0).transaction_id, mCreditorRegistry.AccountTransaction.Item(0).account_id, mCreditorRegistry.AccountTransaction.Item(0).transaction_type, False, False, False, False, Nothing, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
			form.ShowDialog()
		End Using
	End Sub

	Private Sub lnkTransfer_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTransfer.LinkClicked
		' Uses the second row, which exists whenever this link can be visible, since that needs at
		' least two rows.
		Using form As TransactionEditForm = New TransactionEditForm(mItemKey, mCreditorRegistry.AccountTransaction.Item(1).transaction_id, mCreditorRegistry.AccountTransaction.Item(1).account_id, mCreditorRegistry.AccountTransaction.Item(1).transaction_type, False, False, False, False, Nothing, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
			form.ShowDialog()
		End Using
	End Sub
End Class
End Namespace
