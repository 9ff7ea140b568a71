' The grid name and default columns a subclass passes in are kept in read-only fields and returned
' by the overridden properties. Every subclass shares one grouping choice, a single ungrouped
' list.
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
''' <summary>
''' A registry of premises shown as one list: RegistryClaimBuildingsContentControl and
''' RegistryCreditorBuildingsContentControl name the grid, its columns, their state and controller.
''' </summary>
Public MustInherit Class RegistryBuildingsContentControl
    Inherits LegendGridForm

    ''' <summary>
    ''' This is shared by all subclasses, and the only grouping offered is the flat list keyed
    ''' WithoutGroupingSettings.
    ''' </summary>
    Private Shared DefaultGroupsList As GroupingInfo() = {New GroupingInfo("Одним списком", "WithoutGroupingSettings")}

    Private ReadOnly m_gridName As String
    Private ReadOnly m_defaultColumnsList As ColumnInfo()

    Protected Sub New(ByVal gridName As String, ByVal defaultColumnsList As ColumnInfo())
        MyBase.New(False)
        m_gridName = gridName
        m_defaultColumnsList = defaultColumnsList
    End Sub

    ''' <summary>
    ''' The stored array itself is returned, so any change a caller makes to it is seen by later
    ''' reads.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return m_defaultColumnsList
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return m_gridName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return DefaultGroupsList
        End Get
    End Property
End Class
End Namespace
