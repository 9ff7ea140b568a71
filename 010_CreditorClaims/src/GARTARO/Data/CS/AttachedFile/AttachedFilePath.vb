Namespace GARTARO.Data.CS.AttachedFile
''' <summary>The kinds of item whose files stand in their own folder of the procedure's storage.</summary>
Public Enum AttachedFilePath
    Photo
End Enum
End Namespace
