Namespace Lookup
    ''' <summary>
    ''' Kinds of lookup a caller can choose from.
    ''' </summary>
    Public Enum TypeLookup
        Lookup
        LightLookup
        NewCounterparty
    End Enum
End Namespace
