Namespace Lookup
    ''' <summary>
    ''' Kinds of lookup a caller can choose from.
    ''' </summary>
    Public Enum TypeLookup
        Lookup
        LightLookup
        NewCounterparty
        ' The names the program's other versions give to a plain lookup (MultiSelect lets several rows be chosen).
        [Default]
        Classic
        Combo
        Contact
        ContactLookup
        Creditor
        MultiSelect
        Normal
        [Single]
        SingleSelect
        SoftukLookup
        Standart
    End Enum
End Namespace
