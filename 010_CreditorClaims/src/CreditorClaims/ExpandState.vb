Namespace CreditorClaims

''' <summary>
''' The state of the main form's task panel: open, narrowed to its strip, or not shown.
''' </summary>
Public Enum ExpandState
    Expanded
    Collapsed
    Hidden
End Enum

End Namespace
