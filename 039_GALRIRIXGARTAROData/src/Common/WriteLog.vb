Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The report of an import or export: lines written one by one into a text file of its own in
    ''' the temporary folder, which the log viewer (FormViewLog) then shows by LogFileName.
    ''' </summary>
    Public Class WriteLog

        Public ReadOnly Property LogFileName As String

        Public Sub New()
            LogFileName = Path.Combine(Settings.Instance.TempFolder, "log_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".txt")
            File.WriteAllText(LogFileName, String.Empty, Encoding.UTF8)
        End Sub

        Public Sub WriteLogText(ByVal text As String)
            ' Shared for reading and writing, so a viewer reading the log meanwhile (Mono keeps the
            ' first opener's sharing for the file) doesn't keep the worker from writing the next line.
            SyncLock Me
                Using writer As New StreamWriter(New FileStream(LogFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite), Encoding.UTF8)
                    writer.WriteLine(text)
                End Using
            End SyncLock
        End Sub

    End Class

End Namespace
