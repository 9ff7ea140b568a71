Imports System.Reflection
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Model.Assembly

' The addresses the program reads back from the JSON its pages write, by names with capital
' Cyrillic letters (Mono's JavaScriptSerializer finds none of them): the manager's SRO address
' chosen in his card's address dialog, a meeting's address in its EFRSB message.
Public Class ManagerAddressJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private Const SroAddress As String = "123456, г. Москва, ул. Садовая, д. 1"
    ' The address dialog's page hands back its model (AddressForm.OKCloseForm) as it writes it.
    Private Const SroAddressJson As String = "{""индекс"":""123456"",""субъект"":{""text"":""г. Москва"",""id"":""77""},""район"":{""text"":"""",""id"":""""}," &
        """город"":{""text"":"""",""id"":""""},""улица"":{""text"":""ул. Садовая"",""id"":""""},""дом"":""1"",""корпус"":"""",""квартира"":""""," &
        """полныйАдрес"":""" & SroAddress & """}"

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _bankruptcy As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy)

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn, a_index, a_city, memberof, member_no, efir_regnum, sro_address, sro_address_json) " &
                           "VALUES (@p0, 'Адресов', 'Павел', 'Ильич', TRUE, '772200112206', '170100', 'г. Тверь', 'СРО АУ', '77', '12345', @p1, @p2)", Nothing, _managerId, SroAddress, SroAddressJson)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "address-" & _userId.ToString("N"), _managerId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    ' A click on the card's SRO address link (it opens the address dialog).
    Private Shared Sub ClickSroAddress(ByVal card As ManagerEditForm)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(card.linkSROAddress, {EventArgs.Empty})
    End Sub

    ' "Manager.Create" (the managers' list opened to enter a manager): the manager typed into his
    ' card, his SRO address chosen in the card's own address dialog, is stored with his names, his
    ' folder and the address, and the list shows him; the card shows its SRO block on its tab.
    <Fact>
    Public Sub NewManagerIsSavedWithHisSroAddressAndListed()
        Dim lastName = "Новиков" & _userId.ToString("N").Substring(0, 6)
        Dim messages As New List(Of String), listed As Boolean, sroShown As Boolean, okEnabled As Boolean, stage As Integer
        AddHandler Alert.SendError, Sub(o, e) messages.Add(CType(e, Alert.ErrorEventArgs).Exception.ToString())
        CardJobTests.AsLoggedIn(Sub()
                       Using list As New ManagerListForm(True)
                           CardJobTests.Answering(Sub(f)
                                         Dim card = TryCast(f, ManagerEditForm)
                                         If TypeOf f Is ManagerAddressForm Then
                                             CType(f, ManagerAddressForm).OKCloseForm(SroAddressJson)
                                         ElseIf f IsNot list AndAlso card Is Nothing Then
                                             messages.Add(f.Text)
                                             f.Close()
                                         ElseIf card Is Nothing OrElse Application.OpenForms.OfType(Of ManagerAddressForm)().Any() Then
                                         ElseIf stage = 0 Then
                                             card.tbLastName.Text = lastName
                                             card.tbFirstName.Text = "Олег"
                                             card.tbMiddleName.Text = "Юрьевич"
                                             card.tbInn.Text = "772200112206"
                                             card.tbLegalIndex.Text = "170100"
                                             card.tbLegalCity.Text = "г. Тверь"
                                             card.tbMemberOf.Text = "СРО АУ"
                                             card.tbMemberNo.Text = "78"
                                             card.tbManagerEfirRegNum.Text = "23456"
                                             card.BeginInvoke(New MethodInvoker(Sub() ClickSroAddress(card)))
                                             stage = 1
                                         ElseIf stage = 1 Then ' the address chosen
                                             Dim tab = card.tabPropsGeneral
                                             sroShown = {card.tbMemberOf, card.tbMemberNo, card.linkSROAddress}.All(Function(c) c.Visible AndAlso tab.ClientRectangle.Contains(tab.RectangleToClient(c.RectangleToScreen(c.ClientRectangle))))
                                             okEnabled = card.btnOk.Enabled
                                             card.BeginInvoke(New MethodInvoker(AddressOf card.btnOk.PerformClick))
                                             stage = 2
                                         Else
                                             card.Close() ' kept open by a failed save
                                         End If
                                     End Sub, Sub() list.Show())
                           listed = CType(list.ManagerList.Grid.DataSource, ManagerDS.ManagerDataTable).Any(Function(m) Not m.IslastnameNull() AndAlso m.lastname = lastName)
                       End Using
                   End Sub)
        Assert.Equal("", String.Join(vbLf, messages))
        Assert.True(okEnabled)
        Assert.True(sroShown)
        Dim manager = DataAccess.Fill(New DataTable(), "SELECT firstname, middlename, filestorage, sro_address FROM Manager WHERE lastname = @p0", Nothing, lastName).Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"Олег", "Юрьевич", "Документы " & lastName & " ОЮ", SroAddress}, manager.ItemArray)
        Assert.True(listed)
    End Sub

    ' An existing manager's card: the SRO address dialog opens on his stored address, and its OK
    ' (the page hands the model back as it was) keeps the address when the card is saved.
    <Fact>
    Public Sub ExistingManagersSroAddressSurvivesTheDialog()
        Dim given As String = Nothing, result As DialogResult, saved As Boolean
        CardJobTests.AsLoggedIn(Sub()
                       Using card As New ManagerEditForm(_managerId, False)
                           AddHandler card.Shown, Sub()
                                                      ClickSroAddress(card)
                                                      card.btnOk.PerformClick()
                                                      saved = True
                                                  End Sub
                           CardJobTests.Answering(Sub(f)
                                                      Dim dialog = TryCast(f, ManagerAddressForm)
                                                      If dialog IsNot Nothing Then
                                                          given = dialog.GetViewContent()
                                                          dialog.OKCloseForm(given)
                                                      ElseIf f IsNot card OrElse saved Then
                                                          f.Close() ' a message, or the card its OK left open
                                                      End If
                                                  End Sub, Sub() result = card.ShowDialog())
                       End Using
                   End Sub)
        Assert.Equal(SroAddressJson, given)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal(SroAddress, DataAccess.ExecuteScalar("SELECT sro_address FROM Manager WHERE manager_id = @p0", Nothing, _managerId))
    End Sub

    ' The EFRSB message on a meeting saved as the meetings page sends it (Efir.AssemblyMessage, as the
    ' main menu's "ServiceEfirAssembly" and the messages' search post it; the main menu's own method
    ' reaches the WPF main window): the message's text says where the meeting is held and where its
    ' documents can be read.
    <Fact>
    Public Sub EfrsbMeetingMessageHoldsTheMeetingsAddress()
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, _bankruptcy, "ООО Собрание " & _userId.ToString("N"), "", "Арбитражный суд Тверской области")
        DataAccess.Execute("UPDATE Deptor SET inn = '6901000007' WHERE deptor_id = @p0", Nothing, info.Debtor.Id) ' as his card enters it
        Dim meeting As New AssemblyAdapter With {.ManProcId = info.ManProcId, .Type = AssemblyType.CreditorAssembly, .Json = "{""idСобрания"":""" & Guid.NewGuid().ToString() & """,""видСобрания"":""очное"",""датаСобрания"":""2025-03-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false}," &
                   """адресСобрания"":{""полныйАдрес"":""170100, г. Тверь, ул. Мира, д. 1""},""адресОзнакомленияСМатериалами"":{""полныйАдрес"":""170100, г. Тверь, ул. Мира, д. 2""}," &
                   """вопросы"":{""дополнительныеВопросы"":[],""заявки"":[],""основныеВопросы"":[]}}"}
        meeting.CreateToDB()
        Efir.AssemblyMessage(New AssemblyAdapter(meeting.AssemblyID), _managerId, _bankruptcy, info.Debtor.Id, Nothing, Nothing)
        Dim form = Application.OpenForms.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
        Try
            Dim text = form.Controller.ParamsVault.GetDataByParamName("Annotation")
            Assert.Contains("по адресу: г. Тверь, ул. Мира, д. 1, со следующей повесткой дня", text)
            Assert.Contains("по адресу: г. Тверь, ул. Мира, д. 2, с ", text)
        Finally
            form.Close()
        End Try
    End Sub

    ' The task panel's page saves the manager's home address in parts (UpdateManagerParametrs): a
    ' street given without a house number stays the address.
    <Fact>
    Public Sub TaskPanelKeepsTheStreetOfAHomeAddressWithoutAHouse()
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, _bankruptcy, "ООО Задача " & _userId.ToString("N"), "", "Арбитражный суд Тверской области")
        Using panel As New ManagerTaskPropsPanel(info.Debtor.Id, info.ManProcId)
            Assert.DoesNotContain("false", panel.UpdateManagerParametrs("{""домашнийАдресЧасти"":{""Индекс"":""170100"",""Улица"":""ул. Мира"",""Дом"":""""}}"))
        End Using
        Assert.Equal("ул. Мира", DataAccess.ExecuteScalar("SELECT h_address FROM Manager WHERE manager_id = @p0", Nothing, _managerId))
    End Sub

End Class
