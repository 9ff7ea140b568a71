Option Explicit On
Option Strict On

Imports GALRIRIX.GARTARO.Data
Imports System.Xml
Imports System.Text

Public Module XmlUtils
    Private Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(XmlUtils))

    ''' <summary>
    ''' Добавляем к заданному элементу текстовый элемент
    ''' </summary>
    ''' <param name="ValueIsXML">Флаг значение value как XML подстановку (false - как текст)</param>
    Public Sub AppendTextNode(ByVal xmldom As XmlDocument, ByVal element As System.Xml.XmlElement, ByVal name As String, ByVal value As String, Optional ByVal ValueIsXML As Boolean = False)
        Dim newelement As XmlElement = xmldom.CreateElement(name)
        ' With ValueIsXML the value is parsed as markup and malformed input throws; otherwise
        ' InnerText escapes it as plain text.
        If ValueIsXML Then
            newelement.InnerXml = value
        Else
            newelement.InnerText = value
        End If
        element.AppendChild(newelement)
    End Sub

    Friend Function NewParamNode(ByRef xmldom As System.Xml.XmlDocument, ByVal FieldName As String, ByVal Value As String) As System.Xml.XmlNode
        ' Each "." in the field name becomes "_dot_" in the element name, so "org.inn" gives
        ' org_dot_inn; the "name" attribute keeps the original spelling.
        Dim newnode As System.Xml.XmlNode = xmldom.CreateElement(FieldName.Replace(".", "_dot_"))
        newnode.Attributes.Append(xmldom.CreateAttribute("name"))
        newnode.Attributes("name").InnerText = FieldName
        ' The value is parsed as markup with no catch here, so malformed input throws to the
        ' caller.
        newnode.InnerXml = Value
        Return newnode
    End Function

    Friend Function NewParamNodeCDATA(ByRef xmldom As System.Xml.XmlDocument, ByVal FieldName As String, ByVal Value As String) As System.Xml.XmlNode
        Dim newnode As System.Xml.XmlNode = xmldom.CreateElement(FieldName.Replace(".", "_dot_"))
        newnode.Attributes.Append(xmldom.CreateAttribute("name"))
        newnode.Attributes("name").InnerText = FieldName
        ' A CDATA section cannot hold "]]>", so the sequence is split with a space; the stored
        ' text differs from the input by that one space.
        newnode.AppendChild(xmldom.CreateCDataSection(Value.Replace("]]>", "]] >")))
        Return newnode
    End Function

    ''' <summary>
    ''' Формирует узел для подстановки в xml-страницу
    ''' </summary>
    Friend Function NewParamNode(ByRef xmldom As System.Xml.XmlDocument, ByVal row As InternalDS.PropsRow) As System.Xml.XmlNode
        Dim tn As String, xn As XmlElement
        tn = (row.datasource + "." + row.dataname)

        xn = xmldom.CreateElement(tn.Replace(".", "_dot_"))
        xn.Attributes.Append(xmldom.CreateAttribute("name"))
        xn.Attributes("name").InnerText = row.datasource + "." + row.dataname

        If row.cdata Then
            xn.AppendChild(xmldom.CreateCDataSection(row.value.Replace("]]>", "]] >")))
        Else
            ' A value that fails to parse does not throw: the element gets a fixed error text, and
            ' the parameter id and raw value are logged.
            Try
                xn.InnerXml = row.value
            Catch ex As Exception
                xn.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
                Log.Error("Error while retreiving NewParamNode(XmlDocument, As InternalDS.PropsRow)", ex)
                Log.ErrorFormat("Parametr: {0}. Problem parameter value is ""{1}"".", row.param_id, row.value)
            End Try
        End If

        Return xn
    End Function

    Friend Function NewParamNodeXML(ByRef xmldom As System.Xml.XmlDocument, ByVal row As InternalDS.PropsRow) As System.Xml.XmlNode
        Dim tn As String, xn As XmlElement
        tn = (row.datasource + "." + row.dataname)

        xn = xmldom.CreateElement(tn.Replace(".", "_dot_"))
        xn.Attributes.Append(xmldom.CreateAttribute("name"))
        xn.Attributes("name").InnerText = row.datasource + "." + row.dataname
        Dim corrected As String = String.Empty
        Try
            ' Values containing "<link", and the newlogo field, go verbatim as CDATA and are never
            ' parsed as markup.
            If (row.value.IndexOf("<link") <> -1 OrElse row.dataname = "newlogo") Then
                xn.AppendChild(xmldom.CreateCDataSection(row.value.Replace("]]>", "]] >")))
            Else
                ' Plain text is anything without "<td" or "<img" that does not load as one whole
                ' XML document, so a multi-root fragment is escaped too. And evaluates all three
                ' checks, so IsXMLString always runs. Example: "a<b", CRLF, "c" becomes
                ' "a&lt;b<br/>c"; a lone LF is not converted.
                If row.value.IndexOf("<td") = -1 And row.value.IndexOf("<img") = -1 _
                    And Not XmlUtils.IsXMLString(row.value) Then
                    corrected = XmlUtils.FilterNonXmlChars(row.value).Replace(vbCrLf, "<br/>")
                Else
                    corrected = row.value
                End If
                xn.InnerXml = corrected
            End If
        Catch ex As Exception
            xn.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
            Log.Error("Error while retreiving NewParamNodeXML", ex)
            Log.ErrorFormat("Parametr: {0}. Problem parameter value is ""{1}"". Corrected value is ""{2}"".", row.param_id, row.value, corrected)
        End Try

        Return xn
    End Function

    Friend Function NewFieldNodeCDATA(ByRef xmldom As System.Xml.XmlDocument, ByVal [field] As String, ByVal value As String) As System.Xml.XmlNode
        Dim xn As XmlElement = xmldom.CreateElement([field].Replace(".", "_dot_"))
        xn.Attributes.Append(xmldom.CreateAttribute("name"))
        xn.Attributes("name").InnerText = [field]
        xn.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        Return xn
    End Function
    Friend Function NewParamNode(ByRef xmldom As System.Xml.XmlDocument, ByVal [field] As String, ByVal value As String, ByVal cdata As Boolean) As System.Xml.XmlNode
        Dim xn As XmlElement = xmldom.CreateElement([field].Replace(".", "_dot_"))
        xn.Attributes.Append(xmldom.CreateAttribute("name"))
        xn.Attributes("name").InnerText = [field]
        If cdata Then
            xn.AppendChild(xmldom.CreateCDataSection(value.Replace("]]>", "]] >")))
        Else
            Try
                xn.InnerXml = value
            Catch ex As Exception
                xn.InnerXml = "ПРИ ПОДСТАНОВКЕ ПАРАМЕТРА ПРОИЗОШЛА ОШИБКА!"
                Log.Error("Error while retreiving NewParamNode(XmlDocument, String, String, Boolean)", ex)
                Log.ErrorFormat("Problem parameter: {0}. Problem parameter is ""{1}"".", [field], value)
            End Try
        End If
        Return xn
    End Function


    ''' <summary>
    ''' Escapes &amp;, &lt; and &gt;, and drops control characters except tab, CR and LF;
    ''' CR and LF are kept so the CRLF replacement in NewParamNodeXML
    ''' still finds them.
    ''' </summary>
    Friend Function FilterNonXmlChars(ByVal txt As String) As String
        Dim Buf As New StringBuilder, index As Integer
        For index = 0 To txt.Length - 1
            Dim letter As Char = txt(index)
            If letter = "&" Then
                Buf.Append("&amp;")
            ElseIf letter = "<" Then
                Buf.Append("&lt;")
            ElseIf letter = ">" Then
                Buf.Append("&gt;")
            Else
                ' Not binds tighter than Or, so this reads (not a control character) or
                ' tab, CR or LF.
                If Not Char.IsControl(letter) Or letter = ControlChars.Tab Or letter = ControlChars.Cr Or letter = ControlChars.Lf Then
                    Buf.Append(letter)
                End If
            End If
        Next
        FilterNonXmlChars = Buf.ToString()
    End Function

    Friend Function IsXMLString(ByVal txt As String) As Boolean
        Try
            Dim xmldoc As New XmlDocument
            ' With no resolver, loading never fetches external DTDs or entities.
            xmldoc.XmlResolver = Nothing
            xmldoc.LoadXml(txt)
        Catch e As XmlException
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Markup for the inner XML of a font element: a text whose tags (font, b, br…) already form
    ''' valid XML is kept, any other text has its markup characters escaped.
    ''' </summary>
    Friend Function MakeXmlFontTags(ByVal txt As String) As String
        If IsXMLString("<font>" & txt & "</font>") Then Return txt
        Return FilterNonXmlChars(txt)
    End Function
End Module
