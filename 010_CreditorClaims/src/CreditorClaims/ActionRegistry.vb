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
        Return SectionController.PrintActionSet.Print
    End Function

    ''' <summary>
    ''' Prints the registry of the procedure manProcId (every queue, as of today) through 004's
    ''' RegistryGenerator into the procedure's documents and opens it; gives the document's id in
    ''' the archive (Guid.Empty when none was made).
    ''' </summary>
    Public Shared Function PrintRegistry(ByVal manProcId As Guid) As Guid
        Dim procedure = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        Dim documentId = GALRIRIX.GARTARO.Reports.RegistryGenerator.RegistryDocumentID
        Dim generator As New GALRIRIX.GARTARO.Reports.RegistryGenerator(documentId, manProcId, procedure.manager_id, procedure.deptor_id, procedure.procedure_id,
            {Date.Today}, GALRIRIX.GARTARO.Reports.RegistryGenerator.CreditorRegistryFormat.New, GALRIRIX.GARTARO.Reports.RegistryGenerator.CreditorRegistryOption.All, Nothing,
            GALRIRIX.GARTARO.Reports.RegistryGenerator.Queue1 Or GALRIRIX.GARTARO.Reports.RegistryGenerator.Queue2 Or GALRIRIX.GARTARO.Reports.RegistryGenerator.Queue3 Or
            GALRIRIX.GARTARO.Reports.RegistryGenerator.Queue4 Or GALRIRIX.GARTARO.Reports.RegistryGenerator.QueueB, Date.Today)
        generator.PrepareParameters(documentId)
        Dim parameters As New GALRIRIX.GARTARO.Data.InternalDS()
        parameters.Merge(generator.Params)
        Dim author = If(GartaroState.CurrentUser Is Nothing, Guid.Empty, GartaroState.CurrentUser.Id)
        Dim archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(Guid.Empty, documentId, generator, Date.Today, parameters.Props, False, author, "", False, "")
        If archiveId <> Guid.Empty Then GALRIRIX.GARTARO.Reports.BO.GenerationBO.OpenDocument(archiveId)
        Return archiveId
    End Function

End Class
End Namespace
