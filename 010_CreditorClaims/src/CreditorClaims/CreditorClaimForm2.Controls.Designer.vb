Namespace CreditorClaims
Partial Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblInfoAboutClaimPawn As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Номер As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Наименование As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Группа As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Стоимость As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Описание As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mtbClaimDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbReceiptDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbClaimDocumentDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbExcludeDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDateIn As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDateIncludeReason As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbSaveChangedDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblSaveChangedDate As System.Windows.Forms.Label
    Friend WithEvents dpSaveChangedDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents mnuSortInfoPopup As System.Windows.Forms.ContextMenu
End Class
End Namespace
