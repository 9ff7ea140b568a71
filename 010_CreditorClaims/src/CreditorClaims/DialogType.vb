Namespace CreditorClaims
''' <summary>What the procedure properties form is opened for (its _formMode, also compared as a number).</summary>
Public Enum DialogType
    Creating = 1
    Editing = 2
    ''' <summary>A procedure being moved into another type.</summary>
    Merge = 3
End Enum
End Namespace
