' Serves the bank-statement import with three dialogs: a creditor claim and a creditor contact,
' both opened modally in read-only mode, and a contact lookup that returns the chosen contact's
' id.
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Data.CS.ImportBankStatement.Model

Namespace CreditorClaims
Public Class BankStatementBridge
  Implements IBankStatementBridge

  ''' <summary>
  ''' Owner may be Nothing. The form opens read-only and modal.
  ''' </summary>
  Public Sub OpenCurrentClaimFormReadOnly(ProcedureID As Guid, claimId As Guid, Optional Owner As Form = Nothing) Implements IBankStatementBridge.OpenCurrentClaimFormReadOnly
    Dim frm = New CreditorClaimForm3(ProcedureID, claimId, True)

    ' ShowDialog blocks until the user closes the form, so this sub returns only after the claim
    ' dialog is dismissed.
    frm.ShowDialog(Owner)
  End Sub

  Public Sub OpenContactFormReadOnly(ContactID As Guid, Optional Owner As Form = Nothing) Implements IBankStatementBridge.OpenContactFormReadOnly
    Dim frm = New CreditorContactDialog(ContactID, True)
    frm.ShowDialog(Owner)
  End Sub

  Public Function OpenContactForm() As Guid Implements IBankStatementBridge.OpenContactForm
    ' The lookup has a Russian title, is filtered to contacts and their children, and is shown as
    ' a combo-style lookup.
    Dim tmpLookup = New GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup.FormLookup(New GALRIRIX.GARTARO.UIBase.Lookup.LookupSettings("Выбор контрагента", {GALRIRIX.GARTARO.UIBase.Lookup.LSuiteFilters.ContactsAndChildren}, GALRIRIX.GARTARO.UIBase.Lookup.TypeLookup.Combo))
    ' Returns Guid.Empty when the lookup is cancelled or nothing is selected.
    If tmpLookup.ShowDialog() = DialogResult.OK AndAlso tmpLookup.MyState.SelectItem IsNot Nothing Then
      Return CType(tmpLookup.MyState.SelectItem("contact_id"), Guid)
    Else
      Return Guid.Empty
    End If
  End Function
End Class
End Namespace
