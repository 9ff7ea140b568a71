' Builds report XML from data rows and from records loaded through the business objects, and turns
' it into Word or Excel documents through XSLT templates. Each public Print method creates a fresh
' document with GeneratorUtil.CreateXmlHeader and appends one element per row or per record field,
' mostly through appendTextNode, which wraps every value in a CDATA section. The method then hands
' the document and a template name to OpenWordXmlDocument or OpenExcelXmlDocument. Both pass it to
' XmlToDoc, which applies reports/<name>.xslt under the configured template root and returns the
' output bytes to GeneratorUtil. Many methods show a wait cursor, report exceptions through
' Common.Alert.Error and restore the cursor in Finally; PrintMassGroupsList, PrintDeptor,
' PrintCreditor, PrintContact, ManagerAssemblyPrint and PrintReestr have no Catch, so their
' failures reach the caller.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Xsl

Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

Namespace BO
''' <summary>
''' Every member is Shared and the class holds no fields, so calls are independent of each other.
''' Each Print method builds its own XmlDocument and lets it go once the template has been applied.
''' </summary>
Public Class ReportBO

#Region " Списки ведения "

    ''' <summary>
    ''' Prints the list of order letters: a "Header" element with the title "Приказы" (orders), then
    ''' one "mail" element per row with its position number, document name, letter number and send
    ''' date. Every element of rows must be a MailOrderDS.MailOrderRow; any other element makes the
    ''' For Each cast fail, and the Catch reports it. An empty list still produces a document
    ''' holding only the header.
    ''' </summary>
    Public Shared Sub PrintMailOrderList(ByVal rows As IList)
        ' Set before any work so the user sees the wait cursor during data access and the XSLT
        ' run; the Finally puts the default cursor back even when building or opening the report
        ' throws.
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, orderNode As XmlNode

            ' The same call, with an empty string and Guid.Empty, starts every report in this
            ' class; the root returned by GetXmlHeaderRoot is where all row elements go.
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            appendTextNode(xmldoc, rootNode, "Header", "Приказы")

            For Each row As MailOrderDS.MailOrderRow In rows
                orderNode = rootNode.AppendChild(xmldoc.CreateElement("mail"))
                ' The number is the row's position in rows plus one, found with IList.IndexOf, so
                ' the first row gets 1. The Integer reaches the String parameter through implicit
                ' conversion, so 3 becomes "3".
                appendTextNode(xmldoc, orderNode, "RecordNumber", rows.IndexOf(row) + 1)
                ' Null columns are skipped entirely, so the template sees a missing element rather
                ' than an empty one. The "]]>" replacement here is repeated inside appendTextNode;
                ' text that has already been escaped holds no "]]>", so the second pass changes
                ' nothing.
                If Not row.Isdocument_nameNull Then appendTextNode(xmldoc, orderNode, "document_name", row.document_name.Replace("]]>", "]] >"))
                If Not row.Ismail_numberNull Then appendTextNode(xmldoc, orderNode, "mail_number", row.mail_number)
                ' ToShortDateString uses the current culture's short date pattern, so the printed
                ' date follows the machine's regional settings.
                If Not row.Issend_dateNull Then appendTextNode(xmldoc, orderNode, "send_date", row.send_date.ToShortDateString)
            Next
            ' "MailOrderList" selects the reports/MailOrderList.xslt template; the empty file name
            ' is passed on to GeneratorUtil unchanged.
            OpenWordXmlDocument(xmldoc, "MailOrderList", "")
        Catch ex As Exception
            ' Failures from the cast, the XML building, the template lookup or the opening of the
            ' document all land here and are shown with the exception attached; nothing is
            ' rethrown.
            Common.Alert.Error("Ошибка при печати списка приказов", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as PrintMailOrderList, but with rows of MailOtherDS.MailOtherRow, the title
    ''' "Реестр прочих документов" (register of other documents) and the MailOtherList template.
    ''' </summary>
    Public Shared Sub PrintMailOtherList(ByVal rows As IList)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, orderNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            appendTextNode(xmldoc, rootNode, "Header", "Реестр прочих документов")

            For Each row As MailOtherDS.MailOtherRow In rows
                orderNode = rootNode.AppendChild(xmldoc.CreateElement("mail"))
                appendTextNode(xmldoc, orderNode, "RecordNumber", rows.IndexOf(row) + 1)
                If Not row.Isdocument_nameNull Then appendTextNode(xmldoc, orderNode, "document_name", row.document_name.Replace("]]>", "]] >"))
                If Not row.Ismail_numberNull Then appendTextNode(xmldoc, orderNode, "mail_number", row.mail_number)
                If Not row.Issend_dateNull Then appendTextNode(xmldoc, orderNode, "send_date", row.send_date.ToShortDateString)
            Next
            OpenWordXmlDocument(xmldoc, "MailOtherList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка прочих документов", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints the list of agreement letters for one debtor. DebtorName heads the document. Each row
    ''' puts the contact name under "contact" and the letter number under "dogovor_number", so the
    ''' template must read those tag names rather than the column names.
    ''' </summary>
    Public Shared Sub PrintMailAgreementList(ByVal rows As IList, ByVal DebtorName As String)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, agreementNode, Node_Name As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            ' Built by hand rather than through appendTextNode, but with the same CDATA wrapping
            ' and "]]>" escaping. A Nothing DebtorName throws at Replace, and the Catch below
            ' reports it.
            Node_Name = xmldoc.CreateElement("DebtorName")
            ' Setting InnerXml to the CDATA section's OuterXml re-parses that markup, leaving one
            ' CDATA child that holds the escaped name.
            Node_Name.InnerXml = xmldoc.CreateCDataSection(DebtorName.Replace("]]>", "]] >")).OuterXml
            rootNode.AppendChild(Node_Name)

            For Each row As MailAgreementDS.MailAgreementRow In rows
                agreementNode = rootNode.AppendChild(xmldoc.CreateElement("mail"))
                appendTextNode(xmldoc, agreementNode, "RecordNumber", rows.IndexOf(row) + 1)

                If Not row.Iscontact_nameNull Then appendTextNode(xmldoc, agreementNode, "contact", row.contact_name.Replace("]]>", "]] >"))
                If Not row.Isdocument_nameNull Then appendTextNode(xmldoc, agreementNode, "document_name", row.document_name.Replace("]]>", "]] >"))
                If Not row.Ismail_numberNull Then appendTextNode(xmldoc, agreementNode, "dogovor_number", row.mail_number)
                If Not row.Issend_dateNull Then appendTextNode(xmldoc, agreementNode, "send_date", row.send_date.ToShortDateString)
            Next
            OpenWordXmlDocument(xmldoc, "MailAgreementList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка договоров", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints outgoing letters: sender, name, number, send and receipt dates, and whether the
    ''' letter belongs to a postal registry. Unlike the order and other-document lists, it writes no
    ''' Header element.
    ''' </summary>
    Public Shared Sub PrintMailOutList(ByVal rows As IList)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, mailNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As MailOutDS.MailOutRow In rows
                mailNode = rootNode.AppendChild(xmldoc.CreateElement("mail"))
                appendTextNode(xmldoc, mailNode, "RecordNumber", rows.IndexOf(row) + 1)
                ' Sender and document name are not escaped here; appendTextNode does the "]]>"
                ' replacement for them.
                If Not row.IssenderNull Then appendTextNode(xmldoc, mailNode, "sender", row.sender)
                If Not row.Isdocument_nameNull Then appendTextNode(xmldoc, mailNode, "document_name", row.document_name)
                If Not row.Ismail_numberNull Then appendTextNode(xmldoc, mailNode, "mail_number", row.mail_number)
                If Not row.Issend_dateNull Then appendTextNode(xmldoc, mailNode, "send_date", row.send_date.ToShortDateString)
                If Not row.Isreceipt_dateNull Then appendTextNode(xmldoc, mailNode, "receipt_date", row.receipt_date.ToShortDateString)
                ' Letters in a postal registry (their mail_registry_id names it) are marked "Включено", all others "Не включено".
                appendTextNode(xmldoc, mailNode, "registry", IIf(Not row.Ismail_registry_idNull, "Включено", "Не включено"))
            Next
            OpenWordXmlDocument(xmldoc, "MailOutList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка исходящей корреспонденции", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints incoming letters with the same fields as PrintMailOutList minus the registry mark;
    ''' rows must be MailDS.MailInRow.
    ''' </summary>
    Public Shared Sub PrintMailInList(ByVal rows As IList)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, mailNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As MailDS.MailInRow In rows
                mailNode = rootNode.AppendChild(xmldoc.CreateElement("mail"))
                appendTextNode(xmldoc, mailNode, "RecordNumber", rows.IndexOf(row) + 1)
                If Not row.IssenderNull Then appendTextNode(xmldoc, mailNode, "sender", row.sender)
                If Not row.Isdocument_nameNull Then appendTextNode(xmldoc, mailNode, "document_name", row.document_name)
                If Not row.Ismail_numberNull Then appendTextNode(xmldoc, mailNode, "mail_number", row.mail_number)
                If Not row.Issend_dateNull Then appendTextNode(xmldoc, mailNode, "send_date", row.send_date.ToShortDateString)
                If Not row.Isreceipt_dateNull Then appendTextNode(xmldoc, mailNode, "receipt_date", row.receipt_date.ToShortDateString)
            Next
            OpenWordXmlDocument(xmldoc, "MailInList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка входящей корреспонденции", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints receivables: one "debt" element per row with number, debtor name and address, sum,
    ''' date and a state text. Unlike the mail lists, no RecordNumber is written; DebtNumber is the
    ''' only number.
    ''' </summary>
    Public Shared Sub PrintDeptorsDebtList(ByVal rows As IList)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, debtNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As DeptorsDebtDS.DeptorsDebtRow In rows
                debtNode = rootNode.AppendChild(xmldoc.CreateElement("debt"))
                If Not row.IsDebtNumberNull Then appendTextNode(xmldoc, debtNode, "DebtNumber", row.DebtNumber.ToString)
                If Not row.IsDebitorNameNull Then appendTextNode(xmldoc, debtNode, "DebitorName", row.DebitorName)
                If Not row.IsDebitorAddressNull Then appendTextNode(xmldoc, debtNode, "DebitorAddress", row.DebitorAddress)
                ' "0.00" keeps exactly two decimals, uses the current culture's decimal separator
                ' and adds no grouping. For example, 1234.5 prints as 1234.50, or 1234,50 under a
                ' comma culture.
                If Not row.IsSummNull Then appendTextNode(xmldoc, debtNode, "Summ", row.Summ.ToString("0.00"))
                If Not row.IsDebtDateNull Then appendTextNode(xmldoc, debtNode, "DebtDate", row.DebtDate.ToShortDateString)
                If Not row.IsDebtStatusNull Then
                    ' 0 maps to "Не погашена" (not repaid), 1 to "Взыскана" (recovered) and 2 to
                    ' "Списана" (written off). Any other code matches no Case, so the row simply
                    ' gets no State element.
                    Select Case row.DebtStatus
                        Case 0 : appendTextNode(xmldoc, debtNode, "State", "Не погашена")
                        Case 1 : appendTextNode(xmldoc, debtNode, "State", "Взыскана")
                        Case 2 : appendTextNode(xmldoc, debtNode, "State", "Списана")
                    End Select
                End If
            Next
            OpenWordXmlDocument(xmldoc, "DeptorsDebtList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка дебиторской задолженности", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints property held by third parties. Each row also becomes a "debt" element, the same
    ''' element name the receivables list uses, holding number, name, owner, the estimated price
    ''' formatted "0.00", and the note.
    ''' </summary>
    Public Shared Sub PrintDeptorsPropertyList(ByVal rows As IList)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, debtNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As DeptorsPropertyDS.DeptorsPropertyRow In rows
                debtNode = rootNode.AppendChild(xmldoc.CreateElement("debt"))
                If Not row.IsPropNumberNull Then appendTextNode(xmldoc, debtNode, "PropNumber", row.PropNumber.ToString)
                If Not row.IsPropNameNull Then appendTextNode(xmldoc, debtNode, "PropName", row.PropName)
                If Not row.IsPropOwnerNull Then appendTextNode(xmldoc, debtNode, "PropOwner", row.PropOwner)
                If Not row.IsPropPriceEstimationNull Then appendTextNode(xmldoc, debtNode, "PropPriceEstimation", row.PropPriceEstimation.ToString("0.00"))
                If Not row.IsPropNoteNull Then appendTextNode(xmldoc, debtNode, "PropNote", row.PropNote)
            Next
            OpenWordXmlDocument(xmldoc, "DeptorsPropertyList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка имущества, находящегося у третьих лиц", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Prints the contact list: each row's ContactFullName goes under "lastname" and
    ''' ContactTypeName under "description". In DEBUG builds the Try, Catch and Finally are compiled
    ''' out, so exceptions reach the caller. In other builds exceptions are reported and the cursor
    ''' is reset to default, although this method never sets the wait cursor.
    ''' </summary>
    Public Shared Sub PrintContactList(ByVal rows As IList)
#If Not DEBUG Then
        Try
#End If
        Dim xmldoc As XmlDocument
        Dim rootNode, contactNode As XmlNode

        xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
        rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

        For Each row As ContactDS.ContactRow In rows
            contactNode = rootNode.AppendChild(xmldoc.CreateElement("contact"))
            appendTextNode(xmldoc, contactNode, "RecordNumber", rows.IndexOf(row) + 1)
            If Not row.IsContactFullNameNull Then appendTextNode(xmldoc, contactNode, "lastname", row.ContactFullName)
            If Not row.IsphoneNull Then appendTextNode(xmldoc, contactNode, "phone", row.phone)
            If Not row.IsContactTypeNameNull Then appendTextNode(xmldoc, contactNode, "description", row.ContactTypeName)
        Next
        OpenWordXmlDocument(xmldoc, "ContactList", "")
#If Not DEBUG Then
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка контрагентов", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Prints the item list as one "mass" element per row. Only rows with a real item id receive
    ''' quantity, prices and the comment line; the others carry just their number and name.
    ''' </summary>
    Public Shared Sub PrintMassList(ByVal rows As IList)
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, massNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As ItemListDS.ItemListRow In rows
                massNode = rootNode.AppendChild(xmldoc.CreateElement("mass"))
                appendTextNode(xmldoc, massNode, "RecordNumber", rows.IndexOf(row) + 1)

                If Not row.IsnameNull Then appendTextNode(xmldoc, massNode, "name", row.name)

                ' Rows whose item_id is Guid.Empty stop after the name.
                If row.item_id <> Guid.Empty Then
                    ' A zero or null quantity prints nothing, and the currency ("valuta") is
                    ' written only together with a quantity, so a currency never appears on its
                    ' own.
                    If Not row.IsquantityNull AndAlso row.quantity <> 0 Then
                        appendTextNode(xmldoc, massNode, "quantity", row.quantity.ToString)
                        ' The leading space is part of the printed text; a price_balance of 1500,
                        ' for example, prints as " 1500.00".
                        If Not row.IsvalutaNull Then appendTextNode(xmldoc, massNode, "valuta", " " + row.valuta)
                    End If

                    If Not row.Isprice_balanceNull Then appendTextNode(xmldoc, massNode, "price_balance", " " + row.price_balance.ToString("0.00"))
                    If Not row.Isprice_estimationNull Then appendTextNode(xmldoc, massNode, "price_estimation", " " + row.price_estimation.ToString("0.00"))

                    ' Collects the note and the item flags. Each part is prefixed with the
                    ' delimiter, and the first delimiter is cut off at the end. For example,
                    ' comment "Ремонт" with item_sold set gives "<br/>Ремонт<br/>Продано", which
                    ' is written as "Ремонт<br/>Продано". With no parts, the comment element is
                    ' left out.
                    Dim commentState As String = String.Empty
                    ' The delimiter is plain text inside a CDATA section, not an XML element, so
                    ' the template receives the characters "<br/>" literally.
                    Dim delim As String = "<br/>"
                    If Not row.IscommentNull Then commentState = commentState + delim + row.comment
                    ' "Не включено в КМ" (not included in КМ), "Залог" (pledge) and "Продано"
                    ' (sold) are added only when their flag is non-null and True, always in this
                    ' order.
                    If Not row.Isitem_excludeNull AndAlso row.item_exclude Then commentState = commentState + delim + "Не включено в КМ"
                    If Not row.Isitem_depositNull AndAlso row.item_deposit Then commentState = commentState + delim + "Залог"
                    If Not row.Isitem_soldNull AndAlso row.item_sold Then commentState = commentState + delim + "Продано"
                    If commentState <> String.Empty Then appendTextNode(xmldoc, massNode, "comment", commentState.Substring(delim.Length))
                End If
            Next

            OpenWordXmlDocument(xmldoc, "MassList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка объектов  конкурсной массы", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints a summary of the items per group for one manager procedure. Groups other than GR_NDS,
    ''' GR_BANKROLL and GR_ALL are totalled over four price columns. GR_NDS and GR_BANKROLL are then
    ''' totalled by item_sum in a separate section. Each section is followed by its own "Итого:"
    ''' (total) row. There is no Try, so failures go to the caller, and no wait cursor is shown.
    ''' </summary>
    Public Shared Sub PrintMassGroupsList(ByVal ManProcID As Guid)
        Dim xmldoc As XmlDocument = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
        Dim rootNode As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

        Dim DebtorName As XmlNode = xmldoc.CreateElement("DebtorName")
        Dim I As Integer = 0
        Dim sum1 As Double = 0
        Dim sum2 As Double = 0
        Dim sum3 As Double = 0
        Dim sum4 As Double = 0
        Dim sum5 As Double = 0
        ' Two lookups lead from the manager procedure to the debtor. Both take row 0, so a missing
        ' procedure or debtor throws before anything is printed.
        Dim DeptorId As Guid = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0).deptor_id
        DebtorName.InnerXml = xmldoc.CreateCDataSection(GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(DeptorId, Nothing).Deptor(0).fullname.Replace("]]>", "]] >")).OuterXml

        rootNode.AppendChild(DebtorName)
        Dim tableGroup As ItemGroupDS.ItemGroupDataTable = GALRIRIX.GARTARO.Data.BO.ItemGroupBO.GetList(ManProcID).ItemGroup
        ' This check comes after the debtor lookup. With no groups, the method warns "Нет данных
        ' для печати" (nothing to print) and returns without opening any document.
        If tableGroup.Count = 0 Then
            Common.Alert.Warning(Nothing, "Нет данных для печати")
            Return
        End If

        Dim groupRow As GALRIRIX.GARTARO.Data.ItemGroupDS.ItemGroupRow
        For Each groupRow In tableGroup.Rows
            ' Each setting value is turned into a Guid by Util.ConvertLongToGuid. Because the test
            ' uses And rather than AndAlso, all three conversions run for every group. A group is
            ' counted in this section only when it matches none of the three.
            If groupRow.group_id <> Util.ConvertLongToGuid(Settings.Instance.GR_NDS) And groupRow.group_id <> Util.ConvertLongToGuid(Settings.Instance.GR_BANKROLL) And groupRow.group_id <> Util.ConvertLongToGuid(Settings.Instance.GR_ALL) Then
                Dim table As ItemListDS.ItemListDataTable = GALRIRIX.GARTARO.Data.BO.ItemListBO.GetByGroup(ManProcID, groupRow.group_id).ItemList
                Dim NumberOfItems As Integer = 0
                Dim BalansSumm As Double = 0
                Dim OstatochSumm As Double = 0
                Dim OtsenochSumm As Double = 0
                Dim PrSumm As Double = 0
                ' NumberOfItems counts all item rows of the group, including rows whose prices are
                ' all null.
                NumberOfItems = table.Count

                Dim row As ItemListDS.ItemListRow
                ' price_balance feeds BalansSumm, price_estimation feeds OstatochSumm,
                ' price_permanent feeds OtsenochSumm and price_sold feeds PrSumm; null cells add
                ' nothing.
                For Each row In table.Rows
                    If Not row.Isprice_balanceNull Then
                        BalansSumm += row.price_balance
                    End If
                    If Not row.Isprice_estimationNull Then
                        OstatochSumm += row.price_estimation
                    End If
                    If Not row.Isprice_permanentNull Then
                        OtsenochSumm += row.price_permanent
                    End If
                    If Not row.Isprice_soldNull Then
                        PrSumm += row.price_sold
                    End If
                Next

                Dim MassaGroup As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("MassaGroup"))
                appendTextNode(xmldoc, MassaGroup, "GroupName", groupRow.name)
                appendTextNode(xmldoc, MassaGroup, "NumberOfItems", NumberOfItems)
                ' "##,##0.00" groups thousands and keeps two decimals using the current culture's
                ' separators. For example, 1234567.891 prints as 1,234,567.89 under an English
                ' culture, and zero prints as 0.00.
                appendTextNode(xmldoc, MassaGroup, "BalansStoimost", Format(BalansSumm, "##,##0.00"))
                appendTextNode(xmldoc, MassaGroup, "OstatochnStoimost", Format(OstatochSumm, "##,##0.00"))
                appendTextNode(xmldoc, MassaGroup, "OtsenochStoimost", Format(OtsenochSumm, "##,##0.00"))
                appendTextNode(xmldoc, MassaGroup, "TsenaProdaji", Format(PrSumm, "##,##0.00"))

                ' The grand totals add up only the groups that passed the filter above, so GR_NDS,
                ' GR_BANKROLL and GR_ALL items never reach the first "Итого:" row.
                I += NumberOfItems
                sum1 += BalansSumm
                sum2 += OstatochSumm
                sum3 += OtsenochSumm
                sum4 += PrSumm
            End If
        Next

        Dim MassaItogoGroup As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("ItogoGroup"))
        appendTextNode(xmldoc, MassaItogoGroup, "GroupName", "Итого:")
        appendTextNode(xmldoc, MassaItogoGroup, "NumberOfItems", I)
        appendTextNode(xmldoc, MassaItogoGroup, "BalansStoimost", Format(sum1, "##,##0.00"))
        appendTextNode(xmldoc, MassaItogoGroup, "OstatochnStoimost", Format(sum2, "##,##0.00"))
        appendTextNode(xmldoc, MassaItogoGroup, "OtsenochStoimost", Format(sum3, "##,##0.00"))
        appendTextNode(xmldoc, MassaItogoGroup, "TsenaProdaji", Format(sum4, "##,##0.00"))

        I = 0
        For Each groupRow In tableGroup.Rows
            ' Only GR_NDS and GR_BANKROLL match here, so GR_ALL appears in neither section.
            If groupRow.group_id = Util.ConvertLongToGuid(Settings.Instance.GR_NDS) Or groupRow.group_id = Util.ConvertLongToGuid(Settings.Instance.GR_BANKROLL) Then
                Dim table As ItemListDS.ItemListDataTable = GALRIRIX.GARTARO.Data.BO.ItemListBO.GetByGroup(ManProcID, groupRow.group_id).ItemList
                Dim NumberOfItems As Integer = 0
                Dim Summ As Double = 0
                NumberOfItems = table.Count

                Dim row As ItemListDS.ItemListRow
                For Each row In table.Rows
                    ' These groups are totalled by item_sum alone; their price columns are not
                    ' read.
                    If Not row.Isitem_sumNull Then
                        Summ += row.item_sum
                    End If
                Next

                Dim MassaGroup As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("MassaGroupNDS"))
                ' Unlike the first section, the group name is escaped before appendTextNode, which
                ' escapes it again without further change.
                appendTextNode(xmldoc, MassaGroup, "GroupName", groupRow.name.Replace("]]>", "]] >"))
                appendTextNode(xmldoc, MassaGroup, "NumberOfItems", NumberOfItems)
                appendTextNode(xmldoc, MassaGroup, "Summ", Format(Summ, "##,##0.00"))

                I += NumberOfItems
                sum5 += Summ
            End If
        Next

        Dim MassaItogoGroupNDS As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("ItogoGroupNDS"))
        appendTextNode(xmldoc, MassaItogoGroupNDS, "GroupName", "Итого:")
        appendTextNode(xmldoc, MassaItogoGroupNDS, "NumberOfItems", I)
        appendTextNode(xmldoc, MassaItogoGroupNDS, "Summ", Format(sum5, "##,##0.00"))

        OpenWordXmlDocument(xmldoc, "MassGroupList", "")
    End Sub

    ''' <summary>
    ''' Prints creditors: the full name built by ContactBO.GetFullName, the phone, and the city
    ''' under "SettlementFullName". The full name is written only when lastname is non-null, even
    ''' though GetFullName receives the whole row.
    ''' </summary>
    Public Shared Sub PrintCreditorList(ByVal rows As IList)
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, ContactNode As XmlNode

            ' The wait cursor is set inside the Try here, so the Finally restores it on every
            ' path.
            Cursor.Current = Cursors.WaitCursor
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As ContactDS.ContactRow In rows
                ContactNode = rootNode.AppendChild(xmldoc.CreateElement("creditor"))
                appendTextNode(xmldoc, ContactNode, "RecordNumber", rows.IndexOf(row) + 1)

                If Not row.IslastnameNull Then appendTextNode(xmldoc, ContactNode, "CreditorFullName", GALRIRIX.GARTARO.Data.BO.ContactBO.GetFullName(row))
                If Not row.IsphoneNull Then appendTextNode(xmldoc, ContactNode, "phone", row.phone)
                If Not row.IscityNull Then appendTextNode(xmldoc, ContactNode, "SettlementFullName", row.city)
            Next

            OpenWordXmlDocument(xmldoc, "CreditorList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка кредиторов", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints manager procedures through an Excel template. An empty list, or one whose first entry
    ''' is Nothing, shows "Список процедур пуст" (procedure list is empty) and returns before the
    ''' cursor changes.
    ''' </summary>
    Public Shared Sub PrintManagerProcedureList(ByVal rows As List(Of ManagerProcedureDS.ManagerProcedureRow))
        If rows.Count = 0 OrElse IsNothing(rows(0)) Then
            Common.Alert.Warning(Nothing, "Список процедур пуст")
            Return
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, mprocNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As ManagerProcedureDS.ManagerProcedureRow In rows
                mprocNode = rootNode.AppendChild(xmldoc.CreateElement("procedure"))
                ' List(Of T).IndexOf uses default equality, which is reference equality for these
                ' rows. A row object listed twice therefore gets the number of its first position
                ' both times.
                appendTextNode(xmldoc, mprocNode, "RecordNumber", rows.IndexOf(row) + 1)
                If Not row.Isd_nameNull Then appendTextNode(xmldoc, mprocNode, "d_name", row.d_name)
                If Not row.Isp_nameNull Then appendTextNode(xmldoc, mprocNode, "p_name", row.p_name)
                If Not row.Isprocedure_startNull Then appendTextNode(xmldoc, mprocNode, "procedure_start", row.procedure_start.ToShortDateString)
                If Not row.Isprocedure_finishNull Then appendTextNode(xmldoc, mprocNode, "procedure_finish", row.procedure_finish.ToShortDateString)
                ' Prints "Да" (yes) or "Нет" (no). IIf evaluates both branches, which is harmless
                ' with constant strings.
                If Not row.IsclosedNull Then appendTextNode(xmldoc, mprocNode, "closed", IIf(row.closed, "Да", "Нет"))
            Next

            OpenExcelXmlDocument(xmldoc, "ManagerProcedureList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка процедур", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints a calendar of creditors' meetings for one manager: a run of dates starting today and,
    ''' for each procedure, its meeting dates and times. The Try has no Catch, so a failure reaches
    ''' the caller after the Finally restores the cursor. The document is opened only after the
    ''' build has succeeded.
    ''' </summary>
    Public Shared Sub ManagerAssemblyPrint(ByVal managerId As Guid, ByVal showClosed As Boolean)
        Cursor.Current = Cursors.WaitCursor
        Dim xmldoc As XmlDocument
        Dim parameters As XmlElement
        Dim rootNode As XmlNode
        Try
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)
            ' Indexing the XmlDocument by name returns its first top-level child element called
            ' "parameters", or Nothing when the header root has another name.
            parameters = xmldoc("parameters")

            ' GetTextMonth(28) yields 29 consecutive days because its loop includes both ends. The
            ' resulting markup string goes to XmlUtils.AppendTextNode with its last argument set
            ' to True.
            XmlUtils.AppendTextNode(xmldoc, parameters, "dates", GetTextMonth(28), True)

            appendData(managerId, xmldoc, showClosed)

        Finally
            Cursor.Current = Cursors.Default
        End Try
        ' Placed outside the Try, so it runs only when building did not throw.
        OpenWordXmlDocument(xmldoc, "AssemblyList", "")
    End Sub

    ''' <summary>
    ''' Adds a "procedures" element holding one "procedure" per row of the manager's procedures,
    ''' passing showClosed through to the query. Each procedure lists its creditors' meetings as
    ''' "assembly" elements; a procedure without meetings still appears as an empty element.
    ''' </summary>
    Private Shared Sub appendData(ByVal mId As Guid, ByVal xmldoc As XmlDocument, ByVal showClosed As Boolean)
        Dim mgrProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManagerId(mId, showClosed)
        Dim proceduresElement As XmlElement = xmldoc.CreateElement("procedures")

        For Each mProcRow As ManagerProcedureDS.ManagerProcedureRow In mgrProcDS.ManagerProcedure
            Dim procedureElement As XmlElement = xmldoc.CreateElement("procedure")
            ' The name attribute joins the debtor name and the procedure short name with ", ".
            procedureElement.SetAttribute("name", mProcRow.d_name & ", " & mProcRow.p_shortname)

            ' AssemblyType.Creditors limits the query to that meeting type, and the query runs
            ' once per procedure id.
            Dim assemblyDS As AssemblyDS = AssemblyBO.GetByID(mProcRow.manproc_id, AssemblyType.Creditors)

            For Each assemblyRow As AssemblyDS.AssemblyRow In assemblyDS.Assembly
                Dim assemblyElement As XmlElement = xmldoc.CreateElement("assembly")
                ' Time and date come from the same assembly_date value, each in the current
                ' culture's short pattern.
                assemblyElement.SetAttribute("time", assemblyRow.assembly_date.ToShortTimeString)
                assemblyElement.SetAttribute("date", assemblyRow.assembly_date.ToShortDateString)

                procedureElement.AppendChild(assemblyElement)
            Next

            proceduresElement.AppendChild(procedureElement)
        Next
        ' PrependChild puts the procedures before every existing child of the document element.
        ' The element is attached only once it is complete.
        xmldoc.DocumentElement.PrependChild(proceduresElement)
    End Sub

    ''' <summary>
    ''' Builds raw markup for cnt + 1 days starting today. Each "month" element is named by the
    ''' culture's full month name and holds "date" elements, with Saturdays and Sundays marked
    ''' holiday="true". For example, starting on the 30th of a 31-day month with cnt = 2, the first
    ''' month element holds the 30th and the 31st, and a second month element holds the 1st.
    ''' </summary>
    Private Shared Function GetTextMonth(ByVal cnt As Integer) As String
        Dim sb As New System.Text.StringBuilder
        Dim d As DateTime = DateTime.Today
        Dim TempPrevDate As DateTime = DateTime.Today
        ' The first month is opened before the loop. TempPrevDate equals d on the first pass, so
        ' no empty month element is produced.
        sb.Append("<month name=""").Append(d.ToString("MMMM")).Append(""">")
        TempPrevDate = d
        ' 0 To cnt is inclusive, which gives cnt + 1 days.
        For i As Integer = 0 To cnt
            ' A month change is detected by comparing with the previous day. It closes the open
            ' month and opens the next one before the date is written.
            If d.Month <> TempPrevDate.Month Then
                sb.Append("</month>")
                sb.Append("<month name=""").Append(d.ToString("MMMM")).Append(""">")
            End If
            If (d.DayOfWeek = System.DayOfWeek.Saturday) Or (d.DayOfWeek = System.DayOfWeek.Sunday) Then
                sb.Append("<date holiday=""true"" >")
            Else
                sb.Append("<date>")
            End If
            ' Dates and month names are appended unescaped; they come from date formatting, not
            ' from user data.
            sb.Append(d.ToShortDateString)
            sb.Append("</date>")
            TempPrevDate = d
            d = d.AddDays(1)
        Next
        ' Closes the last open month, keeping the elements balanced.
        sb.Append("</month>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Prints actions from a documents view: debtor, procedure short name (under "p_name"), action
    ''' name, deadline (under "a_description"), done mark, priority and a count of documents.
    ''' </summary>
    Public Shared Sub PrintActionList(ByVal rows As IList)
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, actionNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As ViewDocumentsDS.ViewDocumentsRow In rows
                actionNode = rootNode.AppendChild(xmldoc.CreateElement("action"))

                appendTextNode(xmldoc, actionNode, "RecordNumber", rows.IndexOf(row) + 1)

                If Not row.Isd_nameNull Then appendTextNode(xmldoc, actionNode, "d_name", row.d_name)
                If Not row.Isp_shortnameNull Then appendTextNode(xmldoc, actionNode, "p_name", row.p_shortname)
                If Not row.Isa_nameNull Then appendTextNode(xmldoc, actionNode, "a_name", row.a_name)
                If Not row.Isa_deadlineNull Then appendTextNode(xmldoc, actionNode, "a_description", row.a_deadline)
                If Not row.Isa_doneNull Then appendTextNode(xmldoc, actionNode, "DoneText", IIf(row.a_done, "Да", "Нет"))
                If Not row.Isa_priorityNull Then appendTextNode(xmldoc, actionNode, "a_priority", row.a_priority.ToString)

                'Documents

                If Not row.Isprocedure_idNull And Not row.Isaction_idNull Then
                    ' Runs only when both procedure_id and action_id are set; otherwise the action
                    ' gets no DocumentCount element at all.
                    Dim doctypeds As DocumentDS = DocumentBO.GetDocListByAction(row.procedure_id, row.action_id)
                    Dim cnt As Integer = 0
                    For Each doctyperes As DocumentDS.DocumentRow In doctypeds.Document
                        ' Documents of type 1 or 2 are always counted, documents of any other type
                        ' only when custom is True, and documents with a null type never. For
                        ' example, types 1, 3 (custom), 3 (not custom) and null give a count of 2.
                        If Not doctyperes.IstypeNull Then
                            If doctyperes.type = 1 OrElse doctyperes.type = 2 Then

                            ElseIf Not doctyperes.custom Then
                                Continue For
                            End If

                            cnt += 1
                        End If
                    Next
                    ' Written even when zero, as the text "0".
                    appendTextNode(xmldoc, actionNode, "DocumentCount", cnt.ToString)
                End If
            Next

            OpenWordXmlDocument(xmldoc, "ActionList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка мероприятий", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints the action plan of one manager procedure. Only the first row of rows is read, to get
    ''' the manager, procedure and debtor ids; all other rows are ignored. An empty table produces a
    ''' document with no action or data elements, and that document is still opened.
    ''' </summary>
    Public Shared Sub PrintActionPlan(ByVal rows As DataTable)
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, actionNode As XmlNode
            Dim vmpaDS As ViewMngProcActionDS
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            If rows.Rows.Count > 0 Then
                ' The DataRow is narrowed to a ViewDocumentsRow; a table of another type fails
                ' here, and the Catch reports it.
                Dim row As ViewDocumentsDS.ViewDocumentsRow = rows.Rows(0)

                vmpaDS = ViewMngProcActionBO.GetById(row.manager_id, row.procedure_id, row.deptor_id)
                Dim mpds As ManagerProcedureDS = ManagerProcedureBO.GetById(row.manager_id, row.procedure_id, row.deptor_id, Nothing)
                Dim mrow As ManagerProcedureDS.ManagerProcedureRow = mpds.ManagerProcedure(0)

                Dim nValue As Integer = 1

                ' Each plan row's action is loaded separately, and nValue numbers the actions from
                ' 1 in the order they are returned.
                For Each rVMPA As ViewMngProcActionDS.ViewMngProcActionRow In vmpaDS.ViewMngProcAction
                    Dim ards As ActionDS.ActionRow = ActionBO.GetById(rVMPA.action_id).Action(0)
                    actionNode = rootNode.AppendChild(xmldoc.CreateElement("action"))

                    appendTextNode(xmldoc, actionNode, "RecordNumber", nValue)
                    ' The description is cleaned of characters that XML cannot hold before it is
                    ' stored.
                    appendTextNode(xmldoc, actionNode, "a_name", StringUtils.CleanInvalidXmlChars(ards.description))

                    Dim Deadline As String = String.Empty
                    ' GetActionDeadline receives the plan row, the manager procedure row and
                    ' Deadline; its result is appended to the empty string.
                    Deadline &= ViewMngProcActionBO.GetActionDeadline(rVMPA, mrow, Deadline)
                    appendTextNode(xmldoc, actionNode, "Deadline_decs", Deadline)

                    ' Only the first status row is consulted. No status rows, or a null done_date,
                    ' leave DateDone out.
                    Dim ads As ActionStatusDS = ActionStatusBO.GetByID(mrow.manproc_id, rVMPA.action_id)

                    If ads.ActionStatus.Count > 0 Then
                        If Not ads.ActionStatus(0).Isdone_dateNull Then
                            appendTextNode(xmldoc, actionNode, "DateDone", ads.ActionStatus(0).done_date.ToShortDateString)
                        End If
                    End If

                    If Not ards.IsrecommendationsNull Then
                        appendTextNode(xmldoc, actionNode, "Description", ards.recommendations)
                    End If

                    nValue += 1
                Next

                ' The "data" element follows all action elements and carries the header details of
                ' the plan.
                Dim xnData As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("data"))

                Dim dsd As DeptorDS.DeptorRow = DeptorBO.GetById(mrow.deptor_id, Nothing).Deptor(0)
                appendTextNode(xmldoc, xnData, "d_name", dsd.name)

                ' Built here but appended after "n_manager" and "app_found". The address comes
                ' from StringUtils.Address in its Full form.
                Dim d_address As String = StringUtils.Address(dsd.post_index, dsd.region1, dsd.city, dsd.a_address, StringUtils.AddressForm.Full)

                Dim procRow As ProcedureDS.ProcedureRow = ProcedureBO.GetById(mrow.procedure_id, Nothing).Procedure(0)
                appendTextNode(xmldoc, xnData, "n_manager", procRow.managertitle)

                ' "Решение" (decision) is written when the procedure or its parent is CONCURSE or
                ' PREP_UPRAV, and "Определение" (ruling) otherwise. DefineParentId runs twice with
                ' the same argument.
                If ManagerProcedureBO.DefineParentId(mrow.procedure_id) = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CONCURSE) OrElse _
                   mrow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CONCURSE) OrElse _
                   ManagerProcedureBO.DefineParentId(mrow.procedure_id) = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PREP_UPRAV) OrElse _
                   mrow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PREP_UPRAV) Then

                    appendTextNode(xmldoc, xnData, "app_found", "Решение")
                Else
                    appendTextNode(xmldoc, xnData, "app_found", "Определение")
                End If
                appendTextNode(xmldoc, xnData, "d_address", d_address)

                appendTextNode(xmldoc, xnData, "p_name", mrow.p_name)

                ' "judges" holds the lastname of the contact_id contact; the separate "judge"
                ' element below comes from judge_id or judge_name.
                Dim c As ContactDS.ContactRow = ContactBO.GetById(mrow.contact_id, Nothing).Contact(0)
                appendTextNode(xmldoc, xnData, "judges", c.lastname)

                If Not mrow.Isprocedure_startNull Then
                    ' The Date is turned into text by implicit conversion, which omits a midnight
                    ' time, so a date-only value prints as the date alone.
                    appendTextNode(xmldoc, xnData, "foundation", mrow.procedure_start)
                End If
                If Not mrow.Isverdict_def_idNull Then
                    appendTextNode(xmldoc, xnData, "verdict", mrow.verdict_def_id)
                End If
                ' A linked judge contact takes precedence, with its first, middle and last names
                ' passed through StringUtils.FullName. The free-text judge_name is used only when
                ' judge_id is null.
                If Not mrow.Isjudge_idNull Then
                    Dim cntT As ContactDS.ContactRow = ContactBO.GetById(mrow.judge_id, Nothing).Contact(0)
                    appendTextNode(xmldoc, xnData, "judge", StringUtils.FullName(cntT.firstname, cntT.middlename, cntT.lastname))
                ElseIf Not mrow.Isjudge_nameNull Then
                    appendTextNode(xmldoc, xnData, "judge", mrow.judge_name)
                End If

                If Not mrow.Isprocedure_finishNull Then appendTextNode(xmldoc, xnData, "procedure_finish", mrow.procedure_finish)

                appendTextNode(xmldoc, xnData, "manager", StringUtils.FullName(mrow.m_firstname, mrow.m_middlename, mrow.m_lastname))
            End If

            OpenWordXmlDocument(xmldoc, "ActionPlan", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка мероприятий", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints one debtor's card, with bank accounts and details supplied by appendInfoDeptor. The
    ''' Try has only a Finally, so a failure reaches the caller, and the report is opened only after
    ''' the build succeeds.
    ''' </summary>
    Public Shared Sub PrintDeptor(ByVal DeptorID As Guid)
        Cursor.Current = Cursors.WaitCursor
        Dim xmldoc As XmlDocument
        Dim rootNode As XmlNode
        Try
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)
            appendInfoDeptor(xmldoc, rootNode, DeptorID)
        Finally
            Cursor.Current = Cursors.Default
        End Try
        OpenWordXmlDocument(xmldoc, "Deptor", "")

    End Sub

    ''' <summary>
    ''' The act of handover of the debtor's bank cards to the manager (the bank cards' list): the
    ''' debtor, the manager and each card with its expiry, bank and account.
    ''' </summary>
    Public Shared Sub PrintBankCardTransferAct(ByVal manProcId As Guid, ByVal debtorId As Guid)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            Dim rootNode As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)
            appendTextNode(xmldoc, rootNode, "Header", "Акт приёма-передачи банковских карт")
            ' "dd.MM.yyyy" gives day, month and year separated by dots regardless of culture,
            ' unlike the ToShortDateString dates elsewhere in this class.
            appendTextNode(xmldoc, rootNode, "ActDate", Date.Today.ToString("dd.MM.yyyy"))
            ' The debtor's bank accounts and details come first, from the same helper that
            ' PrintDeptor uses.
            appendInfoDeptor(xmldoc, rootNode, debtorId)
            ' FirstOrDefault lets a procedure id with no row pass without error; ManagerName is
            ' then simply omitted.
            Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            If procedure IsNot Nothing Then appendTextNode(xmldoc, rootNode, "ManagerName", ManagerBO.GetManagerName(procedure.manager_id, False, Nothing, False))
            Dim number As Integer = 1
            For Each card As DebtorBankCardDS.DebtorBankCardRow In DebtorBankCardBO.GetByDebtorId(debtorId).DebtorBankCard
                Dim cardNode As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("card"))
                appendTextNode(xmldoc, cardNode, "RecordNumber", number)
                ' All four columns are written for every card in this fixed order, each read by
                ' column name through DBCommon.StringDBValue.
                For Each column In {"card_num", "card_exp_date", "bank_name", "account_num"}
                    appendTextNode(xmldoc, cardNode, column, DBCommon.StringDBValue(card, column))
                Next
                ' Cards are numbered 1, 2, 3 in the order GetByDebtorId returns them.
                number += 1
            Next
            OpenWordXmlDocument(xmldoc, "BankCardTransferAct", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати акта приёма-передачи банковских карт", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints debtors sorted by name through an Excel template, with numbers following the sorted
    ''' order.
    ''' </summary>
    Public Shared Sub PrintDeptorList(ByVal debtorsDS As DeptorDS)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode, debtorNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            ' Sorting this List copy leaves the order of the DeptorDS table unchanged.
            Dim rows As List(Of DeptorDS.DeptorRow) = debtorsDS.Deptor.ToList
            rows.Sort(New NameComparer)

            ' The counter follows the sorted order, so numbers run 1, 2, 3 by name rather than by
            ' table position.
            Dim i As Integer = 1
            For Each row As DeptorDS.DeptorRow In rows
                debtorNode = rootNode.AppendChild(xmldoc.CreateElement("deptor"))
                appendTextNode(xmldoc, debtorNode, "RecordNumber", i)

                If Not row.IsnameNull Then appendTextNode(xmldoc, debtorNode, "DeptorFullName", row.name)
                If Not row.IscityNull Then appendTextNode(xmldoc, debtorNode, "SettlementFullName", row.city)
                i += 1
            Next

            OpenExcelXmlDocument(xmldoc, "DeptorList", "")
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка предприятий", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints one creditor's card. A missing contact still opens the template with an empty root.
    ''' The Try has no Catch, so lookup failures reach the caller.
    ''' </summary>
    Public Shared Sub PrintCreditor(ByVal CreditorID As Guid)
        Dim xmldoc As XmlDocument
        Dim contactDS As ContactDS
        Dim rootNode As XmlNode
        Cursor.Current = Cursors.WaitCursor
        Try
            contactDS = ContactBO.GetById(CreditorID, Nothing)
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)
            If contactDS.Contact.Count > 0 Then
                Dim contact As ContactDS.ContactRow = contactDS.Contact(0)
                If Not contact.IslastnameNull Then
                    appendTextNode(xmldoc, rootNode, "CreditorFullName", ContactBO.GetFullName(contact))
                End If
                If Not contact.IsdirectorNull Then
                    appendTextNode(xmldoc, rootNode, "Director", contact.director)
                End If
                ' Only the PERSON contact type is labelled "Кредитор — физическое лицо"
                ' (individual); every other type id is labelled an organization.
                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.PERSON) Then
                    appendTextNode(xmldoc, rootNode, "type", "Кредитор — физическое лицо")
                Else
                    appendTextNode(xmldoc, rootNode, "type", "Кредитор — организация")
                End If
                If Not contact.IsinnNull Then
                    appendTextNode(xmldoc, rootNode, "inn", contact.inn)
                End If
                If Not contact.Ispost_indexNull Then
                    appendTextNode(xmldoc, rootNode, "Post_Index", contact.post_index)
                End If
                If Not contact.Isregion1Null Then
                    appendTextNode(xmldoc, rootNode, "RegionFullName", contact.region1)
                End If
                If Not contact.IscityNull Then
                    appendTextNode(xmldoc, rootNode, "SettlementFullName", contact.city)
                End If
                If Not contact.Isa_addressNull Then
                    appendTextNode(xmldoc, rootNode, "a_address", contact.a_address)
                End If
                If Not contact.IsphoneNull Then
                    appendTextNode(xmldoc, rootNode, "phone", contact.phone)
                End If
                If Not contact.IsfaxNull Then
                    appendTextNode(xmldoc, rootNode, "fax", contact.fax)
                End If
                If Not contact.IscelphoneNull Then
                    appendTextNode(xmldoc, rootNode, "celphone", contact.celphone)
                End If
                ' The passport line needs all three parts. For example, series S, number N, issued
                ' by G gives "серия S, № N, выдан G".
                If Not contact.Ispassport_givenNull AndAlso Not contact.Ispassport_numberNull AndAlso Not contact.Ispassport_seriesNull Then
                    appendTextNode(xmldoc, rootNode, "Passport", "серия " + contact.passport_series + ", № " + contact.passport_number + ", выдан " + contact.passport_given)
                End If
                If Not contact.IsdescriptionNull Then
                    appendTextNode(xmldoc, rootNode, "Description", contact.description)
                End If
                ' The second address set (post_index2, region2, city2, a_address2) goes under
                ' element names ending in 2.
                If Not contact.Ispost_index2Null Then
                    appendTextNode(xmldoc, rootNode, "Post_Index2", contact.post_index2)
                End If
                If Not contact.Isregion2Null Then
                    appendTextNode(xmldoc, rootNode, "RegionFullName2", contact.region2)
                End If
                If Not contact.Iscity2Null Then
                    appendTextNode(xmldoc, rootNode, "SettlementFullName2", contact.city2)
                End If
                If Not contact.Isa_address2Null Then
                    appendTextNode(xmldoc, rootNode, "a_address2", contact.a_address2)
                End If

                ' The bank is another contact, referenced by account_contact_id. AccountNo is
                ' written only when that bank contact is found, even if bank_schet is set.
                If Not contact.Isaccount_contact_idNull Then
                    Dim acont As ContactDS = ContactBO.GetById(contact.account_contact_id, Nothing)
                    If acont.Contact.Count > 0 Then
                        Dim acont1 As ContactDS.ContactRow = acont.Contact(0)
                        appendTextNode(xmldoc, rootNode, "Bank", acont1.ContactFullName)
                        If Not contact.Isbank_schetNull Then
                            appendTextNode(xmldoc, rootNode, "AccountNo", contact.bank_schet)
                        End If
                    End If
                End If

            End If
        Finally
            Cursor.Current = Cursors.Default
        End Try
        OpenWordXmlDocument(xmldoc, "Creditor", "")
    End Sub

    ''' <summary>
    ''' Prints one contact's card with bank details, tax numbers, address and phones. A missing
    ''' contact opens the template with an empty root.
    ''' </summary>
    Public Shared Sub PrintContact(ByVal ContactID As Guid)
        Dim xmldoc As XmlDocument
        Dim contactDS As ContactDS
        Dim cTypeDS As ContactTypeDS
        Dim rootNode As XmlNode
        Cursor.Current = Cursors.WaitCursor
        Try
            contactDS = ContactBO.GetById(ContactID, Nothing)
            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            If contactDS.Contact.Count > 0 Then
                Dim contact As ContactDS.ContactRow = contactDS.Contact(0)
                ' The contact type decides what the "Bank" element holds; a type id with no row
                ' means no Bank element at all.
                cTypeDS = ContactTypeBO.GetById(contact.type_id)
                If Not contact.IsContactFullNameNull Then
                    appendTextNode(xmldoc, rootNode, "ContactFullName", contact.ContactFullName)
                End If
                If Not contact.IsContactTypeNameNull Then
                    appendTextNode(xmldoc, rootNode, "ContactTypeName", contact.ContactTypeName)
                End If
                If cTypeDS.ContactType.Count > 0 Then
                    ' For bank-flagged types, the firstname and middlename columns are printed as
                    ' the BIK and the correspondent account. For tax-flagged types, firstname is
                    ' printed as a code; otherwise Bank is written empty. The bank flag is checked
                    ' first, so a type with both flags gets the bank line, and a bank type missing
                    ' either column falls through to the tax test.
                    If cTypeDS.ContactType(0).bank AndAlso Not contact.IsfirstnameNull AndAlso Not contact.IsmiddlenameNull Then
                        appendTextNode(xmldoc, rootNode, "Bank", "БИК: " + contact.firstname + " Кор. счёт: " + contact.middlename)
                    ElseIf cTypeDS.ContactType(0).tax AndAlso Not contact.IsfirstnameNull Then
                        appendTextNode(xmldoc, rootNode, "Bank", "Код: " + contact.firstname)
                    Else
                        appendTextNode(xmldoc, rootNode, "Bank", "")
                    End If
                End If
                ' The bank_* columns are printed as their own elements, independently of the Bank
                ' element above.
                If Not contact.Isbank_bikNull Then
                    appendTextNode(xmldoc, rootNode, "bank_bik", contact.bank_bik)
                End If
                If Not contact.Isbank_korrschetNull Then
                    appendTextNode(xmldoc, rootNode, "bank_korrschet", contact.bank_korrschet)
                End If
                If Not contact.Isbank_nameNull Then
                    appendTextNode(xmldoc, rootNode, "bank_name", contact.bank_name)
                End If
                If Not contact.Isbank_schetNull Then
                    appendTextNode(xmldoc, rootNode, "bank_schet", contact.bank_schet)
                End If
                If Not contact.IsinnNull Then
                    appendTextNode(xmldoc, rootNode, "inn", contact.inn)
                End If
                If Not contact.IskppNull Then
                    appendTextNode(xmldoc, rootNode, "kpp", contact.kpp)
                End If
                If Not contact.Ispost_indexNull Then
                    appendTextNode(xmldoc, rootNode, "Post_Index", contact.post_index)
                End If
                If Not contact.Isregion1Null Then
                    appendTextNode(xmldoc, rootNode, "RegionFullName", contact.region1)
                End If
                If Not contact.IscityNull Then
                    appendTextNode(xmldoc, rootNode, "SettlementFullName", contact.city)
                End If
                If Not contact.Isa_addressNull Then
                    appendTextNode(xmldoc, rootNode, "a_address", contact.a_address)
                End If
                If Not contact.Isphone_codeNull Then
                    appendTextNode(xmldoc, rootNode, "Phone_Code", contact.phone_code)
                End If
                If Not contact.IsphoneNull Then
                    appendTextNode(xmldoc, rootNode, "phone", contact.phone)
                End If
                If Not contact.IsfaxNull Then
                    appendTextNode(xmldoc, rootNode, "fax", contact.fax)
                End If
                If Not contact.IscelphoneNull Then
                    appendTextNode(xmldoc, rootNode, "celphone", contact.celphone)
                End If
                If Not contact.IsdescriptionNull Then
                    appendTextNode(xmldoc, rootNode, "description", contact.description)
                End If
            End If
        Finally
            Cursor.Current = Cursors.Default
        End Try
        OpenWordXmlDocument(xmldoc, "Contact", "")
    End Sub

    ''' <summary>
    ''' Prints analytics requests, with type and status descriptions looked up from their codes in
    ''' TypeRequest and StatusRequest. As in PrintContactList, DEBUG builds compile out the error
    ''' handling, so exceptions reach the caller in those builds.
    ''' </summary>
    Public Shared Sub PrintAnalyticsList(ByVal rows As IList)
#If Not DEBUG Then
        Try
#End If
        Cursor.Current = Cursors.WaitCursor
            Dim xmldoc As XmlDocument
            Dim rootNode, contactNode As XmlNode

            xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
            rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)

            For Each row As AnalyticsQueryDS.AnalyticsQueryRow In rows
                contactNode = rootNode.AppendChild(xmldoc.CreateElement("analytics"))
                appendTextNode(xmldoc, contactNode, "RecordNumber", rows.IndexOf(row) + 1)
                appendTextNode(xmldoc, contactNode, "type", DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(row.type, GetType(TypeRequest)))
                If Not row.IsnameNull Then appendTextNode(xmldoc, contactNode, "name", row.name)
                If Not row.IsinnNull Then appendTextNode(xmldoc, contactNode, "inn", row.inn)
                If Not row.IsogrnNull Then appendTextNode(xmldoc, contactNode, "ogrn", row.ogrn)
                ' status is converted to a string with CStr before the lookup, just as type is
                ' passed as a code.
                If Not row.IsstatusNull Then appendTextNode(xmldoc, contactNode, "status", DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(CStr(row.status), GetType(StatusRequest)))
                If Not row.Isdate_startNull Then appendTextNode(xmldoc, contactNode, "date_start", row.date_start)
                If Not row.Isdate_completeNull Then appendTextNode(xmldoc, contactNode, "date_complete", row.date_complete)
            Next
            OpenWordXmlDocument(xmldoc, "AnalyticsList", "")
#If Not DEBUG Then
        Catch ex As Exception
            Common.Alert.Error("Ошибка при печати списка Аналитикса", ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Prints a registry of outgoing letters. Without registry, the letters come from
    ''' MailOutBO.GetReestr for the registry letter ReestrID, and the send date from that letter.
    ''' With registry, the letters come by mail registry id and the date from the registry row. The
    ''' header carries debtor, manager title, send date and the range of letter numbers; one
    ''' "reestr" element per letter follows in SortBy order, then a count. Output goes to Excel for
    ''' "xls", otherwise to Word.
    ''' </summary>
    Public Shared Sub PrintReestr(ByVal manproc_id As Guid, ByVal ReestrID As Guid, ByVal SortBy As String, _
                                  ByVal ReestrNo As String, ByVal ReestrTemplate As String, _
                                  ByVal FileName As String, ByVal save As Boolean, ByVal AuthorID As Guid, _
                                  ByVal extension As String, Optional ByVal registry As GALRIRIX.GARTARO.Data.MailRegistryDS.MailRegistryRow = Nothing)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim xmldoc As XmlDocument
            Dim rootNode As XmlNode
            Dim mode As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
            Dim procDS As GALRIRIX.GARTARO.Data.ProcedureDS
            Dim cnt As Integer
            ' Row 0 is taken without a check, so an unknown manproc_id throws; the Try has no
            ' Catch.
            mode = ManagerProcedureBO.GetByManProcId(manproc_id, Nothing).ManagerProcedure(0)
            procDS = ProcedureBO.GetById(mode.procedure_id, Nothing)
            Dim managerTitle As String = String.Empty
            Dim secondManagerTitle As String = String.Empty
            Dim DeptorName As String = String.Empty
            Dim SecondManagerTitle_mailNo As String = String.Empty
            cnt = 1
            ' If() evaluates only the branch chosen by registry, so only one of the two queries
            ' runs.
            Dim mds As GALRIRIX.GARTARO.Data.MailOutDS = If(registry Is Nothing, MailOutBO.GetReestr(ReestrID), MailOutBO.GetMailByMailRegistryID(manproc_id, ReestrID))
            ' An empty registry shows "Реестр пуст." (registry is empty) and opens nothing.
            If mds.MailOut.Count > 0 Then

                ' The value stays an Object so that a DBNull send date can be tested below.
                Dim sendDate As Object = If(registry Is Nothing, MailOutBO.GetById(ReestrID).MailOut(0)("send_date"), registry("send_date"))
                Dim deptorDS As GALRIRIX.GARTARO.Data.DeptorDS = DeptorBO.GetById(mode.deptor_id, Nothing)
                If procDS.Procedure.Count > 0 Then
                    secondManagerTitle = procDS.Procedure(0).managertitle
                End If
                If deptorDS.Deptor.Count > 0 Then
                    DeptorName = deptorDS.Deptor(0).name.Trim()
                End If
                Dim managerDS As GALRIRIX.GARTARO.Data.ManagerDS = ManagerBO.GetById(mode.manager_id, Nothing)
                If managerDS.Manager.Count > 0 Then
                    managerTitle = Trim(managerDS.Manager(0).lastname & " " & managerDS.Manager(0).firstname & " " & managerDS.Manager(0).middlename)
                End If

                xmldoc = GeneratorUtil.CreateXmlHeader("", Guid.Empty)
                rootNode = GeneratorUtil.GetXmlHeaderRoot(xmldoc)
                ' Without a send date, both the SendDate element and the "от …" (of …) prefix of
                ' the second header are left out.
                If Not IsDBNull(sendDate) Then
                    SecondManagerTitle_mailNo &= "от " & CDate(sendDate).ToShortDateString
                    appendTextNode(xmldoc, rootNode, "SendDate", CDate(sendDate).ToShortDateString)
                End If

                appendTextNode(xmldoc, rootNode, "ReestrNumber", ReestrNo)
                appendTextNode(xmldoc, rootNode, "FirstHeader", DeptorName)
                appendTextNode(xmldoc, rootNode, "ManagerTitle", secondManagerTitle)

                appendTextNode(xmldoc, rootNode, "FooterDeptor", DeptorName)
                appendTextNode(xmldoc, rootNode, "FooterManager", managerTitle)

                ' start_with begins at Long.MaxValue and finish_with at Long.MinValue, so the
                ' first numeric letter number replaces both. If no number is numeric, both keep
                ' these starting values.
                Dim start_with As Long = Long.MaxValue
                Dim finish_with As Long = Long.MinValue
                Dim finish_no As String = ""
                Dim start_no As String = ""

                For Each rowM As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In mds.MailOut
                    ' Fills the numeric helper column before the Select, so that a SortBy naming
                    ' _mail_no orders letters by value. For example, "9" then sorts before "10",
                    ' whereas the text column would put "10" first.
                    rowM._mail_no = GALRIRIX.Common.StringUtil.CastStrToLong(rowM.mail_number)
                Next

                ' Select with an empty filter returns all rows in SortBy order, and cnt numbers
                ' them from 1 in that order.
                For Each row As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In mds.MailOut.Select("", SortBy)
                    Dim tNode As XmlNode = rootNode.AppendChild(xmldoc.CreateElement("reestr"))
                    appendTextNode(xmldoc, tNode, "RecordNumber", cnt.ToString)
                    appendTextNode(xmldoc, tNode, "DocumentName", row.document_name)
                    If Not row.IssenderNull Then
                        appendTextNode(xmldoc, tNode, "sender", row.sender)
                    End If
                    If Not row.Ismail_numberNull Then
                        appendTextNode(xmldoc, tNode, "mail_number", row.mail_number)
                    End If
                    If Not row.Issender_addressNull Then
                        appendTextNode(xmldoc, tNode, "sender_address", row.sender_address)
                    End If

                    ' Tracks the smallest and the largest numeric letter number while keeping the
                    ' original text of each, so the header shows the numbers as they were written.
                    If Not row.Is_mail_noNull Then
                        If (start_with > row._mail_no) Then
                            start_with = row._mail_no
                            start_no = row.mail_number
                        End If
                    End If
                    If Not row.Is_mail_noNull Then
                        If (finish_with < row._mail_no) Then
                            finish_with = row._mail_no
                            finish_no = row.mail_number
                        End If
                    End If
                    cnt += 1
                Next
                SecondManagerTitle_mailNo &= " исх. № "
                ' The range appears only when at least one letter number was numeric. For example,
                ' numbers "7", "12" and "9" give "от <date> исх. № 7 — 12". A single number, or
                ' equal ones, gives just "исх. № 7"; none gives the bare "исх. № ".
                If finish_with > Long.MinValue AndAlso start_with < Long.MaxValue Then
                    SecondManagerTitle_mailNo &= start_no
                    If start_with < finish_with Then
                        SecondManagerTitle_mailNo &= " — " + finish_no
                    End If
                End If

                appendTextNode(xmldoc, rootNode, "SecondHeader", SecondManagerTitle_mailNo)


                Dim DocsCountText As New Text.StringBuilder
                ' cnt - 1 is the number of letters printed. It is passed to Пропись with the
                ' feminine gender setting, and ItemCount holds the figure followed by the
                ' builder's text in parentheses.
                DocsCountText = Slepov.Russian.СуммаПрописью.Число.Пропись(cnt - 1, Slepov.Russian.СуммаПрописью.РодЧисло.Женский, DocsCountText)
                appendTextNode(xmldoc, rootNode, "ItemCount", String.Format("{0} ({1})", cnt - 1, DocsCountText.ToString))

                appendTextNode(xmldoc, rootNode, "PostIndex", deptorDS.Deptor(0).post_index)
                ' The name is normalized first, so the selection dialog below starts from the
                ' normalized name.
                Dim fn As String = Util.NormalizeFileName(FileName)
                If save Then
                    ' Cancelling the file selection leaves through Exit Sub; the Finally still
                    ' restores the cursor, and no document is opened.
                    If Not GALRIRIX.GARTARO.FM.CommonFM.SelectFileName(mode.manager_id, mode.procedure_id, mode.deptor_id, Guid.Empty, fn, fn, "Корреспонденция", extension) Then Exit Sub
                    ' The ending check ignores case. With extension "xls", "Реестр.XLS" is kept as
                    ' it is, while "Реестр" becomes "Реестр.xls".
                    If Not fn.ToLower.EndsWith("." + extension) Then fn += "." + extension
                Else
                    ' Without saving, an empty name is passed on to GeneratorUtil.
                    fn = String.Empty
                End If

                ' Only the exact lowercase "xls" selects Excel; any other extension, including
                ' "XLS", goes to Word.
                If extension = "xls" Then
                    OpenExcelXmlDocument(xmldoc, ReestrTemplate, fn)
                Else
                    OpenWordXmlDocument(xmldoc, ReestrTemplate, fn)
                End If
            Else
                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, "Реестр пуст.")
            End If
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The letters of a mail registry (mail_registry_id) printed as PrintReestr prints those of a registry
    ''' letter (parent_id), headed by the registry's number and send date.
    ''' </summary>
    Public Shared Sub PrintMailRegistry(ByVal manproc_id As Guid, ByVal registry As GALRIRIX.GARTARO.Data.MailRegistryDS.MailRegistryRow, ByVal SortBy As String,
                                        ByVal ReestrTemplate As String, ByVal FileName As String, ByVal save As Boolean, ByVal AuthorID As Guid, ByVal extension As String)
        ' Passes the registry id as ReestrID together with the registry row itself. This makes
        ' PrintReestr fetch the letters by mail registry and take the send date from the row. The
        ' registry_number value becomes the printed registry number through ToString.
        PrintReestr(manproc_id, registry.registry_id, SortBy, registry("registry_number").ToString(), ReestrTemplate, FileName, save, AuthorID, extension, registry)
    End Sub

    ''' <summary>
    ''' Orders debtor rows by name for PrintDeptorList.
    ''' </summary>
    Private Class NameComparer
        Implements IComparer(Of DeptorDS.DeptorRow)

        Public Function Compare(ByVal x As DeptorDS.DeptorRow, ByVal y As DeptorDS.DeptorRow) As Integer Implements System.Collections.Generic.IComparer(Of DeptorDS.DeptorRow).Compare
            ' String.Compare uses the current culture and is case-sensitive.
            Return [String].Compare(x.name, y.name)
        End Function
    End Class

    ''' <summary>
    ''' Applies reports/&lt;reportname&gt;.xslt under Settings.Instance.AXsltTemplateRoot to the XML
    ''' and returns the output in a MemoryStream. A missing template shows a warning with the full
    ''' path and returns Nothing; both Open methods then return without doing anything.
    ''' </summary>
    Private Shared Function XmlToDoc(ByVal xmldom As XmlDocument, ByVal reportname As String, Optional ByVal dstFilename As String = "") As MemoryStream
        Dim xsl As XslCompiledTransform = New XslCompiledTransform
        Dim stream As New MemoryStream
        ' The nested Path.Combine gives root\reports\name.xslt.
        Dim templatePath As String = IO.Path.Combine(Settings.Instance.AXsltTemplateRoot, IO.Path.Combine("reports", reportname + ".xslt"))
        If Not File.Exists(templatePath) Then
            Common.Alert.Warning(Nothing, "Не удалось найти шаблон отчета: " + templatePath)
            Return Nothing
        End If
        ' The template is loaded and compiled on every call; nothing is cached between reports.
        xsl.Load(templatePath)
        ' No XSLT arguments are passed; after Transform, the stream position sits at its end.
        xsl.Transform(xmldom, Nothing, stream)
        Return stream
    End Function

    ''' <summary>
    ''' Turns the XML into a Word document through the named template. When the template is missing,
    ''' the warning from XmlToDoc is all the user sees.
    ''' </summary>
    Private Shared Sub OpenWordXmlDocument(ByVal xmldom As XmlDocument, ByVal reportname As String, Optional ByVal dstFilename As String = "")
        Dim stream As MemoryStream = XmlToDoc(xmldom, reportname, dstFilename)
        If stream Is Nothing Then Return
        ' ToArray hands over a copy of only the written bytes.
        GeneratorUtil.OpenWordDocument(Guid.Empty, Guid.Empty, reportname, stream.ToArray, False, dstFilename, True)
    End Sub

    ''' <summary>
    ''' The Excel counterpart of OpenWordXmlDocument, differing only in the GeneratorUtil call.
    ''' </summary>
    Private Shared Sub OpenExcelXmlDocument(ByVal xmldom As XmlDocument, ByVal reportname As String, Optional ByVal dstFilename As String = "")
        Dim stream As MemoryStream = XmlToDoc(xmldom, reportname, dstFilename)
        If stream Is Nothing Then Return
        GeneratorUtil.OpenExcelDocument(reportname, stream.ToArray, False, dstFilename, True)
    End Sub

    ''' <summary>
    ''' Appends an element named tag whose only child is a CDATA section holding value, so markup
    ''' characters in the value need no escaping. A CDATA section cannot contain "]]&gt;", so that
    ''' sequence is split as "]] &gt;". A Nothing value throws at Replace. The ByRef parameters are
    ''' never reassigned.
    ''' </summary>
    Private Shared Sub appendTextNode(ByRef xmldom As XmlDocument, ByRef node As XmlNode, ByVal tag As String, ByVal value As String)
        Dim textNode As XmlNode = xmldom.CreateElement(tag)
        textNode.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        node.AppendChild(textNode)
    End Sub

    ''' <summary>
    ''' Appends the debtor's bank accounts as "bank" elements, followed by the debtor's details, all
    ''' directly under node.
    ''' </summary>
    Private Shared Sub appendInfoDeptor(ByRef xmldom As XmlDocument, ByRef node As XmlNode, ByVal deptor_id As Guid)
        Dim ds As DeptorDS = DeptorBO.GetById(deptor_id, Nothing)
        Dim accds As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(deptor_id)
        ' Every account adds a "bank" element, but an account without account_contact_id leaves
        ' that element empty.
        For Each accrow As DeptorAccountDS.DeptorAccountRow In accds.DeptorAccount
            Dim bankAccountNode As XmlNode = xmldom.CreateElement("bank")
            node.AppendChild(bankAccountNode)
            If Not accrow.Isaccount_contact_idNull Then
                If Not accrow.Isbank_fullnameNull Then
                    appendTextNode(xmldom, bankAccountNode, "name", accrow.bank_fullname)
                End If
                If Not accrow.IsaccountNull Then
                    appendTextNode(xmldom, bankAccountNode, "account", accrow.account)
                End If
                If Not accrow.Isis_activeNull Then
                    ' Only an active account is marked "Основной" (main); an inactive or null flag
                    ' leaves the mark out.
                    If accrow.is_active Then
                        appendTextNode(xmldom, bankAccountNode, "main_account", "Основной")
                    End If
                End If
            End If
        Next
        ' The details are written only when the debtor exists; the bank elements above are written
        ' either way.
        If ds.Deptor.Count > 0 Then
            Dim drow As DeptorDS.DeptorRow = ds.Deptor(0)
            If Not drow.IsnameNull Then
                appendTextNode(xmldom, node, "DeptorFullName", drow.name)
            End If
            ' BossName is always added for an existing debtor, whatever GetDeptorManagerName
            ' returns.
            appendTextNode(xmldom, node, "BossName", DeptorBO.GetDeptorManagerName(deptor_id, Nothing, True))
            If Not drow.IsinnNull Then
                appendTextNode(xmldom, node, "inn", drow.inn)
            End If
            If Not drow.IskppNull Then
                appendTextNode(xmldom, node, "kpp", drow.kpp)
            End If
            If Not drow.IsemployerNull Then
                appendTextNode(xmldom, node, "employer", drow.employer.ToString)
            End If
            If Not drow.IsactivityNull Then
                appendTextNode(xmldom, node, "activity", drow.activity)
            End If
            If Not drow.Ispost_indexNull Then
                appendTextNode(xmldom, node, "Post_Index", drow.post_index)
            End If
            If Not drow.Isregion1Null Then
                appendTextNode(xmldom, node, "RegionFullName", drow.region1)
            End If
            If Not drow.IscityNull Then
                appendTextNode(xmldom, node, "SettlementFullName", drow.city)
            End If
            If Not drow.Isa_addressNull Then
                appendTextNode(xmldom, node, "a_address", drow.a_address)
            End If
            If Not drow.Isphone_codeNull Then
                appendTextNode(xmldom, node, "Phone_Code", drow.phone_code)
            End If
            If Not drow.IsogrnNull Then
                appendTextNode(xmldom, node, "ogrn", drow.ogrn)
            End If
            If Not drow.IsokvedNull Then
                appendTextNode(xmldom, node, "okved", drow.okved)
            End If
            If Not drow.IsokpoNull Then
                appendTextNode(xmldom, node, "okpo", drow.okpo)
            End If
        End If
    End Sub

End Class
End Namespace
