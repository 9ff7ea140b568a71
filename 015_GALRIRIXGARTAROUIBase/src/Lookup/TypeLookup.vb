Namespace Lookup
    ''' <summary>
    ''' Kinds of lookup a caller can choose from.
    ''' </summary>
    Public Enum TypeLookup
        Lookup
        LightLookup
        NewCounterparty
        ' MultiSelect keeps a value of its own: LookupSettings tells a multi-select lookup by it.
        MultiSelect
        ' The names the program's other versions give to a plain lookup: each is another name of Lookup.
        [Default] = Lookup
        Classic = Lookup
        Combo = Lookup
        Contact = Lookup
        ContactLookup = Lookup
        Creditor = Lookup
        Normal = Lookup
        [Single] = Lookup
        SingleSelect = Lookup
        SoftukLookup = Lookup
        Standart = Lookup
    End Enum
End Namespace
