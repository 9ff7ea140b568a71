Namespace CreditorClaims
''' <summary>When a menu command is enabled (MenuEntry.Permission, read by MenuCommandItem and CommandTask).</summary>
Public Enum ProcedureScope
    Always
    Proc
    Group
    ProcOrGroup
End Enum
End Namespace
