Namespace GARTARO.Data.CS.Subsidiary
''' <summary>The page the subsidiary liability window opens on.</summary>
Public Enum SubsidiaryTabs
    Main = 0
    Documents = 1
End Enum
End Namespace
