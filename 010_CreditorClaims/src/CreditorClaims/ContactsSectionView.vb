' Defines the contacts grid: five default columns, sorted ascending by full name, over a
' ContactsSectionState that lists all contacts rather than one procedure's creditors. The
' Controller getter returns the last ContactLogger made and ignores what the setter stored.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>The grid of the contacts section; its controller is the contacts controller (ContactLogger).</summary>
Public Class ContactsSectionView
    Inherits GridSectionControl

    Private Shared ReadOnly m_defaultColumns As ColumnInfo() = {
        New ColumnInfo("ContactFullName", "Наименование", 300, True, True, Xceed.Grid.SortDirection.Ascending, 0),
        New ColumnInfo("inn", "ИНН", 100, True, True),
        New ColumnInfo("ogrn", "ОГРН", 120, True, True),
        New ColumnInfo("city", "Город", 150, True, True),
        New ColumnInfo("a_address", "Адрес", 250, True, True)}

    Public Overrides Property Controller As IController
        Get
            Return ContactLogger.ContactControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            ' Each read builds a new state, so its cached table starts empty and is loaded again.
            Return New ContactsSectionState(Me, False)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return m_defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "Contacts grid"
        End Get
    End Property

End Class
End Namespace
