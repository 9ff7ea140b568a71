Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The actions of the creditors' list of the registry (RegistryCreditorController): the creditor's
''' commands on the toolbar (Bsubmenu) and in the popup (msubmenu), a separator, and printing.
''' </summary>
Public NotInheritable Class ActionRegistry

    Public Shared ReadOnly Bsubmenu As Action = New ActionToolbar("CreditorMenu", "Кредитор", "TOpenInfo.png", ActionTypes.Menu,
                                                                  New Action() {RegistryCurController.ActionCatalog.CreditorPropsAction, RegistryCurController.ActionCatalog.CreditorCardAction, RegistryCurController.ActionCatalog.DelCreditorAction}) With {.IsVisibleText = True}

    Public Shared ReadOnly msubmenu As Action = New Action("CreditorMenu", "Кредитор", String.Empty, ActionTypes.Menu,
                                                           New Action() {RegistryCurController.ActionCatalog.CreditorPropsAction, RegistryCurController.ActionCatalog.CreditorCardAction, RegistryCurController.ActionCatalog.DelCreditorAction})

    Public Shared ReadOnly MenuSeparator As Action = New Action(String.Empty, String.Empty, String.Empty, ActionTypes.Separator)

    ''' <summary>The print of the registry; every kind of debtor (mode) prints it through the section's Print.</summary>
    Public Shared Function GetPreviewAction(ByVal mode As BuilderMode) As Action
        Return ControllerBase2.PrintActionSet.Print
    End Function

End Class
End Namespace
