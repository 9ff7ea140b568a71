Namespace CreditorClaims
''' <summary>The kind of debtor the registry's menus are built for.</summary>
Public Enum BuilderMode
    Standart
    Physical
    Builder
End Enum
End Namespace
