' Backs the "additional" tab of the procedure properties form through a COM-visible class. It
' answers the interface calls with JSON strings or by forwarding actions to the Parent form.
' GetContentForTab fills a ManProcAdditionalTab model from the current ManProc row and two contact
' lookups, then serializes it. The lookup, search-settings and registry-report methods feed or
' update that same row. PrepareDataForPreview runs on its own: it builds a timestamped folder
' under the user's application-data directory, writes an XSD, a report XML and several JSON
' snapshots into it, and opens the folder in Explorer.
Imports System.IO
Imports System.Runtime.InteropServices
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
    ''' <summary>
    ''' ComVisible(True) exposes the class and its public members to COM callers, which is how the
    ''' interface methods below are reached.
    ''' </summary>
    <ComVisible(True)>
    Public Class AdditionalTabView
        Inherits ProcedureTabBase
        Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab)

        Private Shared Logger As ILog = log4net.LogManager.GetLogger(GetType(AdditionalTabView))
        Private _initialized As Boolean = False

        ''' <summary>
        ''' Hands the host form and the procedure, debtor and manager rows to ProcedureTabBase,
        ''' whose ManProc, Debtor and Parent members the methods below read.
        ''' </summary>
        Sub New(ByVal form As Windows.Forms.Form,
                ByVal manProc As ManagerProcedureDS.ManagerProcedureRow,
                ByVal deptor As DeptorDS.DeptorRow,
                ByVal manager As ManagerDS.ManagerRow)

            MyBase.New(form, manProc, deptor, manager)
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).GetTabName
            ' The same "additional" key is passed to Parent.SetTabReady in TabReady, so the two
            ' literals must stay equal.
            Return "additional"
        End Function

        Public Function GetContentForTab() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).GetContentForTab
            ' Any exception not caught by the inner blocks is logged and the method returns "{}",
            ' so the caller always gets a parseable JSON object rather than an error.
            Try

                Dim isDebug As Boolean = False

                'Создаем модель класса со свойствами из бизнес объекта
                Dim tab As New GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab() With {
                   .IsEnterprise = IsEnterprise.ToString,
                   .IsDebug = isDebug,
                   .CreditorRegistryCloseDate = FormatDate(ManProc, "registryclose_date"),
                   .InventoryInfo = GetStringValue(ManProc, "inventory_data"),
                   .EstimateInfo = GetStringValue(ManProc, "estimate_data"),
                   .ManagerFee = GetStringValue(ManProc, "managerfee"),
                   .ManagerFeeDate = FormatDate(ManProc, "managerfee_date"),
                   .MaskMailOut = GetStringValue(ManProc, "mask_mail_out"),
                   .MaskMailIn = GetStringValue(ManProc, "mask_mail_in"),
                   .InsuranceCompanyAdditional = GetStringValue(ManProc, "ensurence_dop_name"),
                   .InsuranceDateNumberAdditional = GetStringValue(ManProc, "ensurence_dop_number"),
                   .NewsPaperPublishDate = FormatDate(ManProc, "publication_date"),
                   .ShowPrepareDataForPreviewButton = GALRIRIX.GARTARO.Common.Settings.Instance.ShowPrepareDataForPreviewButton
                }

                'Заполняем тип процедуры
                tab.ProcedureType.Title = ManProc.p_readablename
                tab.ProcedureType.ShortTitle = ManProc.p_shortname

                'Заполняем реестродержателя
                If ManProc.Isowner_contact_idNull Then
                    ' With no holder stored, only ContactType is set to "0" and the other holder
                    ' fields keep the model's defaults.
                    tab.CreditorRegistryHolder.ContactType = "0"
                Else
                    ' ContactId is assigned before the lookup, so if the contact read throws, the
                    ' id is still sent and only the Title is missing; the error is logged and the
                    ' tab is still returned.
                    Try
                        tab.CreditorRegistryHolder.ContactId = ManProc.owner_contact_id
                        Dim holder As ContactDS.ContactRow = ContactBO.GetById(ManProc.owner_contact_id, Nothing).Contact.FirstOrDefault
                        ' The short name wins when present, otherwise the full name is used; a
                        ' contact with shortname "" and a full name shows the full name.
                        tab.CreditorRegistryHolder.Title = IIf(String.IsNullOrEmpty(holder.shortname), holder.ContactFullName, holder.shortname)
                    Catch ex As Exception
                        Logger.ErrorFormat("Ошибка при получении записи о реестродержателе: {0}", ex)
                    End Try
                End If

                'Заполняем Росреестр местом ведения реестра - если не выбрали, будет уходить пустое поле и проблем не будет
                tab.Rosreestr.ContactId = Guid.Empty
                ' Both Rosreestr fields are reset first, and ContactId is replaced only once a
                ' matching contact row is found, so an id that no longer resolves goes out as
                ' Guid.Empty with an empty title.
                tab.Rosreestr.Title = String.Empty
                If ManProc.Isrosreestr_idNull Then
                    tab.Rosreestr.ContactType = "0"
                Else
                    Try
                        Dim contacts As ContactDS = ContactBO.GetById(ManProc.rosreestr_id, Nothing)
                        ' The Count check and the IsNothing check both guard the FirstOrDefault
                        ' call, so an empty lookup leaves the reset values in place.
                        If contacts.Contact.Count > 0 Then
                            Dim contact As ContactDS.ContactRow = contacts.Contact.FirstOrDefault
                            If Not IsNothing(contact) Then
                                tab.Rosreestr.ContactId = ManProc.rosreestr_id
                                tab.Rosreestr.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
                            End If
                        End If
                    Catch ex As Exception
                        Logger.ErrorFormat("Ошибка при получении записи о Росреестре: {0}", ex)
                    End Try
                End If

                ' Json.NET default settings are used, so property names in the output match the
                ' model's declared names.
                Return JsonConvert.SerializeObject(tab)
            Catch ex As Exception

                Logger.ErrorFormat("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
                ' Jumps to the label below, whose only statement returns the empty JSON object.
                GoTo E_R_R_O_R
            End Try

E_R_R_O_R:
            Return "{}"
        End Function

        Public Function OpenCreditorRegistryHolderLookup() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).OpenCreditorRegistryHolderLookup
            ' A fresh GUID tags this lookup request; it is placed in the BwFormArgs and also
            ' returned to the caller, so both sides hold the same id.
            Dim requestId As Guid = Guid.NewGuid
            Dim args As New GALRIRIX.GARTARO.WebForms.Model.BwFormArgs(requestId, "OpenCreditorRegistryHolderLookup", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)

            Return requestId.ToString()
        End Function

        Public Function LoadRosReestrFromDB() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).LoadRosReestrFromDB
            ' Loads every non-physical contact of the Rosreestr contact type and projects each one
            ' to a ManProcContact; with no contacts the result serializes as "[]".
            Dim contacts As ContactDS = ContactBO.GetNotPhysical(DBCommon.GetGuid(DBCommon.ContactType.Rosreestr))
            Dim result = New List(Of Object)
            For Each contact As ContactDS.ContactRow In contacts.Contact
                result.Add(New GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcContact With {
                    .ContactId = contact.contact_id,
                    .Title = contact.ContactFullName,
                    .ShortName = contact.shortname
                })
            Next
            Return JsonConvert.SerializeObject(result)

        End Function

        Public Sub DeleteProcedure() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).DeleteProcedure
            ' DeleteProcedure, RecreateActions and TabReady do no work here and only forward to
            ' the Parent form.
            Parent.DeleteProcedure()
        End Sub

        Public Sub RecreateActions() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).RecreateActions
            Parent.ReCreateActions()
        End Sub
        Public Sub TabReady() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).TabReady
            Parent.SetTabReady("additional")
        End Sub
        Public Sub OpenNumberingInstructions() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).OpenNumberingInstructions
            Dim url = "https://help.vendor.example/gartaro.php?id=9"
            ' Process.Start with a URL lets the shell open it in the default handler.
            System.Diagnostics.Process.Start(url)
        End Sub


        Public Sub OpenFormFormationRegisterOfCreditorsClaims() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).OpenFormFormationRegisterOfCreditorsClaims
            ' The dialog gets the row's current registry_report_data JSON. Only an OK result
            ' copies the edited JSON back onto the in-memory ManProc row; any other result leaves
            ' the row unchanged.
            Dim form As RegistryReportForm = New RegistryReportForm(ManProc.manproc_id, ManProc.registry_report_data, ManProc.p_shortname, ManProc)
            If form.ShowDialog() = DialogResult.OK Then
                ManProc.registry_report_data = form.RegistryReportJson
            End If
        End Sub

        Public Function GetProbiliOptions() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).GetProbiliOptions
            ' If reading the license throws, token stays empty and searchAvailable turns False;
            ' the rest of the settings are still built and returned.
            Dim token As String = String.Empty
            Dim searchAvailable As Boolean = True
            Try
                token = LicenseService.License.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try

            Dim baseUrl As String = Settings.Instance.ALinkAnalytics
            Dim version As String = Settings.Instance.PRODUCT_VERSION_FULL

            ' %QUERY is left verbatim (String.Format does not touch it), so whoever uses SearchUrl
            ' must substitute the search text. Paging is fixed at limit 10, offset 0, and every
            ' options filter is left empty.
            Dim searchUrl As String = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=10&offset=0&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=&options[phone]=", baseUrl, token, version)

            ' Support counts as active while MaxSupportDate is at or after the current date and
            ' time, time of day included.
            Dim supportActive As Boolean = GartaroState.MaxSupportDate >= Date.Now

            Return JsonConvert.SerializeObject(New GALRIRIX.GARTARO.Domain.Search.SearchSettings With {
                                               .SearchUrl = searchUrl,
                                               .SupportIsActive = supportActive,
                                               .SearchAvailable = searchAvailable,
                                               .Token = token,
                                               .Version = version
            })
        End Function

        ''' <summary>
        ''' The flow: ensure the shared folder, create a per-run subfolder, write the XSD and the
        ''' report XML, then write the JSON snapshots. Failures inside the Try show an error alert,
        ''' but the subfolder is opened in Explorer either way.
        ''' </summary>
        Public Sub PrepareDataForPreview() Implements IManagerProcedurePropsAdditionalTabExternal(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.ManProcAdditionalTab).PrepareDataForPreview
#Disable Warning

            ' a/ Сохранение данных в формате XML в локальный каталог
            '  b/ Сохранение данных в формате json
            '     Сохраняется структура в файл
            Dim xmlFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\GARTARO\ДанныеДляОтчетовАУ\")
            ' Проверка наличия 'общей папки' для текущих данных превью/отчета АУ
            If Not IO.Directory.Exists(xmlFolder) Then
                ' CreateDirectory also creates any missing parent folders in the path.
                IO.Directory.CreateDirectory(xmlFolder)
            End If
            ' The second Exists check catches a creation that did not take effect; the method then
            ' alerts and stops before anything is written.
            If Not IO.Directory.Exists(xmlFolder) Then
                Alert.Info(Nothing, String.Format("Ошибка при создании общей папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины: {0}", xmlFolder))
                Return
            End If
            'Название => Безопасная_Дата_Время_Тип_процедуры_Должник
            Dim xmlSubFolderName As String = String.Concat(DateTime.Now.ToString("yyyy.MM.dd"), "_", DateTime.Now.ToLongTimeString())
            xmlSubFolderName = xmlSubFolderName.Replace(":", "")
            xmlSubFolderName = xmlSubFolderName.Replace(".", "")
            Dim procedureType As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id))
            ' The procedure short name and the debtor name are appended. Dots, spaces and colons
            ' become "_", and FolderPathHelper then replaces any remaining invalid path characters
            ' with "_".
            xmlSubFolderName = String.Concat(xmlSubFolderName, "_", procedureType, "_", Debtor.name)
            xmlSubFolderName = xmlSubFolderName.Replace("."c, "_"c)
            xmlSubFolderName = xmlSubFolderName.Replace(" "c, "_"c)
            xmlSubFolderName = xmlSubFolderName.Replace(":"c, "_"c)
            xmlSubFolderName = IO.Path.Combine(xmlFolder, FolderPathHelper.ReplaceInvalidChars(xmlSubFolderName, "_"c))
            IO.Directory.CreateDirectory(xmlSubFolderName)
            If Not IO.Directory.Exists(xmlSubFolderName) Then
                Alert.Info(Nothing, String.Format("Ошибка при создании папки для данных для формирования превью отчета АУ, печатной формы и XML для витрины, путь: {0}", xmlSubFolderName))
                Return
            End If
            Try

                'Сохраняем схему xsd для отчётного XML.
                GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.SaveXSDScheme(xmlSubFolderName)

                ' Формирование отчета генерация xml
                Dim reportData As GARTARO.Data.CS.ManagerProcedure.Report.Информация_для_отчета_АУ =
                GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData.Prepare(ManProc.manproc_id, True)
                ' The settings give indented XML with a declaration, encoded as UTF-8 without a
                ' byte-order mark.
                Dim ss As New Xml.XmlWriterSettings() With {.Indent = True, .NewLineChars = Environment.NewLine, .OmitXmlDeclaration = False, .Encoding = New Text.UTF8Encoding(False)}
                Dim serializer As New Xml.Serialization.XmlSerializer(reportData.GetType())
                ' The XML is serialized into memory first. The Using block disposes the writer,
                ' which flushes it, so the buffer is complete before it is copied to disk.
                Dim xmlBuffer As New MemoryStream
                Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(xmlBuffer, ss)
                    serializer.Serialize(writer, reportData)
                End Using

                'сохраняем созданный в Memory Xml на диск
                Dim actualJsonXml = New IO.FileStream(IO.Path.Combine(xmlSubFolderName, String.Concat(Me.GetReportFileName(procedureType), ".xml")), IO.FileMode.Create, IO.FileAccess.Write)
                ' MemoryStream.WriteTo copies the whole buffer whatever its current position. The
                ' file name comes from GetReportFileName plus ".xml".
                xmlBuffer.WriteTo(actualJsonXml)
                actualJsonXml.Close()

                'сохраняем  сгенерированные отчетные данные в формат json
                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "actual.report.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(reportData, Formatting.Indented))

                ' подготовка и сохранение данных отчета в
                ' Параметры_генерации_отчета_АУ (не актуальный отчет)
                Dim fl As DeptorDS.DeptorRow = DeptorBO.GetByManprocId(ManProc.manproc_id, Nothing).Deptor(0)
                Dim В_дательный_падеж = DeptorBO.IsPhysical(fl)
                ' Должник_ИП is True only for a physical-person debtor that has a non-empty ogrn;
                ' it stays False for any other debtor.
                Dim Должник_ИП As Boolean = False
                If В_дательный_падеж Then
                    Должник_ИП = Not fl.IsogrnNull AndAlso Not String.IsNullOrEmpty(fl.ogrn)
                End If

                ' Both section flags are always True, and the print date is the current moment
                ' formatted by XMLModelDateHelper.
                Dim caseOptions = New GARTARO.Data.CS.ManagerProcedure.Report.Параметры_генерации_отчета_АУ() With {
                    .Тип_процедуры = ProcedureBO.GetProcedureName(ManProc.procedure_id, Nothing),
                    .Расширенная_форма = Settings.Instance.AdvancedVU,
                    .Должник_ИП = Должник_ИП,
                    .Показать_раздел_иждивенцы = True,
                    .Показать_раздел_выплаты_ПМ = True,
                    .Дата_печати_отчета = GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(DateTime.Now)
                }

                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "case.options.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(caseOptions, Formatting.Indented))
                ' формирование и сохранение Reporting Service Options
                Dim reportServiceOptions As GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportSettings =
                GARTARO.Data.CS.ManagerProcedure.Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(ManProc)
                ' render.config.json holds the report settings derived from the ManProc row.
                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "render.config.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(reportServiceOptions, Formatting.Indented))

                Dim notActualReportOptions As GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.Models.Информация_для_превью_отчета = GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.CollectData(ManProc.manproc_id, True)
                ' The remaining three files (not.actual.report, not.actual.registry and
                ' not.actual.current) are each built from the same manproc_id and written as
                ' indented JSON next to the others.
                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "not.actual.report.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(notActualReportOptions, Formatting.Indented))

                Dim notActualRegistry As GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData.Информация_для_превью_отчета_реестр_требований_кредиторов =
                    New GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.OperatingInfoXmlPreview().
                        FillOperationInfo(ManProc.manproc_id, True)
                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "not.actual.registry.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(notActualRegistry, Formatting.Indented))

                Dim notActualCurrent As GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData.CurrentQueueModel() =
                    New GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewService.CurrentClaimsService(ManProc.procedure_id, ManProc.manproc_id).GetRegistryCurrentTable().ToArray()
                IO.File.WriteAllText(
                    path:=IO.Path.Combine(xmlSubFolderName, "not.actual.current.json"),
                    contents:=Newtonsoft.Json.JsonConvert.SerializeObject(notActualCurrent, Formatting.Indented))

            Catch ex As Exception
                Alert.Error("Ошибка при сохранении данных для превью и отчета АУ", ex)
            End Try

            ' Passing a folder path to Process.Start opens it in Explorer.
            Process.Start(xmlSubFolderName)
        End Sub

        Private Function GetReportFileName(ByVal procedureType As String) As String
            ' The short procedure name is lowercased and matched against fixed codes, so "КП"
            ' gives "report_kp"; any unlisted code gives "report_unk".
            Select Case procedureType.ToLower
                Case "кп"
                    Return "report_kp"
                Case "н"
                    Return "report_n"
                Case "ри"
                    Return "report_ri"
                Case "рд"
                    Return "report_rd"
                Case "од"
                    Return "report_od"
                Case "ву"
                    Return "report_vu"
                Case Else
                    Return "report_unk"
            End Select
        End Function
    End Class
End Namespace
