' Covers the list and lookup queries of the mail area: incoming letters filtered by a condition
' string, agreements kept among the other documents, post registries, stored document parameter
' values, templates tied to actions, and analytics requests. The procedure id used throughout is a
' random Guid that is never saved as a procedure. Letters, registries and parameter values are
' only grouped and filtered by it. xUnit makes a new class instance for every test, so each test
' gets its own id and rows from different tests never meet.
Imports Npgsql

''' <summary>The letter lists, the post registries, the stored document parameters, the action's templates and the analytics requests.</summary>
Public Class MailListsTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' The reports read the procedure's incoming letters by date; the agreements are only the other
    ' documents of their own type.
    <Fact>
    Public Sub IncomingLettersAndAgreementsAreListedByProcedure()
        Dim letters As New MailDS()
        For Each received In {New Date(2024, 5, 2), New Date(2024, 4, 1)}
            Dim letter = MailInBO.NewMailInRow(letters)
            letter.manproc_id = _manProcId
            letter.receipt_date = received
            letters.MailIn.AddMailInRow(letter)
        Next
        MailInBO.Create(letters)
        ' The letters were added later date first. The expected order shows GetFiltered sorting by
        ' receipt date ascending, and an empty condition applying no filter.
        Assert.Equal({New Date(2024, 4, 1), New Date(2024, 5, 2)}, MailBO.GetFiltered(_manProcId, "").MailIn.Select(Function(m) m.receipt_date))
        ' The condition is a raw SQL fragment. Only the later letter falls after the cut-off.
        Assert.Single(MailBO.GetFiltered(_manProcId, "receipt_date > '2024-04-15'").MailIn)

        Dim others As New MailOtherDS()
        Dim agreement = MailOtherBO.NewMailOtherRow(others)
        agreement.manproc_id = _manProcId
        ' Only the row typed as an agreement is expected from MailAgreementBO. The second row
        ' keeps its default type and has to be left out.
        agreement.document_type = MailOtherDS.document_enum.agreement
        others.MailOther.AddMailOtherRow(agreement)
        Dim other = MailOtherBO.NewMailOtherRow(others)
        other.manproc_id = _manProcId
        others.MailOther.AddMailOtherRow(other)
        MailOtherBO.Create(others)
        Assert.Equal(agreement.mail_id, MailAgreementBO.GetByFilter(_manProcId, "", Nothing).MailAgreement.Single().mail_id)
    End Sub

    ' A registry is found by the screen's filter and keeps the post's cost and the cards in its notes.
    <Fact>
    Public Sub RegistryTakesThePostsBatchAndIsFoundByTheFilter()
        Dim ds As New MailRegistryDS()
        Dim registry = ds.MailRegistry.NewMailRegistryRow()
        registry.registry_id = Guid.NewGuid()
        registry.manproc_id = _manProcId
        registry.registry_number = "7"
        ds.MailRegistry.AddMailRegistryRow(registry)
        MailRegistryBO.Update(ds)
        ' Updates the registry found by the last argument. The test checks that the cost lands in
        ' russian_post_batch_amount and the card list in notes.
        MailRegistryBO.UpdateRussianPostInfoByRegistryId(412.5, "Партия 15", "101;102", "", registry.registry_id)

        Dim stored = MailRegistryBO.GetById(_manProcId, registry.registry_id).MailRegistry.Single()
        Assert.Equal(412.5D, stored.russian_post_batch_amount)
        Assert.Equal("101;102", stored.notes)
        ' GetByFilter takes a WHERE clause and its parameters. Changing the value in the same
        ' array makes the second call match nothing, so the value is read on each call.
        Dim filter = {New NpgsqlParameter("@number", "7")}
        Assert.Single(MailRegistryBO.GetByFilter(_manProcId, " WHERE registry_number = @number", filter).MailRegistry)
        filter(0).Value = "8"
        Assert.Empty(MailRegistryBO.GetByFilter(_manProcId, " WHERE registry_number = @number", filter).MailRegistry)
    End Sub

    ' The values a document's parameters last had come back per document and one by one.
    <Fact>
    Public Sub DocumentParameterValuesComeBackPerDocumentAndParameter()
        Dim actionId = Guid.NewGuid(), documentId = Guid.NewGuid(), courtParam = Guid.NewGuid()
        Dim ds As New DocumentParamValuesDS()
        ' Each pair is a parameter id and its value. The first id is kept in courtParam so that
        ' GetByParam can pick that single value back.
        For Each param In {New Object() {courtParam, "Арбитражный суд г. Москвы"}, New Object() {Guid.NewGuid(), "15.05.2024"}}
            Dim value = ds.DocumentParamValues.NewDocumentParamValuesRow()
            value.manproc_id = _manProcId
            value.action_id = actionId
            value.document_id = documentId
            value.param_id = CType(param(0), Guid)
            value.param_value = CStr(param(1))
            ds.DocumentParamValues.AddDocumentParamValuesRow(value)
        Next
        DocumentParamValuesBO.Create(ds)

        Assert.Equal(2, DocumentParamValuesBO.GetByDocument(_manProcId, actionId, documentId).DocumentParamValues.Count)
        Dim one As New DocumentParamValuesDS()
        ' GetByParam fills the set it is given instead of returning a new one.
        DocumentParamValuesBO.GetByParam(_manProcId, actionId, documentId, courtParam, one)
        Assert.Equal("Арбитражный суд г. Москвы", one.DocumentParamValues.Single().param_value)
    End Sub

    ' A template is tied to an action once, listed with its names, and untied.
    <Fact>
    Public Sub TemplateIsTiedToAnActionOnce()
        Dim procedureId = Guid.NewGuid()
        Dim actionId = Guid.NewGuid(), documentId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ActionList (action_id, name) VALUES (@p0, 'Опись имущества')", Nothing, actionId)
        DataAccess.Execute("INSERT INTO Document (document_id, name, extend) VALUES (@p0, 'Акт описи', 'word')", Nothing, documentId)
        Dim message As String = Nothing

        ' The first tie succeeds. A second tie for the same procedure, action and document returns
        ' False and a message through the ByRef argument instead of adding a duplicate.
        Assert.True(ActionDocumentBO.AddDocumentToAction(procedureId, actionId, documentId, message))
        Assert.False(ActionDocumentBO.AddDocumentToAction(procedureId, actionId, documentId, message))
        Assert.Equal("Документ уже добавлен к этому мероприятию", message)
        Dim tied = ActionDocumentBO.GetByAction(procedureId, actionId).ActionDocument.Single()
        ' a_name and d_name are read through the column indexer. They carry the names of the
        ' action and the document that were inserted above.
        Assert.Equal("Опись имущества", tied("a_name"))
        Assert.Equal("Акт описи", tied("d_name"))
        ActionDocumentBO.Delete(procedureId, actionId, documentId)
        Assert.Empty(ActionDocumentBO.GetByDocumentAndProcedure(procedureId, documentId).ActionDocument)
    End Sub

    ' The history lists a user's requests, the latest first, and those still in progress apart.
    <Fact>
    Public Sub AnalyticsRequestsAreListedByUserAndState()
        ' A unique address keeps requests from other runs out of the list.
        Dim email = Guid.NewGuid().ToString("N") & "@example.org"
        For Each request In {New Object() {"ООО Альфа", 1, New Date(2024, 1, 1)}, New Object() {"ООО Бета", 2, New Date(2024, 2, 1)}}
            DataAccess.Execute("INSERT INTO AnalyticsQuery (analytics_query_id, user_email, name, access, date_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                               Nothing, Guid.NewGuid(), email, request(0), request(1), request(2))
        Next

        ' The later date_start comes first.
        Assert.Equal({"ООО Бета", "ООО Альфа"}, AnalyticsQueryBO.GetByEmail(email).AnalyticsQuery.Select(Function(q) q.name))
        ' GetByEmail leaves the address it searched for in CurrentEmailForSearch.
        Assert.Equal(email, AnalyticsQueryBO.CurrentEmailForSearch)
        ' Only the second request was inserted with access 2, so filtering by that value returns
        ' it alone.
        Assert.Equal("ООО Бета", AnalyticsQueryBO.GetByAccessAndEmail(2, email).AnalyticsQuery.Single().name)
    End Sub

End Class
