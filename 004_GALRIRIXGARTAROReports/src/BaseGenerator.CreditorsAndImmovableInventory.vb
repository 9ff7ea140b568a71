' Builds report fragments for a manager procedure. Creditor lists come out as XML strings of
' creditor elements, each holding a name and an address, and there is one for each distinct
' contact. Current creditor claims, appeals and the debtor's immovable property are written into
' HTML tables. Smaller helpers return procedure dates and the debtor's name in other grammatical
' cases. All of them read inherited state: ManProcID, DeptorID, ProcedureID, ManagerProcedureCache
' and DeptorCache, and the cache-based helpers index row 0 without checking it. The HTML builders
' append to a StringBuilder that the caller owns, so the order of calls decides the layout of the
' table.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Collections.Generic
Imports System.Text
Imports Slepov.Russian.Morpher
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Model.PersonalItem
Imports GALRIRIX.GARTARO.Model.Procedures

Partial Public MustInherit Class BaseGenerator

#Region " Constants "

#End Region

#Region " Variables "

#End Region

#Region " Public variables "

#End Region

#Region " Properties "

#End Region

#Region " Ďóáëč÷íűĺ ńâîéńňâŕ "

#End Region

#Region " Private methods "

#End Region

#Region " Protected methods "

    ''' <summary>
    ''' Returns the creditors in the registry of procedure ManProcID whose queue is 3 or 10 and
    ''' whose part is 1, 2 or 4, ordered by name. With no matching rows the result is the bare root
    ''' element.
    ''' </summary>
    Protected Function GetDeclaredDemand() As String

        Dim registry As New CreditorRegistryDS
        CreditorBO.GetListInRegistry(ManProcID, registry)

        ' The filter is a DataTable.Select expression, so queue and part must be columns of the
        ' CreditorRegistry table.
        Dim statement As String = String.Format("queue in (3, {0}) and part in (1, 2, 4)", 10)

        Dim sortedList = From item As System.Data.DataRow In registry.CreditorRegistry.Select(statement) _
                         Order By CType(item, CreditorRegistryDS.CreditorRegistryRow)._name _
                         Ascending Select item

        Dim item_ As CreditorRegistryDS.CreditorRegistryRow

        Dim xmlDocument As New System.Xml.XmlDocument
        Dim xmlRoot As System.Xml.XmlNode = xmlDocument.CreateElement("creditors")
        xmlDocument.AppendChild(xmlRoot)
        ' Keeps the contact ids already written so each contact appears once. Because the rows are
        ' sorted, the entry kept is the alphabetically first row for that contact.
        ' ArrayList.IndexOf compares with Equals, so boxed ids match by value.
        Dim list As New ArrayList
        For Each item_ In sortedList
            If list.IndexOf(item_.contact_id) = -1 Then
                Dim element As System.Xml.XmlNode = xmlDocument.CreateElement("creditor")
                'create name
                Dim child As System.Xml.XmlNode = xmlDocument.CreateElement("name")
                child.InnerText = item_._name
                element.AppendChild(child)
                'create address
                child = xmlDocument.CreateElement("address")
                child.InnerText = StringUtils.Address(item_._post_index, item_._region1, item_._city, item_._a_address, StringUtils.AddressForm.Full)
                element.AppendChild(child)

                xmlRoot.AppendChild(element)
                list.Add(item_.contact_id)
            End If
        Next
        ' InnerXml gives the markup without an XML declaration.
        Return xmlDocument.InnerXml

    End Function

    ''' <summary>
    ''' Same XML shape as GetDeclaredDemand, but built from every contact bound to DeptorID. There
    ''' is no filter or sort, and names come from ContactBO.GetFullName instead of the registry's
    ''' name column.
    ''' </summary>
    Protected Function GetCreditors_of_Debtor() As String

        Dim creditorsDS As ContactDS = CreditorBO.GetByDeptorIdBinded(DeptorID, "")

        Dim xmlDocument As New System.Xml.XmlDocument
        Dim xmlRoot As System.Xml.XmlNode = xmlDocument.CreateElement("creditors")
        xmlDocument.AppendChild(xmlRoot)
        Dim list As New ArrayList
        ' Select() with no arguments returns all rows in their stored order, so on duplicate
        ' contact ids the first stored row wins.
        For Each item As ContactDS.ContactRow In creditorsDS.Contact.Select()

            If list.IndexOf(item.contact_id) = -1 Then
                Dim element As System.Xml.XmlNode = xmlDocument.CreateElement("creditor")
                'create name
                Dim child As System.Xml.XmlNode = xmlDocument.CreateElement("name")
                child.InnerText = ContactBO.GetFullName(item)
                element.AppendChild(child)
                'create address
                child = xmlDocument.CreateElement("address")
                child.InnerText = StringUtils.Address(item.post_index, item.region1, item.city, item.a_address, StringUtils.AddressForm.Full)
                element.AppendChild(child)

                xmlRoot.AppendChild(element)
                list.Add(item.contact_id)
            End If
        Next
        Return xmlDocument.InnerXml

    End Function

    ''' <summary>
    ''' Fills the caller's builder with the foundation text of the first cached procedure row; the
    ''' flag is passed through unchanged.
    ''' </summary>
    Private Sub GetCourtVerdictText(ByVal foundation As StringBuilder, Optional ByVal isByBeginFoundation As Boolean = True)
        ManagerProcedureBO.GetFoundation(ManagerProcedureCache.ManagerProcedure(0), foundation, isByBeginFoundation)
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Maps a placeholder key to a short-date string from the first cached procedure row. It
    ''' returns String.Empty for an unknown key or when the cache is missing or has no rows.
    ''' </summary>
    Protected Function GetDataProcedureN(ByVal opt As String) As String
        Dim managerProcedure = Me.ManagerProcedureCache
        If (managerProcedure IsNot Nothing) AndAlso (managerProcedure.ManagerProcedure.Count > 0) Then
            Select Case opt
                Case "PROCEDUREN_START" : Return Util.GetDate(managerProcedure.ManagerProcedure(0).procedure_start, Util.DateFormat.ShortDate)
                Case "PROCEDUREN_FINISH" : Return Util.GetDate(managerProcedure.ManagerProcedure(0).procedure_finish, Util.DateFormat.ShortDate)
                Case "PROCEDUREN_CONTINUE"
                    ' A null continuation date is shown as "-" rather than an empty string, so the
                    ' placeholder is never left blank.
                    If managerProcedure.ManagerProcedure(0).Isprocedure_continueNull Then Return "-" Else Return Util.GetDate(managerProcedure.ManagerProcedure(0).procedure_continue, Util.DateFormat.ShortDate)
            End Select
        End If
        Return String.Empty
    End Function

    Public ReadOnly Property IsDocFinReport(ByVal DocumentID As Guid) As Boolean
        Get
            ' True only for these four document ids. Each long is turned into a Guid by
            ' Util.ConvertLongToGuid before the comparison.
            Return DocumentID = Util.ConvertLongToGuid(186) OrElse DocumentID = Util.ConvertLongToGuid(187) OrElse DocumentID = Util.ConvertLongToGuid(207) OrElse DocumentID = Util.ConvertLongToGuid(221)
        End Get

    End Property

    ''' <summary>
    ''' Joins first, middle and last name via StringUtils.FullName, then converts the whole string
    ''' with Padezh.Rodit.
    ''' </summary>
    Private Function GetDeptorNameRodPadezh() As String
        Dim firstPadezhName As String
        Dim currentName As String
        Dim deptorRow As DeptorDS.DeptorRow = DeptorCache.Deptor(0)
        currentName = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
        firstPadezhName = StringUtils.GetTextToPadezh(currentName, Padezh.Rodit)
        Return firstPadezhName
    End Function

    ''' <summary>
    ''' Same as GetDeptorNameRodPadezh, but with Padezh.Ditel.
    ''' </summary>
    Private Function GetDeptorNameDatPadezh() As String
        Dim firstPadezhName As String
        Dim currentName As String
        Dim deptorRow As DeptorDS.DeptorRow = DeptorCache.Deptor(0)
        currentName = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
        firstPadezhName = StringUtils.GetTextToPadezh(currentName, Padezh.Ditel)
        Return firstPadezhName
    End Function

    ''' <summary>
    ''' Parses the full name with the Morpher Склонятель and returns its Дательный form. When
    ''' Проанализировать returns Nothing, the undeclined name is returned instead.
    ''' </summary>
    Private Function GetDeptorNameDative() As String
        Dim Name As String
        Dim deptorRow As DeptorDS.DeptorRow = DeptorCache.Deptor(0)
        Name = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
        Dim nameObj As IСклоняемое = New Склонятель().Проанализировать(Name)
        If nameObj IsNot Nothing Then
            Return nameObj.Дательный
        End If
        Return Name
    End Function

' BaseGenerator.TotalsAndBudget.vb holds the GetDeptorAddress that the generators call (empty-safe, short form); this copy stays out.
#If False Then
    ''' <summary>
    ''' Prefers the first address set and falls back to the second set only when the first formats
    ''' to an empty string.
    ''' </summary>
    Private Function GetDeptorAddress() As String
        Dim deptorRow = DeptorCache.Deptor(0)
        Dim address As String = StringUtils.Address(deptorRow.post_index, deptorRow.region1, deptorRow.city, deptorRow.a_address, StringUtils.AddressForm.Full)
        Dim address2 As String = StringUtils.Address(deptorRow.post_index2, deptorRow.region2, deptorRow.city2, deptorRow.a_address2, StringUtils.AddressForm.Full)
        If address = String.Empty Then
            Return address2
        Else
            Return address
        End If
    End Function
#End If


#End Region

#Region " Äámŕąńíĺńó "

#End Region

#Region " Äóíęöčč "
    ''' <summary>
    ''' Appends one HTML row per current claim whose state has the bit for the given queue, then a
    ''' total row. The queue's claim total and paid total are added to sum and sumHis, so a caller
    ''' can run several queues and keep grand totals.
    ''' </summary>
    Private Sub FillQueueRegistryCurrent(ByVal queue As QueueRegistryCur, ByVal htmltable As StringBuilder, ByRef sum As Decimal, ByRef sumHis As Decimal)

        Dim Registry As New CreditorRegistryDS
        CreditorClaimBO.GetListCurrent(ManProcID, Registry, 0, False)

        ' The procedure row is loaded fresh here rather than taken from ManagerProcedureCache, and
        ' its row 0 must exist.
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0)

        ' When the thousands-unit setting for this procedure kind is on, every amount is divided
        ' by 1000 and shown with three decimals. For example, 12345.6 prints as 12.346.
        Dim multipler As Integer = 1
        Dim format As String = "{0:0.00}"
        ' AndAlso binds tighter than OrElse, so the test reads (not physical and AIsUnitThousand)
        ' or (physical and AIsUnitThousandPhysical).
        If (Not DBCommon.ProcedureForPhysical(Me.ProcedureID) AndAlso Settings.Instance.AIsUnitThousand OrElse DBCommon.ProcedureForPhysical(Me.ProcedureID) AndAlso Settings.Instance.AIsUnitThousandPhysical) Then
            multipler = 1000
            format = "{0:0.000}"
        End If

        Dim totalSum As Decimal = 0, totalHisSumTable As Decimal = 0
        Dim index As Integer = 0
        ' GetItemBitState checks the queue bit inside the claim's integer state, so one claim can
        ' appear under more than one queue.
        For Each claim As CreditorRegistryDS.CreditorClaimRow In Registry.CreditorClaim.Where(Function(i) StringUtils.GetItemBitState(CInt(i.state), queue) = True)
            htmltable.Append("<tr>")
            index = index + 1
            htmltable.Append("<td align=""center"">" & index & ".</td>")
            Dim name As String
            name = claim._name
            ' The contact address is appended to the name only when it is non-empty, which avoids
            ' a dangling comma.
            Dim address As String = ContactBO.GetContactAddress(claim._contact_id)
            If Not String.IsNullOrEmpty(address) Then
                name &= ", " & address
            End If
            htmltable.Append("<td>" & name & ".</td>")

            ' The stage column depends on whether the claim arrived before procedure_start. For
            ' non-physical procedures, an earlier date_in gives Наблюдение; a later or missing
            ' date_in gives Конкурсное производство. For the physical restructuring type the pair
            ' is Реструктуризация долгов / Реализация имущества. Any other physical type gets no
            ' stage cell.
            If (Not DBCommon.ProcedureForPhysical(managerProcedure.procedure_id)) Then
                If (Not claim.Isdate_inNull AndAlso managerProcedure.procedure_start > claim.date_in) Then
                    htmltable.Append("<td>" & "Наблюдение" & "</td>")
                Else
                    htmltable.Append("<td>" & "Конкурсное производство" & "</td>")
                End If
            ElseIf managerProcedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.НХП_Реструктуризация) Then
                If (Not claim.Isdate_inNull AndAlso managerProcedure.procedure_start > claim.date_in) Then
                    htmltable.Append("<td>" & "Реструктуризация долгов" & "</td>")
                Else
                    htmltable.Append("<td>" & "Реализация имущества" & "</td>")
                End If
            End If
            Dim commitment As New StringBuilder
            If Not String.IsNullOrEmpty(claim.commitment) Then commitment.Append(claim.commitment)
            ' Commitment and claim text are joined with a line break only when both are present.
            If Not String.IsNullOrEmpty(claim.claim) Then commitment.Append(IIf(commitment.Length <> 0, "<br/>", String.Empty) & claim.claim)
            htmltable.Append("<td>" & commitment.ToString() & "</td>")
            htmltable.Append("<td>" & claim.reason & "</td>")
            totalSum += claim.claim_sum

            htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(claim.claim_sum / multipler))) & "</td>")

            Dim claim_ch_DS As New CreditorRegistryDS
            ' Payments are the sum of the claim's history transactions as of now. A claim with no
            ' history gives zero paid.
            CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, Date.Now, claim_ch_DS, Nothing)
            Dim sumHistory As Decimal
            sumHistory = 0
            sumHistory = claim_ch_DS.CreditorClaimHistory.Aggregate(sumHistory, Function(total, history) total + history.transaction_sum)
            totalHisSumTable += sumHistory
            htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(sumHistory / multipler))) & "</td>")
            Dim rest = claim.claim_sum - sumHistory
            ' Overpayment is shown as zero rather than negative. For example, a claim of 1000 with
            ' 1200 paid displays 0.00.
            htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(IIf(rest / multipler < 0, 0, rest / multipler)))) & "</td>")
            htmltable.Append("</tr>")
        Next
        htmltable.Append("<tr>")
        ' The label spans 4 columns only for the НачисленаЖалоба procedure type, otherwise 5, so
        ' the three totals land in the last three cells.
        If managerProcedure.procedure_id <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.НХП_НачисленаЖалоба) Then
            htmltable.Append("<td colspan=""5"">ИТОГО</td>")
        Else
            htmltable.Append("<td colspan=""4"">ИТОГО</td>")
        End If
        htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(totalSum / multipler))) & "</td>")
        htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(totalHisSumTable / multipler))) & "</td>")
        ' The remaining total comes from the raw totals, not from the clamped row values. Rows
        ' with rests of -200 and 500 display 0 and 500, but the total shows 300.
        Dim restSum As Decimal = totalSum - totalHisSumTable
        htmltable.Append("<td align=""right"">" & CStr(String.Format(format, CDbl(IIf(restSum / multipler < 0, 0, restSum / multipler)))) & "</td>")
        htmltable.Append("</tr>")
        sum = sum + totalSum
        sumHis = sumHis + totalHisSumTable
    End Sub

    ''' <summary>
    ''' Opens an eight-column appeals table with a label row and a column-number row. The table is
    ''' left open for rows and for the caller's closing tag.
    ''' </summary>
    Private Shared Sub AddAppealTableHeader(ByRef htmlTable As StringBuilder)
        htmlTable.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
        htmlTable.Append("<tr>")
        htmlTable.Append("<td align=""center"" width=""16%"">Сведения о заявителе жалобы</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Содержание жалобы</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Квалификация правонарушения (статья)</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Орган (организация), рассмотревший жалобу и (или) принявший решение</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Дата рассмотрения</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">№ документа по итогам рассмотрения жалобы (протокол, судебный акт)</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Принятое решение</td>")
        htmlTable.Append("<td align=""center"" width=""12%"">Сведения о пересмотре принятого решения</td>")
        htmlTable.Append("</tr>")
        htmlTable.Append("<tr>")
        htmlTable.Append("<td align=""center"">1</td>")
        htmlTable.Append("<td align=""center"">2</td>")
        htmlTable.Append("<td align=""center"">3</td>")
        htmlTable.Append("<td align=""center"">4</td>")
        htmlTable.Append("<td align=""center"">5</td>")
        htmlTable.Append("<td align=""center"">6</td>")
        htmlTable.Append("<td align=""center"">7</td>")
        htmlTable.Append("<td align=""center"">8</td>")
        htmlTable.Append("</tr>")
    End Sub

    ''' <summary>
    ''' Stands in for the appeals when there are none: the message goes in the first cell and seven
    ''' empty cells keep the row at eight columns.
    ''' </summary>
    Private Shared Sub AddEmptyAppealTableRow(ByRef htmlTable As StringBuilder)
        htmlTable.Append("<tr>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append("Жалобы на действия арбитражного управляющего не поступали").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("<td>").Append("").Append("</td>")
        htmlTable.Append("</tr>")
    End Sub

    ''' <summary>
    ''' Writes one appeal as eight cells in header order, with null fields written as empty text.
    ''' </summary>
    Private Shared Sub AddAppealTableRow(ByVal appealItem As AppealItem, ByRef htmlTable As StringBuilder)
        htmlTable.Append("<tr>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.СведенияОЗаявителе), "", appealItem.СведенияОЗаявителе)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.СодержаниеЖалобы), "", appealItem.СодержаниеЖалобы)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.Статья), "", appealItem.Статья)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.СведенияОРассмотрении), "", appealItem.СведенияОРассмотрении)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.ДатаРассмотрения), "", appealItem.ДатаРассмотрения)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.НомерДокументаПоИтогам), "", appealItem.НомерДокументаПоИтогам)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.ПриятоеРешение), "", appealItem.ПриятоеРешение)).Append("</td>")
        htmlTable.Append("<td style=""font-size: 8pt;"">").Append(IIf(String.IsNullOrEmpty(appealItem.СведенияОПересмотре), "", appealItem.СведенияОПересмотре)).Append("</td>")
        htmlTable.Append("</tr>")
    End Sub

    ''' <summary>
    ''' Deserializes the procedure's personal-item JSON and renders its Immovable section as a
    ''' five-column table. Five categories follow in a fixed order: land, homes, apartments,
    ''' garages, other.
    ''' </summary>
    Public Function GetInventoryImmovableTable() As String

        Dim PersonalItem As New PersonalItemAdapter(ManProcID, Guid.Empty, "")

        Dim js As New JavaScriptSerializer()
        ' DeserializeObject yields Dictionary(Of String, Object) for JSON objects and Object() for
        ' arrays. A missing key such as Data, Immovable or a category throws KeyNotFoundException.
        Dim dict = DirectCast(js.DeserializeObject(PersonalItem.Json), Dictionary(Of String, Object))

        Dim Data = DirectCast(dict("Data"), Dictionary(Of String, Object))

        Dim arrImmovable = DirectCast(Data("Immovable"), Dictionary(Of String, Object))

        Dim sb As New StringBuilder()
        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">" &
                  "<tr>" &
                  "<td colspan=""5"" align=""center""><b>Недвижимое имущество</b></td>" &
                  "</tr>")
        sb.Append("<tr>" &
                  "<td align=""center"">Вид и наименование имущества</td>" &
                  "<td align=""center"">Вид собственности</td>" &
                  "<td align=""center"">Место нахождение (адрес)</td>" &
                  "<td align=""center"">Площадь (кв. м)</td>" &
                  "<td align=""center"">Сведения о залоге и залогодержателе</td>" &
                  "</tr>")


        ' Length is resolved late-bound on the category's array. A non-empty category gets a
        ' heading row with blank cells followed by its items; an empty one gets a single row with
        ' dashes in every data column.
        If arrImmovable("Land").Length > 0 Then
            'Земельные участки:
            sb.Append("<tr>" &
                      "<td>Земельные участки:</td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "</tr>")

            ' Items look up their pledge holder in the shared Data("Mortgagee") array.
            GetElementForImmovableTable(arrImmovable("Land"), Data("Mortgagee"), sb)

        Else
            sb.Append("<tr>" &
                      "<td>Земельные участки:</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "</tr>")
        End If

        If arrImmovable("Home").Length > 0 Then
            'Жилые дома, дачи:
            sb.Append("<tr>" &
                      "<td>Жилые дома, дачи:</td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "</tr>")

            GetElementForImmovableTable(arrImmovable("Home"), Data("Mortgagee"), sb)

        Else
            sb.Append("<tr>" &
                      "<td>Жилые дома, дачи:</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "</tr>")
        End If

        If arrImmovable("Apartments").Length > 0 Then
            'Квартиры:
            sb.Append("<tr>" &
                      "<td>Квартиры:</td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "</tr>")

            GetElementForImmovableTable(arrImmovable("Apartments"), Data("Mortgagee"), sb)

        Else
            sb.Append("<tr>" &
                      "<td>Квартиры:</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "</tr>")
        End If

        If arrImmovable("Garages").Length > 0 Then
            'Гаражи:
            sb.Append("<tr>" &
                      "<td>Гаражи:</td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "</tr>")

            GetElementForImmovableTable(arrImmovable("Garages"), Data("Mortgagee"), sb)

        Else
            sb.Append("<tr>" &
                      "<td>Гаражи:</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "</tr>")
        End If

        If arrImmovable("Other").Length > 0 Then
            'Иное недвижимое имущество:
            sb.Append("<tr>" &
                      "<td>Иное недвижимое имущество:</td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "<td></td>" &
                      "</tr>")

            GetElementForImmovableTable(arrImmovable("Other"), Data("Mortgagee"), sb)

        Else
            sb.Append("<tr>" &
                      "<td>Иное недвижимое имущество:</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "<td align=""center"">-</td>" &
                      "</tr>")
        End If
        ' The trailing empty paragraph separates the table from whatever the caller appends next.
        sb.Append("</table>")
        sb.Append("<p></p>")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Appends one row per item to sb: inventory text, kind, the address's "text" field, area
    ''' right-aligned, and the pledge holder's report text. It returns sb's entire content,
    ''' including rows written before the call, and GetInventoryImmovableTable ignores that return
    ''' value.
    ''' </summary>
    Public Function GetElementForImmovableTable(itemObject As Object, mortgageeObject As Object, sb As StringBuilder) As String

        For Each itemObj In itemObject
            Dim mortgagee_report As String = String.Empty
            ' Without a mortgageeId the pledge cell stays empty. When several mortgagees share the
            ' id, the last match in the array wins.
            If itemObj("mortgageeId") IsNot Nothing Then
                For Each mortgageeObj In mortgageeObject
                    If mortgageeObj("id") = itemObj("mortgageeId") Then
                        mortgagee_report = mortgageeObj("mortgagee_report")
                    End If
                Next
            End If
            ' Each item must carry an address object. A missing key or a non-object value throws
            ' here, before the row is written.
            Dim address = DirectCast(itemObj("address"), Dictionary(Of String, Object))

            sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td><td align=""right"">{3}</td><td>{4}</td></tr>",
                            itemObj("inventory_report"), itemObj("vid"), address("text"), itemObj("area"),
                            mortgagee_report)
        Next

        Dim html As String = sb.ToString()

        Return html
    End Function


#End Region

End Class
