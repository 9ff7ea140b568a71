Imports System.Reflection
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.Procedures

' The premises' claim card (CreditorClaimForm) as RegistryClaimBuildingsController opens it to create
' and to edit a claim for premises (the controller's ShowDialog takes the WPF main window as owner:
' the card is shown on its own), on the manager, user and procedure type that NullDefaultJobTests makes.
Partial Public Class NullDefaultJobTests

    ' The card shown, filled and saved with OK; what it showed besides (errors, messages, a card
    ' shrunk below its designed size) is returned.
    Private Shared Function SaveBuildingClaimCard(ByVal open As Func(Of CreditorClaimForm), ByVal fill As Action(Of CreditorClaimForm)) As List(Of String)
        Dim messages As New List(Of String)
        Dim errors As EventHandler = Sub(o, e) messages.Add(CType(e, Alert.ErrorEventArgs).Exception.ToString())
        AddHandler Alert.SendError, errors
        CardJobTests.AsLoggedIn(Sub()
                                    Using card = open()
                                        ProcedureJobTests.ClosingWindows(Sub()
                                                                           card.Show()
                                                                           fill(card)
                                                                           If Not card.btnOK.Enabled Then messages.Add("OK is disabled")
                                                                           If card.Width < 600 Then messages.Add("The card is shrunk to " & card.Size.ToString())
                                                                           card.btnOK.PerformClick()
                                                                       End Sub, Sub(f) If f IsNot card Then messages.Add(f.Text & ": " & AdminJobTests.Shown(f)))
                                    End Using
                                End Sub)
        RemoveHandler Alert.SendError, errors
        Return messages
    End Function

    ' A claim for a flat of a house made in its form, created in the card (the creditor typed into its
    ' creditor page, which Mono's browser can't show: the page's content is what it would hand over;
    ' the house chosen, a reason chosen and its date typed, the inclusion date and sums typed), then
    ' opened again and given another reason, its date and another inclusion date: the premises' list
    ' shows the one claim with what was typed each time.
    <Fact>
    Public Sub BuildingClaimIsCreatedAndEditedInItsCard()
        Dim info As CourtProcedureInfo = Nothing
        Dim state = Chosen("ООО Дом", info)
        RegistryJobTests.Joined(Of MainMenuController)(CType(state.View, RegistryJobTests.MainView))
        LookupFiltersSetup.Init()
        Using card As New ConstructionObjectForm(info.ManProcId, Guid.Empty)
            card.Show()
            card.Controls.OfType(Of TextBox)().First().Text = "Дом " & _mark
            CType(card.AcceptButton, Button).PerformClick()
        End Using
        Dim listed = Function() New RegistryClaimBuildingsState(New RegistryJobTests.MainView()).DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Single()
        Assert.Empty(SaveBuildingClaimCard(Function() New CreditorClaimForm(info.ManProcId, Guid.Empty),
                                           Sub(card)
                                               card.UcCreditor1.Content = "{""Тип"":""natural"",""Фамилия"":""Дольщиков"",""Имя"":""Дмитрий"",""Отчество"":""" & _mark & """," &
                                                                       """Адрес"":{""Фактический"":{},""Почтовый"":{}}}"
                                               card.tabMain.SelectedTab = card.tbpGeneral
                                               card.linkBuilding.ComboBox.SelectedIndex = 0
                                               GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(card.linkBuilding.ComboBox, {EventArgs.Empty})
                                               card.cbReason.SelectedIndex = 0
                                               card.txtDateIncludeReason.Text = "15.02.2024"
                                               card.txtDateIn.Text = "20.02.2024"
                                               card.txtBuildingSum.Text = "2500000"
                                               card.txtBuildingRest.Text = "0"
                                           End Sub))
        Dim claim = listed()
        Assert.Equal({"Дольщиков Дмитрий " & _mark, "15.02.2024", "20.02.2024"}, {claim._name, claim.reason.Substring(claim.reason.Length - 10), claim.date_in.ToString("dd.MM.yyyy")})
        Assert.Empty(SaveBuildingClaimCard(Function() New CreditorClaimForm(claim.claim_id, info.ManProcId, False, False),
                                           Sub(card)
                                               card.UcCreditor1.Content = card.LoadCreditor()
                                               card.cbReason.SelectedIndex = 2
                                               card.txtDateIncludeReason.Text = "01.03.2024"
                                               card.txtDateIn.Text = "05.03.2024"
                                           End Sub))
        claim = listed()
        Assert.Equal({"Решение арбитражного управляющего от 01.03.2024", "05.03.2024"}, {claim.reason, claim.date_in.ToString("dd.MM.yyyy")})
    End Sub

    ' A claim for a flat of the second house saved in the card as not included (its registry line
    ' gets no line number), then included in the card: the line takes the first number of that
    ' house's list, though the first house's list already has line 1.
    <Fact>
    Public Sub IncludedBuildingClaimIsNumberedInItsHousesList()
        Dim info As CourtProcedureInfo = Nothing
        Dim state = Chosen("ООО Два дома", info)
        RegistryJobTests.Joined(Of MainMenuController)(CType(state.View, RegistryJobTests.MainView))
        LookupFiltersSetup.Init()
        Dim houses = {Guid.NewGuid(), Guid.NewGuid()}
        For i = 0 To 1
            DataAccess.Execute("INSERT INTO Building (building_id, manproc_id, name) VALUES (@p0, @p1, @p2)", Nothing, houses(i), info.ManProcId, "Дом " & (i + 1) & " " & _mark)
        Next
        RegistryJobTests.RegisterClaim(info.ManProcId, "Первов П. П.", 100, 0, 1500D, houses(0))
        Assert.Empty(SaveBuildingClaimCard(Function() New CreditorClaimForm(info.ManProcId, houses(1)),
                                           Sub(card)
                                               card.UcCreditor1.Content = "{""Тип"":""natural"",""Фамилия"":""Второв"",""Имя"":""Виктор"",""Отчество"":""" & _mark & """," &
                                                                       """Адрес"":{""Фактический"":{},""Почтовый"":{}}}"
                                               card.tabMain.SelectedTab = card.tbpGeneral
                                               card.linkBuilding.ComboBox.SelectedIndex = card.linkBuilding.ComboBox.FindStringExact("Дом 2 " & _mark)
                                               GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(card.linkBuilding.ComboBox, {EventArgs.Empty})
                                               card.cbReason.SelectedIndex = 0
                                               card.txtDateIncludeReason.Text = "15.02.2024"
                                               card.cbInclude.Checked = False
                                               card.txtDateIn.Text = "20.02.2024"
                                               card.txtBuildingSum.Text = "2500000"
                                               card.txtBuildingRest.Text = "0"
                                           End Sub))
        Dim claim = New RegistryClaimBuildingsState(New RegistryJobTests.MainView()).DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Single(Function(c) c._name.StartsWith("Второв"))
        Assert.Empty(SaveBuildingClaimCard(Function() New CreditorClaimForm(claim.claim_id, info.ManProcId, False, False),
                                           Sub(card)
                                               card.UcCreditor1.Content = card.LoadCreditor()
                                               card.cbInclude.Checked = True
                                               card.txtDateIn.Text = "05.03.2024"
                                           End Sub))
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT number_line FROM CreditorRegistry WHERE registry_id = @p0", Nothing, claim.registry_id)))
    End Sub

    ' A claim for premises changed with its stored version kept as an archive: that archived version
    ' (the change mark), opened in the card, shows the claim as included and doesn't let it be changed.
    <Fact>
    Public Sub ArchivedVersionOfABuildingClaimKeepsItsInclusion()
        Dim info As CourtProcedureInfo = Nothing
        Chosen("ООО Архив", info)
        Dim buildingId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Building (building_id, manproc_id, name) VALUES (@p0, @p1, @p2)", Nothing, buildingId, info.ManProcId, "Дом " & _mark)
        Dim claimId = RegistryJobTests.RegisterClaim(info.ManProcId, "Архипов А. А.", 100, 0, 1500D, buildingId)
        Dim stored = BO.CreditorClaimBO.GetById(claimId)
        Dim changed = BO.CreditorClaimBO.GetById(claimId)
        changed.CreditorClaim(0).claim_sum = 1800D
        BO.CreditorClaimBO.Update(changed.CreditorClaim(0), stored.CreditorClaim(0), True, changed)
        LookupFiltersSetup.Init()
        CardJobTests.AsLoggedIn(Sub()
                                    Using card As New CreditorClaimForm(changed.CreditorClaim(0).prev_id, info.ManProcId, False, False)
                                        ProcedureJobTests.ClosingWindows(Sub()
                                                                           card.Show()
                                                                           Assert.EndsWith("(архивная запись — отметка о внесении изменений)", card.Text)
                                                                           Assert.True(card.cbInclude.Checked)
                                                                           Assert.False(card.cbInclude.Enabled)
                                                                       End Sub)
                                    End Using
                                End Sub)
    End Sub

End Class
