Namespace GARTARO.Data.CS.AttachedFile
''' <summary>Finds, among the files of an item, one of those just added (by name).</summary>
Public Class FileNameFilter
    Public Property FileNames As List(Of String) = New List(Of String)

    Public Function MatchesFileName(ByVal file As AttachedFileInfo) As Boolean
        Return FileNames.Contains(file.Name, StringComparer.OrdinalIgnoreCase)
    End Function
End Class
End Namespace
