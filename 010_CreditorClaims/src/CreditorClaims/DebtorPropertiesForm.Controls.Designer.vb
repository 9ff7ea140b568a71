Namespace CreditorClaims
Partial Class DebtorPropertiesForm

    Inherits System.Windows.Forms.Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor

    Friend WithEvents SecurityLevelLabel As System.Windows.Forms.Label
    Friend WithEvents PhysicalTypeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ManagerMiddleNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ManagerMiddleNameLabel As System.Windows.Forms.Label
    Friend WithEvents ManagerLastNameBox As System.Windows.Forms.TextBox
    Friend WithEvents ManagerFirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents ManagerFirstNameBox As System.Windows.Forms.TextBox
    Friend WithEvents LegalTypeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LastNameLabel As System.Windows.Forms.Label
    Friend WithEvents MiddleNameLabel As System.Windows.Forms.Label
    Friend WithEvents FirstNameLabel As System.Windows.Forms.Label
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents PassportLink As GARTARO.Data.CS.PassportDocument.Controls.PassportLinkLabel
    Friend WithEvents ButtonsFlowPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PassportPanel As System.Windows.Forms.Panel
    Friend WithEvents CopyPassportToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PassportDataTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SearchAccountBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchAccountLabel As System.Windows.Forms.Label
    Friend WithEvents CopyPassportLink As System.Windows.Forms.LinkLabel
    Friend WithEvents ImportAccountsButton As System.Windows.Forms.Button

    'Обязательно для конструктора форм Windows Forms
    Private Components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Components Is Nothing) Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ValidationToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ChangeCategoryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents ButtonImageList As System.Windows.Forms.ImageList
    Friend WithEvents PackageSpousesWardsButton As System.Windows.Forms.Button
    Friend WithEvents ExtractFromEgrulButton As Button
    Friend WithEvents PreviousNamesToolTip As ToolTip
End Class
End Namespace
