Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

Namespace CreditorClaims
''' <summary>
''' Fetches a company's extract from the public state register of legal entities (egrul.nalog.ru)
''' by its INN or OGRN and stores it as a PDF in the given folder.
''' </summary>
Public NotInheritable Class ExtractFromEGRUL

    Private Const ServiceUrl As String = "https://egrul.nalog.ru/"

    ''' <summary>False when the register finds no company with the OGRN (or else the INN).</summary>
    Public Shared Function GenerateExtract(ByVal inn As String, ByVal ogrn As String, ByVal folderPath As String, ByVal name As String) As Boolean
        Dim query = If(String.IsNullOrWhiteSpace(ogrn), inn, ogrn)
        If String.IsNullOrWhiteSpace(query) Then Return False
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Dim search = JObject.Parse(Text.Encoding.UTF8.GetString(client.UploadValues(ServiceUrl, New NameValueCollection From {{"query", query.Trim()}})))
            Dim rows = JObject.Parse(client.DownloadString(ServiceUrl & "search-result/" & CStr(search("t"))))("rows")
            If rows Is Nothing OrElse Not rows.HasValues Then Return False
            Dim token = CStr(rows(0)("t"))
            client.DownloadString(ServiceUrl & "vyp-request/" & token)
            For attempt = 1 To 20
                If CStr(JObject.Parse(client.DownloadString(ServiceUrl & "vyp-status/" & token))("status")) = "ready" Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Directory.CreateDirectory(folderPath)
            Dim fileName = String.Format("Выписка из ЕГРЮЛ {0} {1:dd.MM.yyyy}.pdf", GALRIRIX.GARTARO.Common.Util.NormalizeFileName(name), Date.Today)
            client.DownloadFile(ServiceUrl & "vyp-download/" & token, Path.Combine(folderPath, fileName))
        End Using
        Return True
    End Function

End Class
End Namespace
