Imports System.IO
Imports System.Text

Namespace App.Mail
    ''' <summary>
    ''' The file of a postal registry for the post's batch upload: one line a letter, the fields separated by ";".
    ''' </summary>
    Public NotInheritable Class GenerationPrFile
        ''' <summary>
        ''' Writes rows (the first one the header) to "Реестр &lt;number&gt; &lt;case&gt;.csv" in folder and tells the user where it is.
        ''' </summary>
        Public Shared Sub GenerationFile(ByVal owner As IWin32Window, ByVal rows As List(Of String()), ByVal registryNumber As String, ByVal caseNumber As String, ByVal folder As String)
            Dim fileName As String = String.Format("Реестр {0} {1}", registryNumber, caseNumber).Trim()
            For Each invalid As Char In Path.GetInvalidFileNameChars()
                fileName = fileName.Replace(invalid, "_"c)
            Next
            fileName = Path.Combine(folder, fileName & ".csv")
            File.WriteAllLines(fileName, rows.Select(Function(fields) String.Join(";", fields.Select(Function(f) """" & If(f, String.Empty).Replace("""", """""") & """"))), New UTF8Encoding(True))
            MessageBox.Show(owner, "Файл для Почты России сохранён: " & fileName)
        End Sub
    End Class
End Namespace
