Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

' The register of current claims (queues 11 to 15) through the card CreditorClaimController opens
' for each of its claims (CreditorClaimForm3), on the procedure of the sections' tests.
Partial Public Class SectionPrintJobTests

    ' Two current claims of different queues added through the card CreditorClaimController opens
    ' for them ("NewClaim1", "NewClaim2"): OK is refused while no creditor is chosen; the creditor is
    ' chosen through «Выбрать…» and the lookup, and the typed date, sum and reason leave no error in
    ' the tooltips. The register's list shows each under its queue. The first is reopened as
    ' ShowClaimProps opens it (the list's grid view can't be built under Mono: its search panel is
    ' WPF) and its sum changed; reopened, a part is paid through its history («Погашение текущего
    ' требования»); reopened once more, its history and the list show the paid sum and the rest.
    <Fact>
    Public Sub CurrentClaimsAreAddedReopenedAndPaidThroughTheCard()
        LookupFiltersSetup.Init()
        Dim controller = RegistryJobTests.Joined(Of CreditorClaimController)(_view)
        ' The list's state, joined to the controller as the list's view joins it (InitView).
        Dim list As New RegistryClaimCurViewState(New RegistryJobTests.MainView())
        controller.ClaimList = list
        list.InitFilters()
        Dim messages As New List(Of String)
        For Each claim In {({"NewClaim1", "ООО Поставщик " & _mark, "1500"}), ({"NewClaim2", "ООО Подрядчик " & _mark, "800"})}
            Dim creditor = claim(1)
            LookupImportJobTests.NewContact(creditor, DBCommon.ContactType.Legal)
            CardJob(Sub() controller.DoCommand(claim(0)),
                    Sub(card)
                        card.mtbClaimDate.Text = "10.02.2024"
                        card.txtClaimSum.Text = claim(2)
                        card.txtClaim.Text = "Договор подряда"
                        card.btnOK.PerformClick()
                        Assert.True(card.Visible AndAlso Not card.btnOK.Enabled)
                        CardJobTests.Choose(card.linkCreditor, creditor, creditor, "Все контрагенты")
                        Assert.Equal(creditor, card.linkCreditor.txtText.Text)
                        Assert.Equal({"", "", ""}, {card.mtbClaimDate, card.txtClaimSum, card.linkCreditor.txtText}.Select(Function(c) card.tipValidation.GetToolTip(c)))
                        card.btnOK.PerformClick()
                    End Sub, messages)
        Next
        Dim shown = Function() list.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().OrderBy(Function(r) r._queue).Select(Function(r) String.Format("{0}|{1}|{2:0}|{3:0}|{4:0}", r._queueString, r._name, r.claim_sum, r._sum_paid, r._sum_rest)).ToList()
        Assert.Equal({"1-я очередь текущих платежей|ООО Поставщик " & _mark & "|1500|0|1500", "2-я очередь текущих платежей|ООО Подрядчик " & _mark & "|800|0|800"}, shown())

        Dim first = list.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Single(Function(r) r._queue = 11)
        Dim reopen = Sub(act As Action(Of CreditorClaimForm3)) CardJob(Sub()
                                                                          Using card As New CreditorClaimForm3(first.claim_id, _manProcId, False, "", False, Nothing)
                                                                              card.ShowDialog()
                                                                          End Using
                                                                      End Sub, act, messages)
        reopen(Sub(card)
                   card.txtClaimSum.Text = "2000"
                   card.btnOK.PerformClick()
               End Sub)
        reopen(Sub(card)
                   LookupImportJobTests.WhenShown(Of Form)(
                       Sub(dialog)
                           Dim boxes = dialog.Controls(0).Controls
                           boxes.OfType(Of MaskedTextBox)().Single().Text = "20.03.2024"
                           boxes.OfType(Of TextBox)().Single().Text = "500"
                           dialog.AcceptButton.PerformClick()
                       End Sub, "Погашение текущего требования")
                   GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(card.ctlToolBar, {New ToolBarButtonClickEventArgs(card.btnAdd)})
                   LookupImportJobTests.CheckDialogFault()
                   card.btnOK.PerformClick()
               End Sub)
        reopen(Sub(card)
                   Assert.Equal({500D, 1500D}, {"paidSumCol", "restSumCol"}.Select(Function(c) CDec(card.dgvHist.Rows.Cast(Of DataGridViewRow)().Single().Cells(c).Value)))
                   Assert.Equal({"500,00", "1 500,00"}, {card.lblPaidSum.Text, card.lblRestSum.Text}.Select(Function(t) t.Replace(ChrW(160), " ")))
                   card.btnOK.PerformClick()
               End Sub)
        Assert.Equal("1-я очередь текущих платежей|ООО Поставщик " & _mark & "|2000|500|1500", shown()(0))
        ' The controller's refresh after each new claim reads the main window's grid section, which
        ' shows an error here (that section holds WPF); no other message is shown.
        Assert.All(messages, Sub(m) Assert.Contains("WindowsFormsIntegration", m))
    End Sub

    ' The card the job opens, acted on once shown; each message box it shows is noted and closes it.
    Private Shared Sub CardJob(ByVal open As System.Action, ByVal act As Action(Of CreditorClaimForm3), ByVal messages As List(Of String))
        LookupImportJobTests.WhenShown(act)
        CardJobTests.AsLoggedIn(Sub() ProcedureJobTests.ClosingWindows(open, Sub(f) messages.Add(f.Text & ":" & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))),
                                                                        Function() Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "MessageBoxForm")))
        LookupImportJobTests.CheckDialogFault()
    End Sub

End Class
