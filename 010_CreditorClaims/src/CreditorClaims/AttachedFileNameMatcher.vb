Imports GARTARO.Data.CS.AttachedFile

Namespace CreditorClaims
    Partial Public Class ItemEditForm

        ''' <summary>Finds the first attached file whose name is one of the names just added (AddAttachment).</summary>
        Private Class AttachedFileNameMatcher
            Public Property TargetNames As New List(Of String)

            Public Function MatchesName(ByVal file As AttachedFileInfo) As Boolean
                Return TargetNames.Contains(file.Name)
            End Function
        End Class

    End Class
End Namespace
