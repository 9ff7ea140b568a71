' Holds the references for some of the debtor properties dialog's controls, as one part of the
' partial form class; the designer code builds the instances. Because each field is Friend
' WithEvents, any part of the class can bind handlers to it with Handles clauses, and assigning a
' new control to a field moves those handlers to it.
Namespace CreditorClaims
' The controls InitializeComponent (DebtorPropertiesForm.InitializeComponent.Designer.vb) makes that the form's other
' declarations don't name.
Partial Class DebtorPropertiesForm
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblMName As System.Windows.Forms.Label
    Friend WithEvents label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    ''' <summary>
    ''' The date picker comes from the shared common library, not from Windows Forms, so its events
    ''' and properties are defined there.
    ''' </summary>
    Friend WithEvents DatePicker1 As GALRIRIX.GARTARO.Common.DatePicker
    ''' <summary>
    ''' A column header shows only after it is added to a ListView's Columns collection.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
End Class
End Namespace
