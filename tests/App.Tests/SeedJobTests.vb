Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures

' What a new database ships for the screens (039's 095_actions.sql): the template list's system
' templates and the standard actions a registered procedure is planned with.
Public Class SeedJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn) VALUES (@p0, 'Посевов', 'Пётр', 'Ильич', TRUE, '772200112277')", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "seed-" & _userId.ToString("N"), _managerId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    ' The menu's document templates, filtered to the system templates ("Системные шаблоны"): every
    ' document 039 ships is listed (the meeting's bulletins and notices, the reports, the footer,
    ' the letterheads, the financial analysis, the creditors' registry), the builders' bulletin in
    ' the builders' meeting.
    <Fact>
    Public Sub TemplateListListsTheShippedDocuments()
        Dim shipped = {209L, 186L, 444L, 341L, 50L, 461L, 435L, 436L, 100L, 12289L, 12290L}.
            Concat(Enumerable.Range(9201, 10).Select(Function(n) CLng(n))).
            Concat(Enumerable.Range(10515, 10).Select(Function(n) CLng(n))).
            Concat(Enumerable.Range(9101, 3).Select(Function(n) CLng(n))).Select(Function(n) Util.ConvertLongToGuid(n)).ToList()
        Assert.Equal(34, shipped.Count)
        ProcedureJobTests.ClosingWindows(Sub() SectionNavigator.Instance.ShowDetailWindow())
        Dim list = Application.OpenForms.OfType(Of TemplateListForm)().Single()
        Try
            ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand("SystemDocumentFilter"))
            Dim grid = list.Controls.Find("BaseXceedListControl1", True).OfType(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)().Single().Grid
            Dim listed = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Select(Function(r) r.Cells("documentname").Value.ToString()).ToList()
            Assert.Empty(shipped.Select(Function(id) DocumentBO.GetNameById(id)).Except(listed))
        Finally
            list.Close()
        End Try
        Assert.Equal(AssemblyType.BuilderAssembly, DocumentBO.GetAssemblyTypeByDocumentGroup(Util.ConvertLongToGuid(9202)))
        Assert.Equal(AssemblyType.CreditorAssembly, DocumentBO.GetAssemblyTypeByDocumentGroup(Util.ConvertLongToGuid(209)))
    End Sub

    ' A receivership typed in and saved by ProcedureRegistrar: ManagerProcedureSetup plans the
    ' standard actions of its type, and the action section lists them.
    <Fact>
    Public Sub RegisteredProcedureGetsTheStandardActions()
        Dim receivership = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Receivership)
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, receivership, "ООО Посев " & _userId.ToString("N"), "", "")

        Dim standard = {1114L, 1117L, 1140L, 1334L}.Select(Function(n) Util.ConvertLongToGuid(n)).ToList()
        Dim planned = ActionStatusBO.GetByProcedure(info.ManProcId).ActionStatus.Select(Function(s) s.action_id).ToList()
        Assert.Empty(standard.Except(planned))
        Dim section = ViewDocumentsBO.GetByManProcId(info.ManProcId, ActionGridViewState.AddTemplateRowName).ViewDocuments
        Assert.Empty({"Реестр кредиторов", "Предложение о порядке, сроках и условиях продажи имущества должника", "Торги", "Анализ сделок"}.
                     Except(section.Select(Function(r) r.a_name)))
    End Sub

End Class
