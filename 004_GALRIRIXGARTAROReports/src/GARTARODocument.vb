' Builds a report document from a stored document row and keeps that row's cached element keys and
' field names in step with its template files. The constructor resolves the form and blank
' template paths. ScanElements then hashes the template bytes and reuses the cached lists when the
' hash matches the stored checksum; otherwise it rescans through DocumentFactory and writes the
' lists back. ParamIdentitiesQuery walks the elements and their nested children into lowercase
' dotted attribute names, then turns the Tag ids of names found among the document fields into an
' OR filter. Shared helpers append numeric suffixes to parameter datanames, and ConvertToXmlDom
' adds an addressee list.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.Amount2Str
Imports log4net
Imports System.IO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Data.BO

Public Class GARTARODocument
    Inherits Document

    Protected _fields As ArrayList
    Protected _doc As DocumentDS.DocumentRow

    ''' <summary>
    ''' The order matters: _form and _blank must be set before ScanElements reads them, and
    ''' InitElements is called only after ScanElements has filled _elemIds and _fields.
    ''' </summary>
    Public Sub New(ByVal doc As DocumentDS.DocumentRow, ByVal context As Object, ByVal EngineName As String)

        MyBase.New()

        _engine = EngineName
        _context = context
        _elems = New ArrayList
        _fields = New ArrayList

        _doc = doc

        With doc
            _name = .name
            Dim TplDefaultDir As String = GetTplDefaultDir(doc)
            ' With onblank, the blank template comes from the row with blank_id, resolved through
            ' that row's own custom flag. Otherwise both paths are identical, which ScanElements
            ' detects so that it hashes a single file.
            If .onblank Then
                Dim tempDoc As DocumentDS = Data.BO.DocumentBO.GetById(.blank_id)
                Dim blankDoc As DocumentDS.DocumentRow = tempDoc.Document(0)
                Dim blankTplDefaultDir As String = GetTplDefaultDir(blankDoc)

                _blank = Path.Combine(blankTplDefaultDir, blankDoc.template)
                _form = Path.Combine(TplDefaultDir, .template)
            Else
                _form = Path.Combine(TplDefaultDir, .template)
                _blank = Path.Combine(TplDefaultDir, .template)
            End If         'onblank
        End With

        ScanElements()

        InitElements()

    End Sub


    'перебираем все элементы, входящие в шаблон
    Protected Sub ScanElements()

        _log.DebugFormat("Checking md5sum on template files...")
        Dim templ As Byte() = Nothing
        Dim templForm() As Byte = Util.ReadByteArrayFromFile(_form)
        ' The form bytes are followed by the blank bytes, so a change in either file changes the
        ' hash.
        If Not _blank.Equals(_form) Then
            Dim templBlank() As Byte = Util.ReadByteArrayFromFile(_blank)
            'если файлы шаблонов различаются, то формируем из них общий файл, содержащий оба шаблона
            Dim tpls(templForm.Length + templBlank.Length) As Byte
            templForm.CopyTo(tpls, 0)
            templBlank.CopyTo(tpls, templForm.Length)
            templ = tpls
        Else
            templ = templForm
        End If
        ' MD5SUM takes text: the bytes go to it losslessly as Base64.
        Dim md5file As String = Util.MD5SUM(Convert.ToBase64String(templ))
        _log.DebugFormat(" - md5 file: {0}", md5file)
        _log.DebugFormat(" - md5 db:   {0}", DBCommon.SafeDBValue(_doc, "checksumm", DBCommon.DBTypeEnum.StringType))

        ' A null or empty stored checksum falls through to a rescan, as does a checksum that
        ' differs. Only an exact match restores the cached keys and fields and returns early.
        If _doc.IschecksummNull OrElse _doc.checksumm.Equals(String.Empty) Then
        ElseIf Not _doc.checksumm.Equals(md5file) Then
        Else
            _elemIds = Util.String2ArrayList(_doc.elems)
            _fields = Util.String2ArrayList(_doc.fields)
            Exit Sub
        End If

        _log.DebugFormat("Checksum mismatch, scanning elements...")
        ' _fields is handed to the factory together with this document, and it is persisted with
        ' the found keys below.
        Dim elems As ArrayList = DocumentFactory.GetDocumentElementKeys(Me, _fields)

        For Each eName As String In elems
            _log.DebugFormat("Document '{0}': found element key {1}", _doc.name, eName)
            _elemIds.Add(eName)
        Next

        ' The row is read again by id and updated through that fresh dataset; _doc itself keeps
        ' its old checksum, elems and fields values.
        Dim docDs As DocumentDS = DocumentBO.GetById(_doc.document_id)
        Dim _doc2 As DocumentDS.DocumentRow = docDs.Document(0)
        _doc2.checksumm = md5file
        _doc2.elems = Util.Array2String(_elemIds)
        _doc2.fields = Util.Array2String(_fields)
        DocumentBO.Update(docDs)

    End Sub


    ''' <summary>
    ''' Custom documents use the configured custom template folder, and all others use the example
    ''' folder from settings.
    ''' </summary>
    Private Function GetTplDefaultDir(ByVal doc As DocumentDS.DocumentRow) As String
        Dim TplDefaultDir As String = Config.TheInstance.TplCustomDir()
        If Not doc.custom Then TplDefaultDir = Settings.Instance.UserTemplateExampleFolder()
        Return TplDefaultDir
    End Function

    ''' <summary>
    ''' For ids 5 and 7 with isSqlRequest True, this yields param_id = '{g5}' OR param_id = '{g7}',
    ''' where g is the ConvertLongToGuid text. False omits the braces, as used for DataTable.Select.
    ''' An empty list yields an empty string.
    ''' </summary>
    Friend Shared Function GetParamIdentitiesQuery(ByVal idList As IList, ByVal isSqlRequest As Boolean) As String
        Dim query As New System.Text.StringBuilder()
        For i As Integer = 0 To idList.Count - 1
            query.Append("param_id = ")
            query.Append("'")
            If isSqlRequest Then
                query.Append("{")
            End If
            query.Append(Util.ConvertLongToGuid(CLng(idList(i))))
            If isSqlRequest Then
                query.Append("}")
            End If
            query.Append("'")
            If i <> idList.Count - 1 Then
                query.Append(" OR ")
            End If
        Next
        Return query.ToString()
    End Function

    Public ReadOnly Property ParamIdentitiesQuery() As String
        Get

            Dim ParamIdentities As New ArrayList()

            ' Id 161 is always included, whatever fields the document has.
            ParamIdentities.Add(161)



            ' The field names are lowercased because the attribute paths built by
            ' GetHashtableForGetAgendaKey are lowercased too, so the Contains test below ignores
            ' case.
            Dim fieldList As New ArrayList()
            For Each item As String In Me._fields
                fieldList.Add(item.ToLower())
            Next

            Dim fieldResult As String

            For Each elem As GARTAROElement In GetElements()
                ' Each element receives this document's fields and engine before its attributes
                ' are read.
                elem._documentFields = Me._fields
                elem._engine = Me._engine
                Dim attrList As Hashtable = GetHashtableForGetAgendaKey(elem)

                For Each attr As GALRIRIX.ReportLib.Attribute In attrList.Keys
                    ' A Tag can be an array of ids, each added once, or a single id. Attributes
                    ' with no Tag, or whose path is not a document field, are ignored.
                    If Not attr.Tag Is Nothing AndAlso fieldList.Contains(attrList(attr)) Then
                        If TypeOf attr.Tag Is Array Then
                            For Each item As Object In CType(attr.Tag, Array)
                                If Not ParamIdentities.Contains(item) Then
                                    ParamIdentities.Add(item)
                                End If
                            Next
                        ElseIf Not ParamIdentities.Contains(attr.Tag) Then
                            ParamIdentities.Add(attr.Tag)
                        End If
                    End If
                Next
            Next

            AddParamIdentitiesForAgenda(fieldList, ParamIdentities)

            fieldResult = GetParamIdentitiesQuery(ParamIdentities, True)

            Return fieldResult
        End Get
    End Property

    ''' <summary>
    ''' When EAgenda.AddIdElementAgenda accepts the fields and 510 is not yet present, 510 is added.
    ''' An EAssembly element is also appended unless the key "СОБРАНИЕ" was already found.
    ''' </summary>
    Private Sub AddParamIdentitiesForAgenda(ByVal fields As ArrayList, ByVal ParamIdentities As ArrayList)

        If EAgenda.AddIdElementAgenda(fields) Then
            If Not ParamIdentities.Contains(510L) Then
                ParamIdentities.Add(510L)
                If Not _elemIds.Contains("СОБРАНИЕ") Then
                    _elems.Add(New EAssembly())
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each direct attribute maps to prefix.element.attribute, and the nested ones are added by
    ''' ScanChildAttributeName.
    ''' </summary>
    Private Function GetHashtableForGetAgendaKey(ByVal elem As GARTAROElement, Optional ByVal isUsePrefix As Boolean = True) As Hashtable

        Dim result As New Hashtable()

        For Each attrItem As ReportLib.Attribute In elem.GetAttributes()
            result.Add(attrItem, String.Format("{0}.{1}.{2}", Config.TheInstance.AppPrefix, elem.Name, attrItem.Name).ToLower())
        Next

        ScanChildAttributeName(elem, result)

        Return result
    End Function

    ''' <summary>
    ''' For element A with child B, an attribute of B becomes prefix.a.b.attr. If B has a child C,
    ''' the recursion passes "A" as currentLevel, so C's attribute becomes prefix.a.b.c.attr, and a
    ''' grandchild D gets prefix.a.b.c.d.attr. Children without children are not recursed into, but
    ''' their attributes are still added.
    ''' </summary>
    Private Sub ScanChildAttributeName(ByVal elem As GARTAROElement, ByVal result As Hashtable, Optional ByVal currentLevel As String = Nothing)

        Dim childElems As ICollection = elem.GetChildElements()

        If childElems.Count > 0 Then
            For Each childElem As GARTAROElement In childElems
                If childElem.GetChildElements().Count > 0 Then
                    If currentLevel Is Nothing Then
                        ScanChildAttributeName(childElem, result, elem.Name)
                    Else
                        ScanChildAttributeName(childElem, result, currentLevel & "." & elem.Name)
                    End If
                End If

                For Each attrItem As ReportLib.Attribute In childElem.GetAttributes()
                    If currentLevel Is Nothing Then
                        result.Add(attrItem, String.Format("{0}.{1}.{2}.{3}", Config.TheInstance.AppPrefix, elem.Name, childElem.Name, attrItem.Name).ToLower())

                    Else
                        result.Add(attrItem, String.Format("{0}.{1}.{2}.{3}.{4}", Config.TheInstance.AppPrefix, currentLevel, elem.Name, childElem.Name, attrItem.Name).ToLower())

                    End If

                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' The filter is built without braces for DataTable.Select, and ".sfx" is appended to the
    ''' dataname of each matching row.
    ''' </summary>
    Private Shared Sub AddPrefixToDataNameInParameters(ByVal Parameters As GALRIRIX.GARTARO.Data.ParamsDS, ByVal idList As IList, ByVal sfx As Integer)
        For Each row As ParamsDS.ParamsRow In Parameters.Params.Select(GetParamIdentitiesQuery(idList, False))
            row.dataname += "." & sfx.ToString()
        Next
    End Sub

    ''' <summary>
    ''' ENewsPaper and EPublication share suffix 5. Each call appends, so a row in two id lists, or
    ''' a second run, gets stacked suffixes.
    ''' </summary>
    Friend Shared Sub AddPrefixToDataName(ByVal Parameters As GALRIRIX.GARTARO.Data.ParamsDS)
        AddPrefixToDataNameInParameters(Parameters, ETax._ParamIdentities, 2)
        AddPrefixToDataNameInParameters(Parameters, ECourt._ParamIdentities, 3)
        AddPrefixToDataNameInParameters(Parameters, EBank._ParamIdentities, 4)
        AddPrefixToDataNameInParameters(Parameters, ENewsPaper._ParamIdentities, 5)
        AddPrefixToDataNameInParameters(Parameters, EPublication._ParamIdentities, 5)
        AddPrefixToDataNameInParameters(Parameters, EOrganization._ParamIdentities, 6)
        AddPrefixToDataNameInParameters(Parameters, EOther._ParamIdentities, 7)
        AddPrefixToDataNameInParameters(Parameters, ESelfControl._ParamIdentities, 9)
        AddPrefixToDataNameInParameters(Parameters, ECreditor._ParamIdentities, 1)
    End Sub


    ''' <summary>
    ''' When no node with this key exists under /elements, nothing is added. Otherwise the inner XML
    ''' of its "имя" and "адрес" children is copied into new name and address nodes.
    ''' </summary>
    Private Shared Sub AddAddressToRoot(ByVal xmldom As System.Xml.XmlDocument, ByVal root As System.Xml.XmlNode, ByVal key As String)
        Dim addresseeXml As System.Xml.XmlNode = xmldom.SelectSingleNode("/elements/" & key)
        If Not addresseeXml Is Nothing Then
            Dim addressee As System.Xml.XmlNode = xmldom.CreateElement("addressee")
            Dim name As System.Xml.XmlElement = xmldom.CreateElement("name")
            name.InnerXml = addresseeXml("имя").InnerXml()
            addressee.AppendChild(name)
            Dim address As System.Xml.XmlElement = xmldom.CreateElement("address")
            address.InnerXml = addresseeXml("адрес").InnerXml()
            addressee.AppendChild(address)
            root.AppendChild(addressee)
        End If
    End Sub


    ''' <summary>
    ''' The "addressies" node is appended under /elements first and then filled with one addressee
    ''' for each present key, in the fixed order below.
    ''' </summary>
    Public Overrides Function ConvertToXmlDom() As System.Xml.XmlDocument
        Dim xmldom As System.Xml.XmlDocument = MyBase.ConvertToXmlDom()
        Dim addresses As System.Xml.XmlNode = xmldom.CreateElement("addressies")
        xmldom.SelectSingleNode("/elements").AppendChild(addresses)
        AddAddressToRoot(xmldom, addresses, "ифнс")
        AddAddressToRoot(xmldom, addresses, "банк")
        AddAddressToRoot(xmldom, addresses, "суд")
        AddAddressToRoot(xmldom, addresses, "организация")
        AddAddressToRoot(xmldom, addresses, "газета")
        AddAddressToRoot(xmldom, addresses, "фискальный_орган")
        AddAddressToRoot(xmldom, addresses, "уполномоченный_орган")
        AddAddressToRoot(xmldom, addresses, "сро")
        AddAddressToRoot(xmldom, addresses, "кредитор")
        Return xmldom
    End Function
End Class

Public Delegate Sub DocumentGeneratorInitEventHandler(ByVal sender As Object, ByVal e As DocumentGeneratorInitEventArgs)
Public Delegate Sub ParameterNotFoundEventHandler(ByVal sender As Object, ByVal e As ParameterNotFoundEventArgs)
