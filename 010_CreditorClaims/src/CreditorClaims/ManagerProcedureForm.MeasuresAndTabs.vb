' Builds the list of measures for a manager procedure from its outgoing letters and their replies,
' and turns those measures into plain objects for reports. It also handles tab switching and
' owner-drawn tab captions, and sets the "other information" label according to the procedure
' type. CopySubsidiaryData copies control persons, violations, prosecutions and their links from
' one procedure to another inside a single transaction. The subsidiary flag is then applied to the
' new procedure. ChangeProjectGroup moves the procedure to another project group after a
' permission check. InitializeScripting attaches scripting objects to the embedded browser tabs
' and wires their context menus, storing the debtor row in _deptorRow for later use.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Model.Procedures

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedurePropsExternal
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedureForm

    ''' <summary>
    ''' Rebuilds _documentMeasures with one measure per outgoing letter. measureNumber is passed by
    ''' value, so numbering continues from it without changing the caller's counter: passing 3 with
    ''' two letters gives measures 4 and 5.
    ''' </summary>
    Private Sub FillMeasureInfos(measureNumber As Integer)
        _documentMeasures.Clear()
        ' Expects the procedure row to exist, because index 0 is read without a count check.
        Dim procedureRow = ManagerProcedureBO.GetByManProcId(Me.ManProcId).ManagerProcedure(0)
        ' The resolution start date takes priority, and procedure_start is used only when it is
        ' null.
        Dim startDate As DateTime = If(procedureRow.Isproc_start_resoluteNull,
                                 procedureRow.procedure_start, procedureRow.proc_start_resolute)
        ' Outgoing letters are requested for the period from the procedure start up to the current
        ' moment.
        Dim mailOutData As MailOutDS = MailOutBO.GetByManProcIdAndSendDatesPeriod(Me.ManProcId, startDate, DateTime.Now)
        Dim mailInData As MailDS = MailInBO.GetByManProcIdAndIncludeReport(Me.ManProcId, True)


        If mailOutData.MailOut.Count > 0 Then
            ' Dated letters come first in ascending send_date order, and undated letters follow in
            ' table order, so measure numbers follow sending chronology.
            Dim listMailOut = (From row As MailOutDS.MailOutRow In mailOutData.MailOut
                               Where Not row.Issend_dateNull
                               Order By row.send_date).ToList
            listMailOut.AddRange((From row As MailOutDS.MailOutRow In mailOutData.MailOut
                                  Where row.Issend_dateNull).ToList)

            For Each outRow As MailOutDS.MailOutRow In listMailOut
                Dim m_action As New MeasureInfo
                measureNumber = measureNumber + 1
                m_action.Номер = measureNumber
                m_action.ВидМеры = "Иные меры"
                m_action.ИзДелопроизводства = True

                Dim sendDateText = String.Empty

                ' An undated letter gets no " от ..." suffix in its caption.
                If Not outRow.Issend_dateNull Then
                    sendDateText = $" от {outRow.send_date.ToShortDateString}"
                End If

                m_action.ДанныеОбИсходящем = $"Исходящее № {outRow.mail_number}{sendDateText}"
                m_action.IDИсходящего = outRow.mail_id

                If Not outRow.IssenderNull Then
                    m_action.НаименованиеПолучателя = outRow.sender
                End If

                ' Without a send date the measure has no date and its text is just the trimmed
                ' report string; otherwise the text is prefixed with the short send date.
                If outRow.Issend_dateNull Then
                    m_action.ДатаПринятойМеры = Nothing
                    m_action.ПринятаяМера = outRow.report_string.Trim()
                Else
                    m_action.ДатаПринятойМеры = outRow.send_date
                    m_action.ПринятаяМера = $"{outRow.send_date.ToShortDateString} {outRow.report_string.Trim()}"
                End If

                ' Replies are matched to this outgoing letter through mail_id.
                Dim replyQuery = From b As MailDS.MailInRow In mailInData.MailIn
                                 Where b.mail_id = outRow.mail_id

                Dim replyRows = replyQuery.ToList
                If replyRows.Count > 0 Then
                    m_action.Входящие = New List(Of MeasureMailReply)
                    Dim letterReplies As List(Of MailDS.MailInRow)
                    ' Replies follow the same ordering rule as letters: dated ones by receipt_date
                    ' first, undated ones appended afterwards.
                    letterReplies = (From reply As MailDS.MailInRow In replyRows
                           Where Not reply.Isreceipt_dateNull
                           Order By reply.receipt_date).ToList
                    letterReplies.AddRange((From reply As MailDS.MailInRow In replyRows
                                  Where reply.Isreceipt_dateNull).ToList)
                    For Each replyRow As MailDS.MailInRow In letterReplies
                        ' Once any result text exists, "; " and a line break are appended before
                        ' the next piece.
                        If Not String.IsNullOrEmpty(m_action.Результат) Then
                            m_action.Результат += "; "
                            m_action.Результат += vbNewLine
                        End If

                        ' Only replies flagged include_report add result text and an entry in
                        ' Входящие; other replies are skipped entirely.
                        If replyRow.include_report Then
                            Dim strCompany As String,
                                receiptDateText As String
                            ' strCompany is the counterparty in genitive case. When the letter has
                            ' no type_request or an unlisted one, it is the reply's sender.
                            If outRow.Istype_requestNull Then
                                strCompany = StringUtils.GetTextToPadezh(replyRow.sender, Padezh.Родительный)
                            ElseIf CInt(outRow.type_request) = 13 Then
                                Dim deptorRow = DeptorBO.GetById(procedureRow.deptor_id).Deptor(0)
                                strCompany = ExclusionWordsName.GetFIOToPadezh(deptorRow.fullname,
                                                                               Padezh.Родительный,
                                                                               Not CBool(deptorRow.sex))
                            ElseIf CInt(outRow.type_request) = 11 Then
                                Dim deptorRow = DeptorBO.GetById(procedureRow.deptor_id).Deptor(0)
                                Dim соп_лицоДолжника As String = DeptorBO.GetDebtorManagerFullName(deptorRow)

                                strCompany = deptorRow.name

                                If Not соп_лицоДолжника.Equals(String.Empty) Then
                                    ' The gender argument comes from the morphological analysis of
                                    ' the manager's name, converted to Boolean.
                                    strCompany += $", {GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(соп_лицоДолжника, Padezh.Родительный, CBool(New Slepov.Russian.Morpher.Склонятель().Проанализировать(соп_лицоДолжника).РодЧисло))}"
                                End If
                            Else
                                strCompany = StringUtils.GetTextToPadezh(replyRow.sender, Padezh.Родительный)
                            End If

                            ' For an undated reply, the stored report text is used as is, or a
                            ' generic "received a reply from" phrase when there is none.
                            If replyRow.Isreceipt_dateNull Then
                                If Not replyRow.Isreport_stringNull Then
                                    m_action.Результат += replyRow.report_string.Trim()
                                Else
                                    m_action.Результат += String.Format("Получен ответ от {0}", strCompany)
                                End If
                            Else
                                If Not replyRow.Isreport_stringNull Then
                                    Dim result As String
                                    ' Report strings of one character or less are used unchanged;
                                    ' longer ones lose a leading dd.mm.yyyy stamp, so the receipt
                                    ' date prefixed below is not shown twice.
                                    If replyRow.report_string.Length > 1 Then
                                        Dim regex As New Regex("^\d\d\.\d\d\.\d\d\d\d")
                                        Dim temppp = replyRow.report_string
                                        If regex.Match(replyRow.report_string).Success Then
                                            temppp = regex.Replace(temppp, "").Trim()
                                        End If

                                        result = temppp
                                    Else
                                        result = replyRow.report_string
                                    End If

                                    m_action.Результат += $"{replyRow.receipt_date.ToShortDateString} {result.Trim()}"
                                Else
                                    m_action.Результат += String.Format("{0} получен ответ от {1}", replyRow.receipt_date.ToShortDateString, strCompany)
                                End If
                            End If

                            ' The reply caption gets a " от <receipt date>" suffix only when a
                            ' receipt date exists.
                            receiptDateText = String.Empty
                            If Not replyRow.Isreceipt_dateNull Then
                                receiptDateText = $" от {replyRow.receipt_date.ToShortDateString}"
                            End If

                            m_action.Входящие.Add(New MeasureMailReply With {
                                .IDВходящего = replyRow.mail_id,
                                .ДанныеОВходящем = $"Входящее № {replyRow.mail_number}{receiptDateText}"})
                        End If
                    Next
                End If

                ' The measure is added even when the letter has no replies, leaving Результат
                ' empty and Входящие unset.
                _documentMeasures.Add(m_action)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Passes the case number straight to the interop helper, which opens the act page for that
    ''' case.
    ''' </summary>
    Public Sub OpenKadArbitr(caseNumber As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedurePropsExternal.OpenKadArbitr
        GALRIRIX.GARTARO.Interop.Arbitr.OpenPageOfActOnArbitr(caseNumber)
    End Sub

    ''' <summary>
    ''' Flattens measures into anonymous objects with the same property names, in list order. A
    ''' missing date becomes an empty string, and a present one is formatted with the invariant "f"
    ''' pattern, so report output does not depend on the user's culture. Входящие is not carried
    ''' over.
    ''' </summary>
    Public Shared Function ToReportItems(measures As List(Of MeasureInfo)) As List(Of Object)
        Dim items As New List(Of Object)
        For i_arg = 0 To measures.Count - 1
            Dim measure As GALRIRIX.GARTARO.Model.Procedures.MeasureInfo = measures(i_arg)
            Dim acceptedDate As String = String.Empty
            If measure.ДатаПринятойМеры IsNot Nothing Then
                acceptedDate = measure.ДатаПринятойМеры.Value.ToString(
                    "f", System.Globalization.CultureInfo.InvariantCulture)
            End If
            items.Add(New With {.Номер = measure.Номер, .ВидМеры = measure.ВидМеры,
                .ПринятаяМера = measure.ПринятаяМера, .ДатаПринятойМеры = acceptedDate,
                .Результат = measure.Результат, .ИзДелопроизводства = measure.ИзДелопроизводства,
                .ДанныеОбИсходящем = measure.ДанныеОбИсходящем, .IDИсходящего = measure.IDИсходящего,
                .НаименованиеПолучателя = measure.НаименованиеПолучателя})
        Next
        Return items
    End Function

    ''' <summary>
    ''' Each check is independent. Opening the publish tab pulls main data into it, and opening the
    ''' other tab pulls publish data into it, so data flows main → publish → other as the user moves
    ''' through the tabs.
    ''' </summary>
    Private Sub OnTabSelectedChanged(sender As Object, e As EventArgs) Handles tabProps.SelectedIndexChanged
        If tabProps.SelectedTab Is tabMeasure Then
            MeasureList.SetFocusForLoading()
        End If

        If tabProps.SelectedTab Is tabPublishInfo Then
            PushMainDataToPublishTab()
        End If

        If tabProps.SelectedTab Is tabOther Then
            PushPublishDataToAdditionalTab()
        End If
    End Sub

    ''' <summary>
    ''' Completes the label prefix with a phrase chosen by the procedure type GUID. Several types
    ''' share the КонкурсноеПроизводство wording, and a type matching no branch leaves only the
    ''' prefix.
    ''' </summary>
    Private Sub UpdateOtherInfoLabel()
        Dim m_otherInformationText As String = "Сведения для отображения в отчете управляющего в разделе ""Иные сведения о "
        Dim ManagerProcedureType = _procedureId
        If ManagerProcedureType = DBCommon.GetGuid(
                 DBCommon.ManagerProcedureType.КонкурсноеПроизводство) _
             OrElse ManagerProcedureType = DBCommon.GetGuid(
                 DBCommon.ManagerProcedureType.УдалениеИмуществаДолжника) _
             OrElse ManagerProcedureType = DBCommon.GetGuid(
                DBCommon.ManagerProcedureType.ОбязательстваПередОАО) _
             OrElse ManagerProcedureType = DBCommon.GetGuid(
                 DBCommon.ManagerProcedureType.РеализацияИноеИмущество) Then

            m_otherInformationText &= "ходе конкурсного производства"":"

        ElseIf ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВведениеНаблюдения) OrElse
            ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Наблюдение) Then

            m_otherInformationText &= "ходе процедуры наблюдения"":"

        ElseIf ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление) OrElse
            ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.КонтролируемоеВнешнееУправление) Then

            m_otherInformationText &= "ходе внешнего управления"":"

        ElseIf ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеструктуризацияДолга) Then
            m_otherInformationText &= "ходе проведения процедуры реструктуризации долгов"":"

        ElseIf ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмуществаДолжника) Then
            m_otherInformationText &= "ходе проведения процедуры реализации имущества должника"":"

        End If

        lblOtherInformation.Text = m_otherInformationText

    End Sub

    ''' <summary>
    ''' Recreates actions for all procedures, not only the one this form shows.
    ''' </summary>
    Public Sub ReCreateActions() Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedurePropsExternal.ReCreateActions
        ManagerProcedureBO.RecreateActionForAllProcedures()
    End Sub

    ''' <summary>
    ''' Copies child records of old_manproc_id to new_manproc_id. New ids are assigned sequentially
    ''' after the current maximum of each table, and the dictionaries map old ids to new ones so
    ''' prosecutions and their violation links can be re-pointed. Example: if
    ''' ControlPersonBO.GetLastId returns 40, three persons receive ids 41, 42 and 43.
    ''' </summary>
    Private Sub CopySubsidiaryData(old_manproc_id As Guid, new_manproc_id As Guid)
        ' The source data and the maximum ids are read before the transaction starts.
        Dim controlPersons As ControlPersonDS = ControlPersonBO.GetAllByManprocId(old_manproc_id)

        Dim matching_prsns_id = New Dictionary(Of Integer, Integer)()
        Dim greatest_prsns_id = ControlPersonBO.GetLastId()
        Dim violations As ViolationDS = ViolationBO.GetAllByManprocId(old_manproc_id)
        Dim matching_vlts_id = New Dictionary(Of Integer, Integer)()
        Dim greatest_vlts_id = ViolationBO.GetLastId()

        Dim prosecutions As ProsecutionDS = ProsecutionBO.GetAllProsecutions(old_manproc_id)
        Dim greatest_prstn_id = ProsecutionBO.GetLastId()

        ' Every insert and the subsidiary update below use this transaction, so the copy is
        ' committed all at once or rolled back.
        Dim transaction_ = DB.g_Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)


        Try


            Dim write_prsns_id = greatest_prsns_id + 1

            Dim personRow As ControlPersonDS.ControlPersonRow
            For Each personRow In controlPersons.ControlPerson
                matching_prsns_id.Add(personRow.control_person_id, write_prsns_id)
                personRow.control_person_id = write_prsns_id
                personRow.manproc_id = new_manproc_id
                ' AcceptChanges followed by SetAdded turns the edited row into a pending insert,
                ' so it is saved as a new record rather than as an update to the old one.
                personRow.AcceptChanges()
                personRow.SetAdded()
                write_prsns_id += 1
            Next
            ControlPersonBO.AddControlPerson(controlPersons, transaction_)
            Dim write_vlts_id = greatest_vlts_id + 1

            Dim violationRow As ViolationDS.ViolationRow
            For Each violationRow In violations.Violation
                matching_vlts_id.Add(violationRow.violation_id, write_vlts_id)
                violationRow.violation_id = write_vlts_id
                violationRow.manproc_id = new_manproc_id
                violationRow.AcceptChanges()
                violationRow.SetAdded()
                write_vlts_id += 1
            Next

            ViolationBO.AddViolation(violations, transaction_)
            Dim write_prstn_id = greatest_prstn_id + 1

            Dim prosecutionRow As ProsecutionDS.ProsecutionRow
            For Each prosecutionRow In prosecutions.Prosecution
                ' Links are loaded with the old prosecution_id, which is why this read happens
                ' before the id is overwritten.
                Dim prosecutionViolations As ProsecutionViolationDS = ProsecutionBO.GetViolationsByProsecutionId(prosecutionRow.prosecution_id, transaction_)
                prosecutionRow.prosecution_id = write_prstn_id
                ' A prosecution whose person is not among the copied persons throws
                ' KeyNotFoundException here, which rolls back the whole copy.
                prosecutionRow.control_person_id = matching_prsns_id(prosecutionRow.control_person_id)
                ' Each prosecution is cloned into a fresh dataset through ItemArray, so the new
                ' row is in the Added state and is inserted on its own.
                Dim newProsecutionData = New ProsecutionDS()
                Dim newRow As ProsecutionDS.ProsecutionRow = newProsecutionData.Prosecution.NewProsecutionRow()
                newRow.ItemArray = prosecutionRow.ItemArray
                newProsecutionData.Prosecution.AddProsecutionRow(newRow)
                ProsecutionBO.AddProsecution(newProsecutionData, transaction_)
                Dim prosecutionViolationRow As ProsecutionViolationDS.ProsecutionViolationRow = Nothing

                For Each prosecutionViolationRow In prosecutionViolations.ProsecutionViolation
                    prosecutionViolationRow.prosecution_id = write_prstn_id
                    ' Link rows are re-pointed to the new prosecution id and the remapped
                    ' violation id, then marked as inserts.
                    prosecutionViolationRow.violation_id = matching_vlts_id(prosecutionViolationRow.violation_id)
                    prosecutionViolationRow.AcceptChanges()
                    prosecutionViolationRow.SetAdded()
                Next

                ProsecutionBO.AddProsecutionViolation(prosecutionViolations, transaction_)
                write_prstn_id += 1

            Next
            Dim manager As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(old_manproc_id,
                                                                                  transaction_)

            ' The subsidiary value is carried over only when the old procedure exists and has a
            ' non-null value.
            If (
                manager.ManagerProcedure.Count > 0
            ) AndAlso (Not manager.ManagerProcedure(0).IssubsidiaryNull()) Then

                ManagerProcedureBO.UpdateSubsidiaryByManProcId(manager.ManagerProcedure(0).subsidiary, new_manproc_id,
                                                               transaction_)
            End If


            transaction_.Commit()

        Catch ex As Exception
            ' Any failure rolls back everything copied so far and is rethrown wrapped, with the
            ' original exception as the inner one.
            If (
                transaction_ IsNot Nothing
            ) Then

                transaction_.Rollback()
            End If

            Throw New Exception("Произошла ошибка при переносе данных по субсидиарной ответственности", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes only the subsidiary field of the cached procedure row from the database. A null
    ''' value is mirrored as null, and a missing database row leaves the cache unchanged.
    ''' </summary>
    Private Sub LoadSubsidiaryFlag()

        Dim DS = ManagerProcedureBO.GetByManProcId(_manProcId)
        If DS.ManagerProcedure.Count > 0 Then
            Dim row = DS.ManagerProcedure(0)
            If Not row.IssubsidiaryNull Then
                _managerProcedureData.ManagerProcedure(0).subsidiary = row.subsidiary
            Else
                _managerProcedureData.ManagerProcedure(0).SetsubsidiaryNull()
            End If
        End If

    End Sub

    Private Sub ValidateDeclarationDate()
        Dim m_strDateDeclaration As String = String.Empty
        If Not _managerProcedureData.ManagerProcedure(0).Isdeclaration_dateNull Then
            m_strDateDeclaration = _managerProcedureData.ManagerProcedure(0).declaration_date.ToString("dd.MM.yyyy")
        End If

    End Sub

    Private Sub ChangeProjectGroup(sender As Object, e As EventArgs) Handles btnChangerProcedureProjectGroup.Click

        Try
            ' The permission check applies only in enterprise mode. Missing rights show a warning,
            ' and an error during the check is logged and silently aborts the change.
            If Common.g_IsEnterprise AndAlso
                Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonLeader.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughLeaderAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim accessLevel As Integer = 5

        Dim controller As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)

        ' The dialog lists only the groups available to the current user at the given access
        ' level.
        Dim available As List(Of GARTARO.Domain.ProjectGroup) = controller.GetAvailableProjectGroup(GartaroState.CurrentUser, accessLevel)

        ' The dialog comment combines d_name and p_shortname from the cached procedure row.
        Dim comment = String.Format("{0}, {1}", _managerProcedureData.ManagerProcedure(0).d_name, _managerProcedureData.ManagerProcedure(0).p_shortname)

        Using form As New GARTARO.Data.CS.UserPermission.Forms.FormChangeManagerProcedureProjectGroup(GartaroState.CurrentUser, available, _projectGroup.Title, comment)
            ' Changes are applied only when the dialog is confirmed with OK.
            If form.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim newProjectGroup As GARTARO.Domain.ProjectGroup = form.NewProjectGroup

                Try
                    ' The database is updated first, then the label, the cached project_group_id
                    ' and the statistics. Steps finished before an exception stay applied, and the
                    ' user only sees a failure message.
                    controller.SetProjectGroupForManProcId(
                        _managerProcedureData.ManagerProcedure(0).manproc_id,
                        newProjectGroup)

                    lblProjectGroupTitle.Text = newProjectGroup.Title

                    _managerProcedureData.ManagerProcedure(0).project_group_id = newProjectGroup.Id

                    DirectCast(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ИзмененаРабочаяГруппаПроцедуры)
                Catch ex As Exception
                    MessageBox.Show(String.Format("Не удалось перенести процедуру в рабочую группу ""{0}""", newProjectGroup.Title))
                End Try
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Обработчик перерисовки вкладки.
    ''' Изменяется вышина т.к перенос текста переносит надпись в верх обрезая ее
    ''' </summary>
    Private Sub DrawTabItem(sender As Object, e As DrawItemEventArgs) Handles tabProps.DrawItem
        ' Handles owner-drawn tabs. Captions are drawn at a fixed offset from the tab bounds, and
        ' a left-and-centre StringFormat is built alongside them.
        Dim graphics = e.Graphics
        Dim tabText = tabProps.TabPages(e.Index).Text
        Dim textOffset As Integer = 12
        ' This caption is split into two lines and drawn closer to the top (offset 2 instead of
        ' 12), so both lines fit inside the tab.
        If tabText = "Привлеченные специалисты" Then
            tabText = $"Привлеченные{vbNewLine}специалисты"
            textOffset = 2
        End If

        Dim tabRect = tabProps.GetTabRect(e.Index)
        Dim brush As New SolidBrush(Color.Black)
        ' The selected tab gets a white background, and the others get the system control colour.
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            '' Change the color
            graphics.FillRectangle(Brushes.White, e.Bounds)
        Else
            e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Control, e.Bounds)
        End If

        Dim tabFont As New Font("Segoe UI", 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim format As New StringFormat
        format.Alignment = StringAlignment.Near
        format.LineAlignment = StringAlignment.Center
        graphics.DrawString(tabText,
                       tabFont, brush, New Point(e.Bounds.X + 4, e.Bounds.Y + textOffset))
        ' The brush, font and format are created on every draw and disposed here, so no GDI
        ' objects accumulate across repaints.
        brush.Dispose()
        tabFont.Dispose()
        format.Dispose()
    End Sub

    ''' <summary>
    ''' Each browser receives its scripting object before navigation, so page script can reach the
    ''' form and the procedure, debtor and manager rows once the page loads.
    ''' </summary>
    Private Sub InitializeScripting()
        Dim m = GALRIRIX.GARTARO.Data.BO.ProcedureBO.GetById(_currentProcedureRow.procedure_id, Nothing)
        Dim managerData As ManagerDS = ManagerBO.GetById(_managerId)
        ' Both lookups index row 0 directly, so the manager and debtor must exist.
        Dim deptorData As DeptorDS = DeptorBO.GetById(_deptorId2)

        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)
        Dim managerRow As ManagerDS.ManagerRow = managerData.Manager(0)
        ' The debtor row is kept in _deptorRow for the form's other members.
        _deptorRow = deptorData.Deptor(0)

        wbMainInfo.ObjectForScripting = New MainTab(Me, procedureRow, _deptorRow, managerRow)
        NavigateMainInfo()

        wbPublishInfo.ObjectForScripting = New PublishInfoTab(Me, procedureRow, _deptorRow, managerRow)
        NavigatePublishInfo()

        wbAdditionalInfo.ObjectForScripting = New AdditionalTabView(Me, procedureRow, _deptorRow, managerRow)
        NavigateAdditionalInfo()

        wbManProcTeam.ObjectForScripting = New TeamTab(Me, procedureRow, _deptorRow, managerRow)
        NavigateManProcTeam()

        wbAttacedFiles.ObjectForScripting = New AttachedFilesTab(Me, procedureRow, _deptorRow, managerRow)
        NavigateAttachedFiles()

        ' Removing the handler before adding it keeps one subscription per document, even when
        ' this method runs more than once.
        RemoveHandler wbMainInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        RemoveHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        RemoveHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        RemoveHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        RemoveHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest

        AddHandler wbMainInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        AddHandler wbPublishInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        AddHandler wbAdditionalInfo.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        AddHandler wbManProcTeam.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
        AddHandler wbAttacedFiles.Document.ContextMenuShowing, AddressOf HandleContextMenuRequest
    End Sub

End Class
End Namespace
