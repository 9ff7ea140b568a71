' Gathers one manager procedure's report data from the procedure, debtor and manager tables into
' the report's XML model. It also writes the XSD of the full report type. CollectData fills a new
' preview object. Fill is generic, so a caller can pass a derived model and get it back typed.
' Dates are turned into strings with XMLModelDateHelper, and missing values become "".
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.Models
Imports GARTARO.Data.CS.ManagerProcedure.Report
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers

Namespace GALRIRIX.GARTARO.CaseBook.Report.Xml
''' <summary>Collects the procedure's data for the manager's report and writes the schema of the report's XML.</summary>
Public NotInheritable Class ReportInfoXmlBuilder

    ''' <summary>
    ''' The class has only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>withManager False leaves the manager's name and INN out.</summary>
    Public Shared Function CollectData(manProcId As Guid, withManager As Boolean) As Информация_для_превью_отчета
        Return Fill(New Информация_для_превью_отчета(), manProcId, withManager)
    End Function

    ''' <summary>Writes the XML schema of the report (Информация_для_отчета_АУ) as report.xsd into the folder.</summary>
    Public Shared Sub SaveXSDScheme(folder As String)
        ' The reflection importer maps the report type, and the exporter adds every schema that
        ' the mapping needs to the collection.
        Dim schemas As New Global.System.Xml.Serialization.XmlSchemas()
        Dim exporter As New Global.System.Xml.Serialization.XmlSchemaExporter(schemas)
        exporter.ExportTypeMapping(New Global.System.Xml.Serialization.XmlReflectionImporter().ImportTypeMapping(GetType(Информация_для_отчета_АУ)))
        ' The file is overwritten, not appended to, and is written as UTF-8 without a byte order
        ' mark.
        Using writer As New IO.StreamWriter(IO.Path.Combine(folder, "report.xsd"), False, New Text.UTF8Encoding(False))
            For Each schema As Global.System.Xml.Schema.XmlSchema In schemas
                schema.Write(writer)
            Next
        End Using
    End Sub

    Friend Shared Function Fill(Of T As Информация_для_превью_отчета)(info As T, manProcId As Guid, withManager As Boolean) As T
        ' The id must name an existing procedure whose debtor row exists, since the first row of
        ' each lookup is taken.
        Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        Dim debtor = DeptorBO.GetById(procedure.deptor_id).Deptor(0)
        ' The report date is the moment of filling, not a stored date.
        info.Дата_отчета = XMLModelDateHelper.GetDateString(Date.Now)
        info.Тип_процедуры = ProcedureBO.GetProcedureName(procedure.procedure_id)
        info.Номер_дела = If(procedure.Isverdict_idNull, "", procedure.verdict_id)
        info.Суд = ManagerProcedureBO.GetCourtTitle(procedure.manager_id, procedure.procedure_id, procedure.deptor_id)
        info.Судья = If(procedure.Isjudge_nameNull, "", procedure.judge_name)
        info.Дата_введения_процедуры = If(procedure.Isprocedure_startNull, "", XMLModelDateHelper.GetDateString(procedure.procedure_start))
        info.Дата_следующего_заседания = If(procedure.Isnext_session_dateNull, "", XMLModelDateHelper.GetDateString(procedure.next_session_date))
        ' Here fullname is preferred over name.
        info.Должник = If(debtor.IsfullnameNull, debtor.name, debtor.fullname)
        info.ИНН_должника = If(debtor.IsinnNull, "", debtor.inn)
        info.ОГРН_должника = If(debtor.IsogrnNull, "", debtor.ogrn)
        info.СНИЛС_должника = If(debtor.IssnilsNull, "", debtor.snils)
        ' Without the flag, or when no manager row is found, the manager fields keep whatever the
        ' passed object already held.
        If withManager Then
            Dim managers = ManagerBO.GetById(procedure.manager_id)
            If managers.Manager.Count > 0 Then
                Dim manager = managers.Manager(0)
                info.Арбитражный_управляющий = Common.StringUtils.FullName(manager("firstname"), manager("middlename"), manager("lastname"))
                info.ИНН_управляющего = If(manager.IsinnNull, "", manager.inn)
            End If
        End If
        Return info
    End Function
End Class
End Namespace
