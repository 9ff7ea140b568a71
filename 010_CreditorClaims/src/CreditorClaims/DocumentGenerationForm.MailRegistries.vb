' Moves generated documents into the procedure's order, outgoing and other correspondence
' registries. Each Register function first asks the matching BO whether the source document is
' already registered and, if so, lets the user replace it. It then fills a fresh typed dataset row
' through DBCommon.SetDbValue, saves it with Create and, when asked, opens an edit dialog;
' cancelling that dialog deletes the new record. The returned ContactRef holds the row's mail_id
' and either a real mail number or an underscore placeholder. Outgoing rows also get a report
' phrase and request type taken from the template id, may be rewritten by ApplyRequestTemplate,
' and are logged through DescribeMailOut when no dialog is shown.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits System.Windows.Forms.Form

#Region " Private variables "

#End Region

#Region " Private function "

    ''' <summary>
    ''' Registers a document in the orders registry, the name GetRegistryName gives for type 4.
    ''' Returns Nothing when the document is already registered and the user declines to replace it,
    ''' so callers must allow for a Nothing result.
    ''' </summary>
    Private Function RegisterOrderDocument(ByVal sourceDocumentId As Guid, ByVal name As String, ByVal created As DateTime, ByVal actions As Integer) As ContactRef
        Dim result As ContactRef = Nothing
        Dim replace As Boolean = True
        ' A Guid.Empty result means the source document has not been registered yet, so no
        ' question is asked.
        Dim id As Guid = BO.MailOrderBO.FindDocument(sourceDocumentId)
        If id <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & name & "» (дата создания: " & created.ToString() & ") уже перенесён в реестр " & GetRegistryName(4) & "." & vbCrLf & vbCrLf & _
                "Заменить его?") Then
                ' Replacing deletes the old record and then inserts a new one, so the replacement
                ' gets a newly fetched mail number rather than the old one.
                BO.MailOrderBO.Delete(id)
            Else
                replace = False
            End If
        End If

        If replace Then
            ' The number is the next one for the current procedure and is fetched before the row
            ' is built.
            Dim mailNumber As Long = BO.MailOrderBO.GetNextMailNumber(_procedureId)

            Dim ds As New MailOrderDS
            Dim row As MailOrderDS.MailOrderRow = BO.MailOrderBO.NewMailOrderRow(ds)
            Dim table As MailOrderDS.MailOrderDataTable = ds.MailOrder

            DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(_procedureId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(row, "document_name", name, DBCommon.DBTypeEnum.string)
            ' Only the date part of the creation time is stored; the time of day is dropped.
            DBCommon.SetDbValue(row, "send_date", Util.GetDate(created.Date, Util.DateFormat.Sql), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "mail_number", mailNumber.ToString(), DBCommon.DBTypeEnum.string)
            DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(sourceDocumentId), DBCommon.DBTypeEnum.Guid)
            ' Type 4 ties the row to the orders registry, the same code used in the alert text and
            ' passed to MailOtherDialog below.
            DBCommon.SetDbValue(row, "document_type", (4).ToString(), DBCommon.DBTypeEnum.SmallInt)

            table.AddMailOrderRow(row)
            ' The placeholder result is set before saving, so it is what gets returned when
            ' actions is not 1 and no dialog runs.
            result = New ContactRef(row.mail_id, "________________")

            Dim newId As Guid = BO.MailOrderBO.Create(ds)
            ' The dialog opens only when actions is 1 and Create returned a real id.
            If actions = 1 AndAlso newId <> Guid.Empty Then
                Dim dlg As New MailIn.MailOtherDialog(_procedureId, newId, 4, Guid.Empty, False)
                If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    result = New ContactRef(row.mail_id, dlg.txtMailNumber.Text)
                Else
                    ' Cancelling removes the record just created, and Guid.Empty in the result
                    ' signals that nothing stayed registered.
                    BO.MailOrderBO.Delete(newId)
                    result = New ContactRef(Guid.Empty, "________________")
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Registers a document in the outgoing registry. Returns Nothing when senderName or
    ''' senderAddress is Nothing, or when the user declines to replace an existing record.
    ''' showDialog only matters while Settings.Instance.ASomeContactInPackage is on.
    ''' </summary>
    Private Function RegisterOutgoingDocument(ByVal sourceDocumentId As Guid, ByVal senderName As String, ByVal senderAddress As String, ByVal name As String, ByVal created As DateTime, ByVal actions As Integer, ByVal templateId As Guid, Optional ByVal showDialog As Boolean = True) As ContactRef
        Dim result As ContactRef = Nothing

        If senderName IsNot Nothing AndAlso senderAddress IsNot Nothing Then
            Dim replace As Boolean = True
            Dim id As Guid = BO.MailOutBO.FindDocument(sourceDocumentId)
            If id <> Guid.Empty Then
                If Alert.YesNo(Me, "Документ «" & name & "» (дата создания: " & CStr(created) & ") уже перенесён в реестр " & GetRegistryName(2) & "." & vbCrLf & vbCrLf & _
                    "Заменить его?") Then
                    BO.MailOutBO.Delete(id)
                Else
                    replace = False
                End If
            End If

            If replace Then
                Dim mailNumber As String = BO.MailOutBO.GetNextMailNumber(_procedureId, Nothing)

                Dim ds As New MailOutDS
                Dim row As MailOutDS.MailOutRow = BO.MailOutBO.NewMailOutRow(ds)
                Dim table As MailOutDS.MailOutDataTable = ds.MailOut

                DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(_procedureId), DBCommon.DBTypeEnum.Guid)

                DBCommon.SetDbValue(row, "is_list", "False", DBCommon.DBTypeEnum.Boolean)

                ' For this template the caller's name is ignored and a fixed petition title is
                ' stored instead. That title begins with the word the regex further down looks
                ' for.
                If templateId.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then
                    DBCommon.SetDbValue(row, "document_name", "Ходатайство об истребовании у должника документов и сведений об имеющемся имуществе", DBCommon.DBTypeEnum.string)
                Else
                    DBCommon.SetDbValue(row, "document_name", name, DBCommon.DBTypeEnum.string)
                End If

                DBCommon.SetDbValue(row, "send_date", Util.GetDate(created.Date, Util.DateFormat.Sql), DBCommon.DBTypeEnum.Date)
                DBCommon.SetDbValue(row, "mail_number", mailNumber, DBCommon.DBTypeEnum.string)
                DBCommon.SetDbValue(row, "receipt_date", String.Empty, DBCommon.DBTypeEnum.string)
                DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(sourceDocumentId), DBCommon.DBTypeEnum.Guid)

                DBCommon.SetDbValue(row, "sender", senderName, DBCommon.DBTypeEnum.string)
                DBCommon.SetDbValue(row, "sender_address", senderAddress, DBCommon.DBTypeEnum.string)

                Dim newId As Guid
                Dim sr As New System.Text.StringBuilder

                ' Three template ids build a report phrase that starts with "Направлено
                ' ходатайство" and ends with senderName. Any other template leaves sr empty.
                If templateId.Equals(New Guid("00002949-0000-0000-0000-000000000000")) Then
                    sr.Append("Направлено ходатайство об истребовании доказательств у третьих лиц в ")
                    sr.Append(senderName)
                ElseIf templateId.Equals(New Guid("0000294A-0000-0000-0000-000000000000")) Then
                    sr.Append("Направлено ходатайство об истребовании у должника документов и сведений ")
                    sr.AppendFormat("об имеющемся имуществе в {0}", senderName)
                ElseIf templateId.Equals(New Guid("0000294B-0000-0000-0000-000000000000")) Then
                    sr.Append("Направлено ходатайство об истребовании у должника банковских карт, ")
                    sr.Append("ценных бумаг, товарно-материальных ценностей и иных ценностей, ")
                    sr.AppendFormat("документов и сведений об имеющемся имуществе в {0}", senderName)
                End If

                ' include_report is True only when a phrase was built, and report_string is
                ' written only in that case.
                If sr.Length > 0 Then
                    DBCommon.SetDbValue(row, "include_report", CStr(True), DBCommon.DBTypeEnum.Boolean)
                    DBCommon.SetDbValue(row, "report_string", sr.ToString(), DBCommon.DBTypeEnum.string)
                Else
                    DBCommon.SetDbValue(row, "include_report", CStr(False), DBCommon.DBTypeEnum.Boolean)
                End If

                ' Request types 1, 2 and 3 follow DBCommon template ids; every other template gets
                ' 0.
                Select Case templateId
                    Case DBCommon.GetGuid(DBCommon.TplDocumentID.RequestProperty), DBCommon.GetGuid(DBCommon.TplDocumentID.RequestPropertyExt)
                        DBCommon.SetDbValue(row, "type_request", CStr(1), DBCommon.DBTypeEnum.Int)
                    Case DBCommon.GetGuid(DBCommon.TplDocumentID.RequestTransport)
                        DBCommon.SetDbValue(row, "type_request", CStr(2), DBCommon.DBTypeEnum.Int)
                    Case DBCommon.GetGuid(DBCommon.TplDocumentID.RequestBank)
                        DBCommon.SetDbValue(row, "type_request", CStr(3), DBCommon.DBTypeEnum.Int)
                    Case Else
                        DBCommon.SetDbValue(row, "type_request", CStr(0), DBCommon.DBTypeEnum.Int)
                End Select

                ' This is a case-insensitive match at the start of the stored name, and it
                ' overrides the choice made above. Example: with template 294B the name becomes
                ' the fixed petition title, it matches, and type_request ends up as 32 whatever
                ' the Select picked.
                Dim petitionRegex As New System.Text.RegularExpressions.Regex("^ходатайство", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If petitionRegex.IsMatch(row.document_name) Then
                    DBCommon.SetDbValue(row, "type_request", (32).ToString(), DBCommon.DBTypeEnum.Int)
                End If

                ' This runs after every field above is set, so for its own template ids it
                ' overwrites the name, type_request, report fields and sender fields.
                ApplyRequestTemplate(row, templateId)

                ds.MailOut.AddMailOutRow(row)
                result = New ContactRef(row.mail_id, "________________")

                newId = BO.MailOutBO.Create(ds)

                ' The condition reduces to "setting off, or showDialog True". With the setting on
                ' and showDialog False, no dialog opens: the result takes the generated number and
                ' the creation is logged instead.
                If Not Settings.Instance.ASomeContactInPackage OrElse Settings.Instance.ASomeContactInPackage AndAlso showDialog <> False Then
                    If actions = 1 AndAlso newId <> Guid.Empty Then
                        Dim dlg As New MailIn.DictionaryMeasureDialog(_procedureId, newId, Guid.Empty, Nothing, False, True)
                        If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                            result = New ContactRef(row.mail_id, dlg.txtMailNumber.Text)
                        Else
                            ' Cancelling works as in RegisterOrderDocument: the new record is
                            ' deleted and Guid.Empty is returned.
                            BO.MailOutBO.Delete(newId)
                            result = New ContactRef(Guid.Empty, "________________")
                        End If
                    End If
                Else
                    ' Only this branch returns the real mail number without user input.
                    result = New ContactRef(row.mail_id, mailNumber)
                    LogMailCreation(row)
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Turns the row into a request to the debtor, but only for the four listed template ids; any
    ''' other id leaves the row untouched. Because it is Public, it can be applied to any MailOut
    ''' row.
    ''' </summary>
    Public Sub ApplyRequestTemplate(ByVal r_Row As MailOutDS.MailOutRow, ByVal templateId As Guid)

        If New List(Of Guid) From {New Guid("0000288B-0000-0000-0000-000000000000"), _
                                   New Guid("000028B1-0000-0000-0000-000000000000"), _
                                   New Guid("00002970-0000-0000-0000-000000000000"), _
                                   New Guid("00002971-0000-0000-0000-000000000000")}.Contains(templateId) Then

            ' Takes the first Deptor row loaded for CurrentGartaroState.DebtorID, so a debtor
            ' record has to exist.
            Dim debtorArbitr As DeptorDS.DeptorRow = BO.DeptorBO.GetById(CurrentGartaroState.DebtorID).Deptor(0)
            Dim pod As New Hashing.RequestDescriptionBuilder(CurrentGartaroState.ProcedureID, CurrentGartaroState.ProcedureID)

            ' From here the document name, request type and report text no longer depend on what
            ' RegisterOutgoingDocument set.
            r_Row.document_name = "Запрос должнику"
            r_Row.type_request = CStr(DBCommon.RequestTypeEnum.DataTM)
            r_Row.include_report = True
            r_Row.report_string = pod.BuildRequestDescription(DBCommon.RequestTypeEnum.DataTM, String.Empty, String.Empty, Hashing.RequestDescriptionBuilder.DebtorRelation.None, False, False)
            ' The sender fields are filled from the debtor's name and address, replacing the
            ' senderName and senderAddress the caller passed in.
            r_Row.sender = StringUtils.FullName(debtorArbitr.first_name, debtorArbitr.middle_name, debtorArbitr.last_name)
            r_Row.sender_address = StringUtils.GetFullAddress(debtorArbitr.post_index, debtorArbitr.region1, debtorArbitr.city, debtorArbitr.a_address)
        End If

    End Sub

    ''' <summary>
    ''' Builds the one-line, comma-separated summary used in the creation log. Example: "Номер исх.
    ''' 7, Запрос должнику, получатель …, дата отправки …". The report flag and the quoted report
    ''' text are appended only when include_report is set.
    ''' </summary>
    Public Function DescribeMailOut(ByVal r_Row As MailOutDS.MailOutRow) As String
        Dim result As String = String.Empty
        result = result & "Номер исх. " & r_Row.mail_number
        result = result & ", " & r_Row.document_name
        result = result & ", получатель " & r_Row.sender
        ' ToShortDateString follows the current culture, so the logged date format depends on it.
        result = result & ", дата отправки " & r_Row.send_date.ToShortDateString()
        If r_Row.include_report Then
            result &= ", установлен признак отображения в отчёте"
            result = result & ", формулировка для отчёта: """ & r_Row.report_string & """"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes one creation log entry for the row, attributed to the current user and procedure, and
    ''' saves it to the database at once.
    ''' </summary>
    Private Sub LogMailCreation(ByVal r_Row As MailOutDS.MailOutRow)
        Dim logs As New LogsController()
        logs.AddLogsToRow(r_Row, "Создана запись ", DescribeMailOut(r_Row), GartaroState.CurrentUser.Id, _procedureId)
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Works the same way as RegisterOrderDocument, but uses MailOtherBO and document type 5, the
    ''' other-correspondence registry.
    ''' </summary>
    Private Function RegisterOtherDocument(ByVal sourceDocumentId As Guid, ByVal name As String, ByVal created As DateTime, ByVal actions As Integer) As ContactRef
        Dim result As ContactRef = Nothing
        Dim replace As Boolean = True
        Dim id As Guid = BO.MailOtherBO.FindDocument(sourceDocumentId)
        If id <> Guid.Empty Then
            If Alert.YesNo(Me, "Документ «" & name & "» (дата создания: " & created.ToString() & ") уже перенесён в реестр " & GetRegistryName(5) & "." & vbCrLf & vbCrLf & _
                "Заменить его?") Then
                BO.MailOtherBO.Delete(id)
            Else
                replace = False
            End If
        End If

        If replace Then
            Dim mailNumber As Long = BO.MailOtherBO.GetNextMailNumber(_procedureId)

            Dim ds As New MailOtherDS
            Dim row As MailOtherDS.MailOtherRow = BO.MailOtherBO.NewMailOtherRow(ds)
            Dim table As MailOtherDS.MailOtherDataTable = ds.MailOther

            DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(_procedureId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(row, "document_name", name, DBCommon.DBTypeEnum.string)
            DBCommon.SetDbValue(row, "send_date", Util.GetDate(created.Date, Util.DateFormat.Sql), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "mail_number", mailNumber.ToString(), DBCommon.DBTypeEnum.string)
            DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(sourceDocumentId), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(row, "document_type", (5).ToString(), DBCommon.DBTypeEnum.SmallInt)

            table.AddMailOtherRow(row)
            result = New ContactRef(row.mail_id, "________________")

            Dim newId As Guid = BO.MailOtherBO.Create(ds)
            If actions = 1 AndAlso newId <> Guid.Empty Then
                Dim dlg As New MailIn.MailOtherDialog(_procedureId, newId, 5, Guid.Empty, False)
                If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                    result = New ContactRef(row.mail_id, dlg.txtMailNumber.Text)
                Else
                    BO.MailOtherBO.Delete(newId)
                    result = New ContactRef(Guid.Empty, "________________")
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Maps registry type codes 1 to 5 to the Russian registry names used in the alerts. Any other
    ''' code returns Nothing, which VB concatenation turns into empty text.
    ''' </summary>
    Private Function GetRegistryName(ByVal Type As Integer) As String
        Select Case Type
            Case 3
                Return "соглашений"
            Case 1
                Return "входящей корреспонденции"
            Case 2
                Return "исходящей корреспонденции"
            Case 4
                Return "приказов"
            Case 5
                Return "прочей корреспонденции"
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Collects every grid row that is selected or is the current row, so the current row counts
    ''' even when nothing is highlighted. Each index is visited once, so no row is added twice.
    ''' </summary>
    Private Function GetSelectedRows(ByVal grid As DataGrid) As List(Of ProcedureRecord)
        Dim table As DataTable
        Dim result As New List(Of ProcedureRecord)
        ' Assumes the grid is bound directly to a DataTable whose rows are DocumentArchiveRow; the
        ' cast inside the loop relies on this too.
        table = CType(grid.DataSource, DataTable)
        For i As Integer = 0 To table.Rows.Count - 1
            If grid.IsSelected(i) OrElse grid.CurrentRowIndex = i Then
                Dim row As DocumentArchiveDS.DocumentArchiveRow = CType(table.Rows(i), DocumentArchiveDS.DocumentArchiveRow)
                ' The loop index i is stored in the ProcedureRecord as the row's position.
                result.Add(New ProcedureRecord(i, row.row_id, row.document_name, row.d_name, row.type, row.last_updated, row.manproc_id, row.action_id, row.document_id, row.date_created))
            End If
        Next
        Return result
    End Function

#End Region

    ''' <summary>
    ''' True when DocumentId, converted to a Long, is one of the listed values or falls in the
    ''' inclusive range 10596 to 10600.
    ''' </summary>
    Protected ReadOnly Property IsRecepientCourt() As Boolean
        Get
            Dim rec As Long = Util.ConvertGuidToLong(DocumentId)
            Select Case rec
                Case 10050, 10163, 10257, 10422, 10446, 10550, 10551, 10596 To 10600
                    Return True
                Case Else
                    Return False
            End Select
        End Get

    End Property

End Class
End Namespace
