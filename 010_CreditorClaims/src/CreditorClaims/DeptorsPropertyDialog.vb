' Edits one debtor's property row in a fixed dialog. The constructor lays out seven labelled boxes
' with OK and Cancel, then fills them from the row. OK validates the boxes and, only if all pass,
' writes them back and sets DialogResult to OK, which closes a modally shown form. Cancel leaves
' the row untouched.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>A record of the debtor's property: number, name, who uses it, its market, residual and initial value, note. OK writes it into the row.</summary>
Public Class DeptorsPropertyDialog
    Inherits Form

    ''' <summary>
    ''' The caller's row: the constructor only reads it, and OnOkClick changes it in place.
    ''' </summary>
    Private ReadOnly _row As DeptorsPropertyDS.DeptorsPropertyRow
    Private ReadOnly NumberBox As New TextBox With {.Width = 80}
    Private ReadOnly NameBox As New TextBox With {.Width = 330}
    Private ReadOnly OwnerBox As New TextBox With {.Width = 330}
    Private ReadOnly EstimationBox As New TextBox With {.Width = 120}
    Private ReadOnly PermanentBox As New TextBox With {.Width = 120}
    Private ReadOnly BalanceBox As New TextBox With {.Width = 120}
    Private ReadOnly NoteBox As New TextBox With {.Width = 330, .Height = 60, .Multiline = True}

    Public Sub New(ByVal row As DeptorsPropertyDS.DeptorsPropertyRow)
        _row = row
        Text = "Имущество должника"
        DialogLayout.MakeFixedDialog(Me)
        Dim okButton As New Button With {.Text = "ОК"}
        DialogLayout.AddFieldsTable(Me, {Tuple.Create("Номер", CType(NumberBox, Control)), Tuple.Create("Имущество", CType(NameBox, Control)),
                           Tuple.Create("В пользовании", CType(OwnerBox, Control)), Tuple.Create("Рыночная стоимость", CType(EstimationBox, Control)),
                           Tuple.Create("Остаточная стоимость", CType(PermanentBox, Control)), Tuple.Create("Первоначальная стоимость", CType(BalanceBox, Control)),
                           Tuple.Create("Примечание", CType(NoteBox, Control))}, okButton)
        AddHandler okButton.Click, AddressOf OnOkClick
        NumberBox.Text = DBCommon.StringDBValue(row, "PropNumber")
        NameBox.Text = DBCommon.StringDBValue(row, "PropName")
        OwnerBox.Text = DBCommon.StringDBValue(row, "PropOwner")
        EstimationBox.Text = DBCommon.StringDBValue(row, "PropPriceEstimation")
        PermanentBox.Text = DBCommon.StringDBValue(row, "PropPricePermanent")
        BalanceBox.Text = DBCommon.StringDBValue(row, "PropPriceBalance")
        NoteBox.Text = DBCommon.StringDBValue(row, "PropNote")
    End Sub

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim context As New Validation.ValidationContext()
        context.StartValidation()
        context.ValidateRequired(NameBox)
        context.ValidateInteger(NumberBox)
        For Each box In {EstimationBox, PermanentBox, BalanceBox}
            ' The three prices must be numbers from 0 upward, so a negative price fails
            ' validation.
            context.ValidateDouble(box, 0, Double.MaxValue)
        Next
        ' If any box fails, nothing is written and the dialog stays open.
        If Not context.Validated Then Return
        _row.PropNumber = CInt(Val(NumberBox.Text))
        _row.PropName = NameBox.Text.Trim()
        _row.PropOwner = OwnerBox.Text.Trim()
        ' The note keeps its spacing and line breaks, while the name and owner are trimmed.
        _row.PropNote = NoteBox.Text
        For Each pair In {Tuple.Create("PropPriceEstimation", EstimationBox), Tuple.Create("PropPricePermanent", PermanentBox), Tuple.Create("PropPriceBalance", BalanceBox)}
            ' A blank price box stores DBNull, leaving the column empty instead of 0. CObj gives
            ' both branches the type Object, so If can return either DBNull or a Double. For
            ' example, "1500" stores 1500.0.
            _row(pair.Item1) = If(pair.Item2.Text.Trim() = String.Empty, CObj(DBNull.Value), CDbl(pair.Item2.Text.Trim()))
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
