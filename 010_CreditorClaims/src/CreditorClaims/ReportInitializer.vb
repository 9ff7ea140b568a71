Namespace CreditorClaims
''' <summary>
''' Checks the document templates once the generator has loaded their list: the folder for the
''' user's own templates is made if missing, and every listed form or blank that is not on disk
''' is logged.
''' </summary>
Friend Class ReportInitializer

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ReportInitializer))

    Friend Shared Sub CheckReportTemplates()
        Dim config = GALRIRIX.ReportLib.Config.TheInstance
        If Not String.IsNullOrEmpty(config.TplCustomDir) Then IO.Directory.CreateDirectory(config.TplCustomDir)
        For Each documentId As String In GALRIRIX.ReportLib.DocumentFactory.TheInstance.DocumentIdList
            Dim meta = GALRIRIX.ReportLib.DocumentFactory.TheInstance.GetMetaInfo(documentId)
            For Each file As String In New String() {meta.Form, meta.Blank}
                If Not String.IsNullOrEmpty(file) AndAlso Not IO.File.Exists(file) Then
                    log.WarnFormat("Шаблон документа '{0}' не найден: {1}", meta.Name, file)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
