' Holds the settings for one lookup: its title, the filters it draws data from, a default filter,
' the lookup type, and flags for multi-select, the delete button and testing.
Namespace Lookup
    Public Class LookupSettings

        ''' <summary>
        ''' Title lookup
        ''' </summary>
        Public ReadOnly Title As String
        ''' <summary>
        ''' Filters datas
        ''' </summary>
        Public ReadOnly Filters As LookupFilter()

        Public IsMultiSelect As Boolean

        Public FilterDefault As LookupFilter

        Private Sub New(ByVal title As String)
            Me.Title = title
        End Sub

        ''' <summary>
        ''' IsMultiSelect is derived from the type at construction, and assigning TypeOfLookup later
        ''' does not update it.
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal lookupFilters As LookupFilter(), Optional ByVal type As TypeLookup = TypeLookup.Lookup)
            Me.New(title)
            Filters = lookupFilters
            TypeOfLookup = type
            IsMultiSelect = (type = TypeLookup.MultiSelect)
        End Sub

        Public IsBtnDelVisible As Boolean = False

        Public IsUnderTesting As Boolean

        Public TypeOfLookup As TypeLookup

    End Class
End Namespace
