' Passes raw HTML through to a report. A CRawHtml context carries style and body strings;
' ERawHtml's evaluation wraps each in an HtmlAttribute, whose XML conversion inserts the string as
' parsed markup instead of escaped text.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin
Imports System.Xml

Public Class CRawHtml

    Public style As String
    Public body As String

    Public Sub New(style As String, body As String)
        Me.style = style
        Me.body = body
    End Sub
End Class

Public Class HtmlAttribute : Inherits BaseAbstractAttribute

    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(name As String, ivalue As String)
        MyBase.New(name, ivalue)
    End Sub

    Public Sub New(name As String, ivalue As String, tag As Object)
        MyBase.New(name, ivalue, tag)
    End Sub

    Public Overrides Function ConvertToXmlElement(ByVal dom As System.Xml.XmlDocument) As XmlElement
        ' The element takes the lower-cased attribute name, so the two attributes become elements
        ' named style and body; setting InnerXml throws if Value is not well-formed XML.
        Dim el As XmlElement = dom.CreateElement(Name.ToLower())
        el.InnerXml = Value.ToString()
        Return el
    End Function
End Class

Public Class ERawHtml : Inherits Element

    Public style As HtmlAttribute
    Public body As HtmlAttribute


    Public Sub New()
        MyBase.New("html", ElementKind.Parent, "Прямой html-код")
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        If context Is Nothing Then Exit Sub
        ' Compares the exact type, so an object of a class derived from CRawHtml adds no
        ' attributes, just as a Nothing context does.
        If context.GetType Is GetType(CRawHtml) Then
            Me.style = New HtmlAttribute("style", DirectCast(context, CRawHtml).style)
            Me.body = New HtmlAttribute("body", DirectCast(context, CRawHtml).body)
            CreateAttribute(style)
            CreateAttribute(body)
        End If
    End Sub
End Class
