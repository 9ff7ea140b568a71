Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Domain.Procedures

' Jobs that read columns a row the program makes leaves empty (a company's short name, a
' procedure's biddings and court act, a postal registry's notes, a building's address), and the
' manager's mobile left empty, which the EFRSB meeting message tells from a landline by NULL
' (on the manager, user and procedure type that NullDefaultJobTests makes).
Partial Public Class NullDefaultJobTests

    ' The parameters of the EFRSB message the robot's window opens with (then closed).
    Private Shared Function Posted(ByVal post As System.Action) As GALRIRIX.EfirLib.ActionParams
        post()
        Dim form = Application.OpenForms.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
        form.Close()
        Return form.Controller.ParamsVault
    End Function

    ' The EFRSB messages of a registered procedure: the trade message (the service menu's "Сообщение
    ' о торгах") of a procedure without biddings opens; the meeting's message (the meetings' page)
    ' of a manager whose card holds a landline and no mobile gives the landline to call.
    <Fact>
    Public Sub EfrsbMessagesOfARegisteredProcedure()
        ' What the manager's card requires before it saves; his phones are left empty.
        DataAccess.Execute("UPDATE Manager SET inn = '690100000047', a_index = '170100', a_city = 'г. Тверь', h_index = '170100', memberof = 'СРО АУ', " &
                           "member_no = '12', efir_regnum = '345', sro_address = 'г. Москва' WHERE manager_id = @p0", Nothing, _managerId)
        Dim info = Register("ООО Торги " & _mark)
        Assert.Empty(SaveDebtorCard(info.ManProcId, Sub(card) card.txtINN.Text = "6901000007"))
        Dim trade = Posted(Sub() Efir.PostTradeMessage(_managerId, _procedureId, info.Debtor.Id, GAppContext.Instance.MainForm, ""))
        Assert.Equal("Сообщение о проведении торгов", trade.GetDataByParamName("MessageType"))

        CardJobTests.AsLoggedIn(Sub()
                                    Using card As New ManagerEditForm(_managerId, False)
                                        card.Show()
                                        card.tbPhone.Text = "8 (4822) 11-22-33"
                                        ProcedureJobTests.ClosingWindows(Sub() card.btnOk.PerformClick())
                                        Assert.Equal(DialogResult.OK, card.DialogResult)
                                    End Using
                                End Sub)
        Dim controller = MeetingsSection(info)
        controller.GetCurrentAssemblyJson()
        Dim id = Guid.NewGuid()
        controller.CreateNewAssembly("{""idСобрания"":""" & id.ToString() & """,""видСобрания"":""очное"",""датаСобрания"":""2025-03-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""}," &
                   """адресОзнакомленияСМатериалами"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""},""вопросы"":{""основныеВопросы"":[]}}")
        Dim meeting = Posted(Sub() Efir.AssemblyMessage(New AssemblyAdapter(id), _managerId, _procedureId, info.Debtor.Id, GAppContext.Instance.MainForm, Nothing))
        Assert.EndsWith("по телефону: 8 (4822) 11-22-33. ", meeting.GetDataByParamName("Annotation"))
    End Sub

    ' The notice of the meeting (the meetings' page's members chosen for notices) names a company
    ' creditor typed into the claim card without a short name by its name.
    <Fact>
    Public Sub MeetingNoticeNamesACompanyWithoutShortName()
        Dim info = Register("ООО Уведомление " & _mark)
        Dim contactId = TypedCompanyCreditor(info.ManProcId, "ООО Кредитор " & _mark)
        Dim controller = MeetingsSection(info)
        Dim participants = controller.BuildMeetingParticipants("[{""Id"":""" & contactId.ToString() & """,""TypeName"":""кредитор""}]")
        Assert.Equal({"ООО Кредитор " & _mark}, participants.Select(Function(p) p.наименованиеКредитора))
    End Sub

    ' A postal registry made of an outgoing letter ("Реестр писем") and saved in its card with its
    ' notes left empty opens again in its card.
    <Fact>
    Public Sub PostalRegistrySavedWithEmptyNotesOpensAgain()
        Dim info = Register("ООО Почта " & _mark)
        Dim letters As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(letters)
        letter.manproc_id = info.ManProcId
        letter.mail_number = "1"
        letter.sender = "ФНС России"
        letter.send_date = Date.Today
        letters.MailOut.AddMailOutRow(letter)
        MailOutBO.Create(letters)
        Dim registry = Cases.MailOutController.MakeMailRegistry(info.ManProcId, MailOutBO.GetByManProcId(info.ManProcId).MailOut)
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU") ' the card's dates, as a Russian Windows writes them
        Try
            Using card As New MailIn.MailRegistryPropsForm(info.ManProcId, Guid.Empty, registry, True)
                ProcedureJobTests.ClosingWindows(Sub() card.Show())
                ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnOk", True).Single(), Button).PerformClick())
            End Using
            Using card As New MailIn.MailRegistryPropsForm(info.ManProcId, registry.registry_id, Guid.Empty, False, False)
                Dim shown As New List(Of String)
                ProcedureJobTests.ClosingWindows(Sub() card.Show(), Sub(f) shown.Add(AdminJobTests.Shown(f)))
                Assert.Equal({"1"}, shown.Concat({card.Controls.Find("txtRegistryNumber", True).Single().Text}))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.True(MailRegistryBO.GetById(info.ManProcId, registry.registry_id).MailRegistry.Single().IsnotesNull())
    End Sub

    ' A typed-in registration (its court act's kind and its court's definition left empty): the
    ' clipboard import of the premises' claims offers its claim reason (its own prompt and dialog
    ' hold the WPF main window), and the registry of the claims (a company creditor's claim of the
    ' claim card) is printed.
    <Fact>
    Public Sub RegistriesOfATypedInRegistrationArePrinted()
        Dim info = Register("ООО Застройщик " & _mark)
        Dim view As New RegistryJobTests.MainView()
        Dim state As New GartaroState(view) With {.ProcedureID = _procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = _managerId
        RegistryJobTests.Joined(Of MainMenuController)(view)
        Dim reason = CStr(GetType(RegistryClipboardImporter).GetMethod("GetPodsudLiveBuildingCaption", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New RegistryClipboardImporter(), Nothing))
        Assert.Equal("Решение Арбитражным судом " & _mark & " по делу № А66-" & ("ООО Застройщик " & _mark).Length & "/2024", reason)
        TypedCompanyCreditor(info.ManProcId, "ООО Кредитор " & _mark)
        Assert.Contains("ООО Кредитор " & _mark, RegistryJobTests.Print(view))
    End Sub

End Class
