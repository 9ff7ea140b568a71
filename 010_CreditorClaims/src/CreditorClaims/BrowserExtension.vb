Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json

''' <summary>
''' Calls into the page of a form's WebBrowser: a function by its name ("window.externalObj.success")
''' with its arguments, or a piece of script with a return ("return window.getContentFromTab();").
''' The workers answer the page from their own threads, so the call goes over to the browser's thread.
''' </summary>
Public Module BrowserExtension

    <Extension()>
    Public Function InvokeScript(ByVal browser As WebBrowser, ByVal script As String, ParamArray args As Object()) As Object
        If browser.InvokeRequired Then
            Return browser.Invoke(New Func(Of WebBrowser, String, Object(), Object)(AddressOf InvokeScript), browser, script, args)
        End If
        If browser.Document Is Nothing Then Return Nothing
        Dim code As String
        If script.Contains("(") OrElse script.Contains(" ") Then
            code = "(function(){" & script & "})()"
        Else
            Dim values = If(args, New Object() {}).Select(Function(a) JsonConvert.SerializeObject(a))
            code = script & "(" & String.Join(",", values) & ")"
        End If
        Return browser.Document.InvokeScript("eval", New Object() {code})
    End Function

    <Extension()>
    Public Sub InvokeVoidScript(ByVal browser As WebBrowser, ByVal script As String, ParamArray args As Object())
        InvokeScript(browser, script, args)
    End Sub

End Module
