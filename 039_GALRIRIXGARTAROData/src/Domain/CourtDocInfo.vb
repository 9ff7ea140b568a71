Namespace GARTARO.Domain

    ''' <summary>A court document of a procedure (a row of CourtDocuments) as the court documents page sends and shows it.</summary>
    Public Class CourtDocInfo
        Public Property Id As Guid
        Public Property ManProcId As Guid
        ''' <summary>The file: relative to the file storage root when InFileStorage, else as chosen.</summary>
        Public Property FilePath As String
        Public Property InFileStorage As Boolean
        Public Property Name As String
        Public Property Type As String
        Public Property PublishDate As DateTime
    End Class

End Namespace
