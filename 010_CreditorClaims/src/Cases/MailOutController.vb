Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail

Namespace Cases
''' <summary>
''' The outgoing mail section: a letter opens in DictionaryMeasureDialog, deletion removes the selected letters,
''' "Клонировать" opens a new letter filled from the selected one (the dialog's isRegistry mode), "Реестр писем" makes
''' a postal registry of the selected letters and opens its card, "Зарегистрировать ответ" opens a new incoming letter
''' answering the selected one, "Пометить как возврат" marks the selected letters returned, "Печать" prints the journal,
''' "Печать описи вложений ф.107" prints the inventory of the selected letters, "Экспорт в MS Excel" exports the list.
''' </summary>
Public Class MailOutController
    Inherits CreditorClaims.MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        MailOutControllerInstance = Me
    End Sub

    Public Shared Property MailOutControllerInstance As MailOutController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOutControllerInstance = New MailOutController(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {FirstAction, MailActions.DeleteAction, MailActions.CopyAction, MailActions.MailRegistryAction, MailActions.ResponseAction, MailActions.ExportExcelAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {MailActions.ShowProps, MailActions.DeleteAction, MailActions.CopyAction, MailActions.ReturnAction, MailActions.PrintInventoryAction}
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case "CopyMail", "ResponseToMailOut"
                Return GARTAROState.IsProcedureSelected AndAlso GARTAROState.IsSingle
            Case "CreateMailRegistry", "IsReturn", "PrintInventory"
                Return GARTAROState.IsProcedureSelected AndAlso GARTAROState.IsHasSelection
            Case "ExportExcel"
                Return GARTAROState.IsProcedureSelected
        End Select
        Return MyBase.EnabledCommand(command)
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case "CopyMail", "CreateMailRegistry", "ResponseToMailOut", "IsReturn", "PrintInventory", "ExportExcel"
                If Not EnabledCommand(command) Then Return
                Try
                    Select Case command
                        Case "CopyMail"
                            ShowDialogAndRefresh(New MailIn.DictionaryMeasureDialog(GARTAROState.ManProcId, CType(GARTAROState.CurrentRow("mail_id"), Guid), CreditorClaims.GartaroState.CurrentUser.Id, Nothing, True, False))
                        Case "CreateMailRegistry"
                            CreateMailRegistry()
                        Case "ResponseToMailOut"
                            ShowDialogAndRefresh(New MailIn.MailInPropsForm(GARTAROState.ManProcId, Guid.Empty, CreditorClaims.GartaroState.CurrentUser.Id, CType(GARTAROState.CurrentRow("mail_id"), Guid), False))
                        Case "IsReturn"
                            Dim mail As New MailOutDS()
                            For Each letter In GARTAROState.SelectedRows.OfType(Of MailOutDS.MailOutRow)()
                                mail.MailOut.ImportRow(letter)
                            Next
                            For Each letter As MailOutDS.MailOutRow In mail.MailOut
                                letter.is_return = True
                            Next
                            MailOutBO.Update(mail, Nothing)
                            DoCommand("Refresh")
                        Case "PrintInventory"
                            PrintInventory(GARTAROState.ManProcId, GARTAROState.SelectedRows.OfType(Of MailOutDS.MailOutRow)())
                        Case "ExportExcel"
                            CreditorClaims.WinFormsHelpers.ExportGridReport(GARTAROState.GridContentView.ContentViewGrid.Grid)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                End Try
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub

    Private Sub ShowDialogAndRefresh(ByVal dialog As Form)
        Using dialog
            dialog.ShowDialog(GARTAROState.MainForm)
        End Using
        DoCommand("Refresh")
    End Sub

    Protected Overrides Function CreatePropsDialog(ByVal mailId As Guid) As Form
        Return New MailIn.DictionaryMeasureDialog(GARTAROState.ManProcId, mailId, CreditorClaims.GartaroState.CurrentUser.Id, Nothing, False, False)
    End Function

    ''' <summary>Deletes the letter; the postal registry it was in keeps the count of the letters left in it.</summary>
    Protected Overrides Sub DeleteRecord(ByVal mailId As Guid)
        Dim letters = MailOutBO.GetById(mailId).MailOut
        MailOutBO.Delete(mailId)
        If letters.Count = 0 OrElse letters(0).Ismail_registry_idNull() Then Return
        Dim registries = MailRegistryBO.GetById(letters(0).manproc_id, letters(0).mail_registry_id)
        If registries.MailRegistry.Count = 0 Then Return
        registries.MailRegistry(0)("mail_count") = MailOutBO.GetMailByMailRegistryID(letters(0).manproc_id, letters(0).mail_registry_id).MailOut.Count
        MailRegistryBO.Update(registries)
    End Sub

    Protected Overrides Sub DoPrint()
        GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintMailOutList(GARTAROState.SelectedRows)
    End Sub

    ''' <summary>
    ''' The inventory of enclosures (form 107) of each letter, printed through the postal forms' manager (its templates
    ''' among the program's, else its own form): the letter's document with its declared value, sent by the procedure's
    ''' manager to the letter's addressee.
    ''' </summary>
    Public Shared Sub PrintInventory(ByVal manProcId As Guid, ByVal letters As IEnumerable(Of MailOutDS.MailOutRow))
        Dim managerTitle = String.Empty
        Dim managers = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(manProcId, Nothing).ManagerProcedure(0).manager_id, Nothing)
        If managers.Manager.Count > 0 Then managerTitle = Trim(managers.Manager(0).lastname & " " & managers.Manager(0).firstname & " " & managers.Manager(0).middlename)
        Dim inventories As New List(Of GALRIRIX.PostRegisters.IInventory)
        For Each letter In letters
            Dim inventory As New GALRIRIX.PostRegisters.Mock.Inventory() With {
                .NameContainer = "Ценное письмо",
                .ToName = If(letter.IssenderNull(), String.Empty, letter.sender),
                .ToAddress = If(letter.Issender_addressNull(), String.Empty, letter.sender_address)}
            inventory.SenderList.Add(managerTitle)
            inventory.Items.Add(New GALRIRIX.PostRegisters.Mock.InventoryItem(inventory) With {
                .Number = "1",
                .Subject = If(letter.Isdocument_nameNull(), String.Empty, letter.document_name),
                .Count = 1,
                .DeclaredValue = If(letter.Isdeclared_amountNull(), 0, CSng(letter.declared_amount))})
            inventories.Add(inventory)
        Next
        Dim forms As New GALRIRIX.PostRegisters.FormsManager()
        forms.LoadData(Settings.Instance.AXsltTemplateRoot)
        forms.PrintInventory(inventories.ToArray(), New ArrayList(), False)
    End Sub

    ''' <summary>
    ''' The selected letters that are in no registry yet become a new postal registry, whose card opens;
    ''' the registry cancelled in its card goes again and its letters are free once more.
    ''' </summary>
    Private Sub CreateMailRegistry()
        Dim manProcId = GARTAROState.ManProcId
        Dim registry = MakeMailRegistry(manProcId, GARTAROState.SelectedRows.OfType(Of MailOutDS.MailOutRow)())
        If registry Is Nothing Then
            Alert.Warning(GARTAROState.MainForm, "Выбранные письма уже включены в почтовый реестр.")
            Return
        End If
        Using card As New MailIn.MailRegistryPropsForm(manProcId, Guid.Empty, registry, True)
            If card.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then
                Dim letters = MailOutBO.GetMailByMailRegistryID(manProcId, registry.registry_id)
                For Each letter As MailOutDS.MailOutRow In letters.MailOut
                    letter.Setmail_registry_idNull()
                Next
                MailOutBO.Update(letters, Nothing)
                Dim registries = MailRegistryBO.GetById(manProcId, registry.registry_id)
                registries.MailRegistry(0).Delete()
                MailRegistryBO.Update(registries)
            End If
        End Using
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Stores a new postal registry of the letters that are in none yet (their mail_registry_id names it), numbered
    ''' on from the procedure's registries with a number none of them has, sent today, with the envelope, payment and post office last chosen.
    ''' Nothing when every letter is in a registry already.
    ''' </summary>
    Public Shared Function MakeMailRegistry(ByVal manProcId As Guid, ByVal letters As IEnumerable(Of MailOutDS.MailOutRow)) As MailRegistryDS.MailRegistryRow
        Dim free = letters.Where(Function(letter) letter.Ismail_registry_idNull() OrElse letter.mail_registry_id = Guid.Empty).ToList()
        If free.Count = 0 Then Return Nothing
        Dim registries As New MailRegistryDS()
        Dim registry = registries.MailRegistry.NewMailRegistryRow()
        registry.registry_id = Guid.NewGuid()
        registry.manproc_id = manProcId
        ' The count plus one, or the next number that no registry has (a registry deleted leaves its number's gap).
        Dim numbers = MailRegistryBO.GetByFilter(manProcId, String.Empty, Nothing).MailRegistry.Select(Function(r) r("registry_number").ToString()).ToList()
        Dim number = numbers.Count + 1
        While numbers.Contains(number.ToString())
            number += 1
        End While
        registry.registry_number = number.ToString()
        registry.registry_name = "Реестр писем"
        registry.send_date = Date.Today
        registry.notes = String.Empty
        registry("mail_count") = free.Count
        registry.type_notification = "without_notice"
        registry.type_payment = Settings.Instance.AMailRegistryTypePayment
        registry.type_envelope = Settings.Instance.AMailRegistryTypeEnvelope
        registry.postoffice_address = Settings.Instance.AMailRegistryShippingPoint
        registry.no_return = 0
        registry.russian_post_id = String.Empty
        registry.russian_post_batch_name = String.Empty
        registry.russian_post_batch_amount = 0
        registries.MailRegistry.AddMailRegistryRow(registry)
        Dim mail As New MailOutDS()
        For Each letter In free
            mail.MailOut.ImportRow(letter)
        Next
        For Each letter As MailOutDS.MailOutRow In mail.MailOut
            letter.mail_registry_id = registry.registry_id
        Next
        Dim tran = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            MailRegistryBO.UpdateAll(registries, tran)
            MailOutBO.UpdateAll(mail, tran)
            tran.Commit()
        Catch
            tran.Rollback()
            Throw
        End Try
        Return registry
    End Function
End Class
End Namespace
