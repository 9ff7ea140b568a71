Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Data.CS.ProcedureRegister

' The procedure, debtor and manager cards as the program opens them: a procedure registered through
' its registration form, the debtor's card and bank cards, the workers, the manager's card and list,
' the password and the users' roles.
Public Class CardJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn) VALUES (@p0, 'Карточкин', 'Павел', 'Ильич', TRUE, @p1)", Nothing, _managerId, _managerId.ToString("N").Substring(0, 12))
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "card-" & _userId.ToString("N"), _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Наблюдение " & _procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, 'Опубликовать сообщение', 1)", Nothing, Guid.NewGuid(), _procedureId)
        GartaroState.CurrentUser2 = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    Private Shared Function Row(ByVal sql As String, ByVal ParamArray args() As Object) As DataRow
        Return DataAccess.Fill(New DataTable(), sql, Nothing, args).Rows.Cast(Of DataRow)().Single()
    End Function

    ' The typed-in procedure (ProcedureRegistrar's ProcedureCreateForm, then its SaveProcedure).
    Private Function RegisterTyped(ByVal debtorName As String, ByVal address As String, ByVal court As String) As CourtProcedureInfo
        Dim info As New CourtProcedureInfo()
        Using form As New ProcedureCreateForm(info, _managerId, True, True)
            form.Show()
            form.cmbProcedureType.SelectedItem = form.cmbProcedureType.Items.Cast(Of ProcedureDS.ProcedureRow)().Single(Function(p) p.procedure_id = _procedureId)
            form.txtShortName.Text = debtorName
            form.txtAddress.Text = address
            form.txtCaseNumber.Text = "А66-" & debtorName.Length & "/2024"
            form.txtOrderDate.Text = "01.03.2024"
            form.txtCourt.Text = court
            form.btnRegister.PerformClick()
            Assert.Equal(GARTARO.Domain.FormStep.RegisterProcedure, form.NextAction)
            info = form.CourtProcInfo
        End Using
        Call New ProcedureRegistrar(_managerId, _userId).SaveProcedure(info)
        Return info
    End Function

    ' A procedure typed in: registered with the debtor's address and the court named (a court
    ' contact made for a new name, found for a known one), with the action statuses of its type.
    <Fact>
    Public Sub TypedProcedureIsRegisteredWithCourtAndAddress()
        Dim court = "Арбитражный суд Тверской области " & _procedureId.ToString("N")
        Dim info = RegisterTyped("ООО Тверь", "170100, Тверская обл., г. Тверь, ул. Мира, д. 1", court)
        Dim procedure = Row("SELECT mp.procedure_id, mp.verdict_id, mp.procedure_start, c.lastname FROM ManagerProcedure mp JOIN Contact c ON c.contact_id = mp.contact_id WHERE mp.manproc_id = @p0", info.ManProcId)
        Assert.Equal({CObj(_procedureId), "А66-9/2024", #3/1/2024#, court}, procedure.ItemArray)
        Dim debtor = Row("SELECT name, post_index, city, a_address FROM Deptor WHERE deptor_id = @p0", info.Debtor.Id)
        Assert.Equal({"ООО Тверь", "170100"}, {debtor("name"), debtor("post_index")})
        Assert.Contains("Тверь", debtor("city").ToString())
        Assert.Contains("Мира", debtor("a_address").ToString())
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ActionStatus WHERE manproc_id = @p0", Nothing, info.ManProcId)))

        Dim second = RegisterTyped("ООО Тверь-2", "", court)
        Assert.Equal(Row("SELECT contact_id FROM ManagerProcedure WHERE manproc_id = @p0", info.ManProcId)(0), Row("SELECT contact_id FROM ManagerProcedure WHERE manproc_id = @p0", second.ManProcId)(0))
    End Sub

    ' The licence's limit of debtors holds on the typed-in path: with the manager's debtors at the
    ' limit the registration is refused and no debtor made.
    <Fact>
    Public Sub TypedDebtorOverTheLicenceLimitIsRefused()
        Dim saved = StartupModule.PendingConfig
        StartupModule.PendingConfig = New LicenseInfo("Карточкин", "Ильич", "Павел", "", Date.Today.AddYears(1), True, 1, Date.Today.AddYears(1), "", "")
        Try
            RegisterTyped("ООО Первое", "", "")
            Dim failure = Assert.Throws(Of InvalidOperationException)(Sub() RegisterTyped("ООО Второе", "", ""))
            Assert.Equal(ProcedureSelectionForm.LicenceLimitWarning, failure.Message)
            Assert.Equal(1, DeptorBO.GetByManagerId(_managerId, True).Deptor.Count)
        Finally
            StartupModule.PendingConfig = saved
        End Try
    End Sub

End Class
