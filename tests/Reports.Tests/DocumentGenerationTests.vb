' Generates documents against the database. ReportsDatabaseFixture shares the connection through
' DBCommon.g_Connection. Helpers store a manager, a debtor and a competition procedure, write an
' XSLT template into Settings.Instance.AXsltTemplateRoot, and register it as a document whose
' parameters are linked through DocumentParams. Each test builds a DocumentGenerator after its
' parameter rows exist and calls PrepareParameters before reading Params. It then reads one
' parameter value, or merges Params into an InternalDS Props table and passes both to
' GenerationBO.GenerateDocument. The archive id returned leads to the zipped document, which is
' extracted and searched.
Imports System.IO
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports Npgsql
Imports Xunit

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class ReportsDatabaseFixture
    Public Sub New()
        ' An already open shared connection is kept; a new one is opened only when none exists or
        ' it is not open.
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class DocumentGenerationTests
    Implements IClassFixture(Of ReportsDatabaseFixture)

    Public Sub New(ByVal fixture As ReportsDatabaseFixture)
    End Sub

    ' An XSLT document whose one parameter is the debtor's name read from the Deptor table.
    Private Shared Function NewXsltDocument() As Guid
        ' The document id in "N" form names the template file, so each call writes and registers
        ' its own template.
        Dim documentId = Guid.NewGuid()
        Dim template = "notice_" & documentId.ToString("N") & ".xslt"
        Directory.CreateDirectory(Settings.Instance.AXsltTemplateRoot)
        ' The stylesheet prints //DEPTOR_dot_name, which pairs with the parameter inserted below
        ' (datasource DEPTOR, dataname name); the "Должник:" assertion passes only if the
        ' generator supplies the debtor's name under that element.
        File.WriteAllText(Path.Combine(Settings.Instance.AXsltTemplateRoot, template),
            "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" &
            "<xsl:template match=""/""><html><body><p>Должник: <xsl:value-of select=""//DEPTOR_dot_name""/></p></body></html></xsl:template>" &
            "</xsl:stylesheet>")
        ' The document row stores only the template's file name; the file itself lies under the
        ' template root written above.
        DataAccess.Execute("INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, custom, extend, onblank) " &
                           "VALUES (@p0, 1, 'Уведомление', @p1, false, false, 0, false, 'html', false)", Nothing, documentId, template)
        Dim paramId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Params (param_id, name, datasource, dataname, type, visible) " &
                           "VALUES (@p0, 'Должник', 'DEPTOR', 'name', '1', true)", Nothing, paramId)
        ' The link row ties the parameter to the document.
        DataAccess.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", Nothing, documentId, paramId)
        Return documentId
    End Function

    <Fact>
    Public Sub GeneratedDocumentOfASavedProcedureNamesItsDebtor()
        Dim managerDs As New ManagerDS()
        Dim manager = ManagerBO.NewManagerRow(managerDs)
        manager.lastname = "Петров"
        managerDs.Manager.AddManagerRow(manager)
        ManagerBO.Update(managerDs)
        Dim deptorDs As New DeptorDS()
        deptorDs.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptorDs))
        ' The row is added first and then named through the last index, i.e. the row just added.
        deptorDs.Deptor(deptorDs.Deptor.Count - 1).name = "ООО Ромашка"
        Dim deptorId = DeptorBO.Create(deptorDs)
        ' DBCommon.GetGuid supplies the id of the competition procedure type.
        Dim procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs)
        Dim procedureDs As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedureDs)
        procedureDs.ManagerProcedure.AddManagerProcedureRow(procedure)
        procedure.manager_id = manager.manager_id
        procedure.deptor_id = deptorId
        procedure.procedure_id = procedureId
        procedure.procedure_start = New Date(2024, 3, 1)
        ' Create stores the procedure and returns its manproc id, which every later call uses.
        Dim manprocId = ManagerProcedureBO.Create(procedureDs)
        Dim documentId = NewXsltDocument()

        Dim gen As New DocumentGenerator(documentId, manprocId, manager.manager_id, procedureId, deptorId, Guid.Empty, Guid.Empty)
        ' PrepareParameters fills gen.Params; the merge below copies them into a fresh Props
        ' table.
        gen.PrepareParameters(documentId)
        Dim props = New InternalDS().Props
        props.Merge(gen.Params)
        ' Guid.Empty stands for "no action", so no action's stored values are involved.
        Dim archiveId = GenerationBO.GenerateDocument(manprocId, manager.manager_id, procedureId, Guid.Empty, documentId, deptorId, gen, Date.Now, props, False, Guid.Empty)

        Dim archived = DocumentArchiveBO.GetByID(archiveId).DocumentArchive(0)
        Assert.Equal(documentId, archived.document_id)
        ' The archived document column is zipped; Extract unpacks it, and Encoding.Default turns
        ' the bytes into text for the search.
        Assert.Contains("Должник: ООО Ромашка", Encoding.Default.GetString(ZippedData.Extract(archived.document)))
    End Sub

    ' A saved competition procedure of manager Петров over ООО Ромашка (ИНН 7701234567), with biddings as its auction JSON.
    Friend Shared Function NewSavedProcedure(ByVal biddings As String) As ManagerProcedureDS.ManagerProcedureRow
        Dim managerDs As New ManagerDS()
        Dim manager = ManagerBO.NewManagerRow(managerDs)
        manager.lastname = "Петров"
        managerDs.Manager.AddManagerRow(manager)
        ManagerBO.Update(managerDs)
        Dim deptorDs As New DeptorDS()
        deptorDs.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptorDs))
        deptorDs.Deptor(deptorDs.Deptor.Count - 1).name = "ООО Ромашка"
        deptorDs.Deptor(deptorDs.Deptor.Count - 1).inn = "7701234567"
        Dim deptorId = DeptorBO.Create(deptorDs)
        Dim procedureDs As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedureDs)
        procedureDs.ManagerProcedure.AddManagerProcedureRow(procedure)
        procedure.manager_id = manager.manager_id
        procedure.deptor_id = deptorId
        procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs)
        procedure.procedure_start = New Date(2024, 3, 1)
        ' With Nothing, json_biddings is left unset; otherwise the given auction JSON is stored.
        If biddings IsNot Nothing Then procedure.json_biddings = biddings
        ' Reloading by the new id gives the row as stored, including the generated manproc_id.
        Return ManagerProcedureBO.GetByManProcId(ManagerProcedureBO.Create(procedureDs), Nothing).ManagerProcedure(0)
    End Function

    ' The newspaper auction notice (a preconstructed parameter) of the procedure's active auction.
    Private Shared Function AuctionNotice(ByVal biddings As String) As String
        Dim procedure = NewSavedProcedure(biddings)
        Dim documentId = NewXsltDocument()
        Dim paramId = Guid.NewGuid()
        ' A 'preconstructed' parameter's dataname selects a built-in text; only its value is read,
        ' and nothing is archived.
        DataAccess.Execute("INSERT INTO Params (param_id, name, datasource, dataname, type, visible) " &
                           "VALUES (@p0, 'Сообщение о торгах', 'preconstructed', 'MESSAGE_IN_KOMMERSANT_ABOUT_AUCTION', '1', true)", Nothing, paramId)
        DataAccess.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", Nothing, documentId, paramId)
        Dim gen As New DocumentGenerator(documentId, procedure.manproc_id, procedure.manager_id, procedure.procedure_id, procedure.deptor_id, Guid.Empty, Guid.Empty)
        gen.PrepareParameters(documentId)
        ' Single fails unless exactly one prepared parameter has that dataname.
        Return gen.Params.Single(Function(p) p.dataname = "MESSAGE_IN_KOMMERSANT_ABOUT_AUCTION").value
    End Function

    <Fact>
    Public Sub ArchivedDocumentEndsWithItsGeneratedText()
        Dim procedure = NewSavedProcedure(Nothing)
        Dim documentId = NewXsltDocument()
        Dim gen As New DocumentGenerator(documentId, procedure.manproc_id, procedure.manager_id, procedure.procedure_id, procedure.deptor_id, Guid.Empty, Guid.Empty)
        gen.PrepareParameters(documentId)
        Dim props = New InternalDS().Props
        props.Merge(gen.Params)
        Dim archiveId = GenerationBO.GenerateDocument(procedure.manproc_id, procedure.manager_id, procedure.procedure_id, Guid.Empty, documentId, procedure.deptor_id, gen, Date.Now, props, False, Guid.Empty)

        Dim text = Encoding.Default.GetString(ZippedData.Extract(DocumentArchiveBO.GetByID(archiveId).DocumentArchive(0).document))
        ' Trailing spaces and CR/LF are trimmed first, so the check concerns the last markup only;
        ' the comparison is ordinal.
        Assert.EndsWith("</html>", text.TrimEnd(" "c, ChrW(13), ChrW(10)), StringComparison.Ordinal)
    End Sub

    <Fact>
    Public Sub AuctionNoticeWithoutLotsLeavesTheDepositToFillIn()
        ' One active bidding with an empty Лоты list: the notice keeps blanks of five underscores
        ' where lot data would go.
        Dim notice = AuctionNotice("[{""isActive"":true,""Лоты"":[]}]")
        Assert.Contains("задаток в размере _____ % начальной цены продажи лота", notice)
        Assert.Contains("ознакомиться по адресу _____", notice)
    End Sub

    <Fact>
    Public Sub AuctionNoticeStatesTheDepositAndStepTheLotsShare()
        ' The doubled braces are literal braces for String.Format, and {0} takes the lot name.
        ' Both lots share a 10 % deposit and a 5 % step, so the notice can state them once.
        Dim lot = "{{""Наименование"":""{0}"",""Начальная_цена"":100000,""Размер_задатка"":10,""Размер_задатка_ед"":""%""," &
                  """Шаг_аукциона"":5,""Шаг_аукциона_ед"":""%"",""Точный_адрес"":""г. Тверь"",""Порядок_ознакомления"":"""",""Объект_конкурсной_массы"":[]}}"
        Dim notice = AuctionNotice("[{""isActive"":true,""Лоты"":[" & String.Format(lot, "Склад") & "," & String.Format(lot, "Гараж") & "]}]")
        Assert.Contains("задаток в размере 10 % начальной цены продажи лота", notice)
        Assert.Contains("составляет: 5 % от начальной цены лота.", notice)
    End Sub

    ' The action's document is made again after it got a second parameter: the first parameter keeps
    ' its stored value and the new one is stored too.
    <Fact>
    Public Sub RegeneratedDocumentStoresItsNewParameter()
        ' Both runs use the same procedure, document and action, so the second run writes to the
        ' same set of stored values.
        Dim procedure = NewSavedProcedure(Nothing)
        Dim documentId = NewXsltDocument()
        Dim actionId = Guid.NewGuid()

        Dim innId = Guid.NewGuid()
        For run As Integer = 1 To 2
            If run = 2 Then
                ' The INN parameter and its link are added before the second generator is built,
                ' so only that run sees the new parameter.
                DataAccess.Execute("INSERT INTO Params (param_id, name, datasource, dataname, type, visible) " &
                                   "VALUES (@p0, 'ИНН должника', 'DEPTOR', 'inn', '1', true)", Nothing, innId)
                DataAccess.Execute("INSERT INTO DocumentParams (document_id, param_id) VALUES (@p0, @p1)", Nothing, documentId, innId)
            End If
            Dim gen As New DocumentGenerator(documentId, procedure.manproc_id, procedure.manager_id, procedure.procedure_id, procedure.deptor_id, actionId, Guid.Empty)
            gen.PrepareParameters(documentId)
            Dim props = New InternalDS().Props
            props.Merge(gen.Params)
            GenerationBO.GenerateDocument(procedure.manproc_id, procedure.manager_id, procedure.procedure_id, actionId, documentId, procedure.deptor_id, gen, Date.Now, props, False, Guid.Empty)
        Next

        Dim stored = DocumentParamValuesBO.GetByDocument(procedure.manproc_id, actionId, documentId).DocumentParamValues
        ' The INN is the one NewSavedProcedure gave the debtor; the name from the first run must
        ' remain stored beside it.
        Assert.Equal("7701234567", stored.Single(Function(r) r.param_id = innId).param_value)
        Assert.Contains("ООО Ромашка", stored.Select(Function(r) r.param_value))
    End Sub

End Class
