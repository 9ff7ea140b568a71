Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DataBase
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports IDataObjectPresentation = GALRIRIX.GARTARO.Data.IDataObjectPresentation
Imports GALRIRIX.GARTARO.Common.Logger
Imports GALRIRIX.GARTARO.UIBase.Buttons
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.UIBase.Lookup

Namespace CreditorClaims
Partial Class TransactionEditForm : Inherits System.Windows.Forms.Form

End Class
End Namespace
