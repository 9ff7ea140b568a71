' Holds a filter type string and its item specifications, both fixed at construction, for
' IUserFilterState consumers. The filter instance is not stored; it is always read from the shared
' UserFilter.Instance.
Imports GALRIRIX.Filters.Interface

Namespace CreditorClaims
Public Class UserFilterState
    Implements IUserFilterState

    Private _filterSpecifications As FilterItemsSpecs
    Private _userFilterType As String

    Public ReadOnly Property FilterSpecifications As FilterItemsSpecs Implements IUserFilterState.FilterSpecifications
        Get
            Return _filterSpecifications
        End Get
    End Property

    Public ReadOnly Property UserFilterInstance As UserFilter Implements IUserFilterState.UserFilterInstance
        Get
            Return UserFilter.Instance
        End Get
    End Property

    Public ReadOnly Property UserFilterType As String Implements IUserFilterState.UserFilterType
        Get
            Return _userFilterType
        End Get
    End Property

    ''' <summary>
    ''' Both values are stored as given, and no check is made for Nothing.
    ''' </summary>
    Public Sub New(filterType As String, specs As FilterItemsSpecs)
        _userFilterType = filterType
        _filterSpecifications = specs
    End Sub
End Class
End Namespace
