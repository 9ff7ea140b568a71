' User control for the price and reason recorded when an item is owned by a mortgagee. LoadFromRow
' fills both boxes from a data row. Any visibility, text or enablement change keeps the reason box
' enabled in step with the price box, puts a zero amount into a blank price and raises
' ContentChanged. ValidateInput checks the price only while it is enabled.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class MortgageeItemEditor


    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Public Event ContentChanged As EventHandler

    Public Property PriceOwned As String
        Get
            Return txtPriceOwned.Text
        End Get
        Set(value As String)
            txtPriceOwned.Text = value
        End Set
    End Property

    Public Property ReasonOwned As String
        Get
            Return txtReasonOwned.Text
        End Get
        Set(value As String)
            txtReasonOwned.Text = value
        End Set
    End Property

    Public Property OwnedByMortgagee As Boolean
        Get
            ' Reports False whenever the control is hidden, even if the setter was given True.
            Return txtPriceOwned.Enabled AndAlso Me.Visible
        End Get
        Set(value As Boolean)
            txtPriceOwned.Enabled = value
        End Set
    End Property


    Public Sub LoadFromRow(row As GALRIRIX.GARTARO.Data.ItemListDS.ItemListRow)
        txtPriceOwned.Text = DBCommon.StringDBValue(row, "owned_by_price", DBCommon.DBTypeEnum.Money)
        txtReasonOwned.Text = DBCommon.StringDBValue(row, "owned_by_reason", DBCommon.DBTypeEnum.Text)
    End Sub

    Private Sub Enabled_Changed(sender As Object, e As EventArgs) Handles Me.VisibleChanged, txtPriceOwned.TextChanged, txtPriceOwned.EnabledChanged, txtReasonOwned.TextChanged
        Me.txtReasonOwned.Enabled = Me.txtPriceOwned.Enabled

        ' Writing the zero amount re-enters this handler through TextChanged, and that second pass
        ' finds text present and goes no further.
        If (Me.txtPriceOwned.Text.Trim = "") Then
            Me.txtPriceOwned.Text = Util.FormatCurrency(0.0)
        End If

        RaiseEvent ContentChanged(Me, EventArgs.Empty)

    End Sub

    Public Sub ValidateInput(validator As GALRIRIX.GARTARO.Common.Validation.ValidationContext)
        ' Compares with the literal "0,00", so a zero written with other separators still meets
        ' the 0.01 minimum check.
        If txtPriceOwned.Enabled AndAlso (txtPriceOwned.Text <> "0,00") Then
            validator.ValidateCurrency(txtPriceOwned, 0.01, Double.MaxValue)
        End If
    End Sub


    Private Sub ClickItemOwnedByMortgagee(sender As Object, e As EventArgs) Handles txtPriceOwned.Click
        Me.txtPriceOwned.SelectAll()
    End Sub
End Class
End Namespace
