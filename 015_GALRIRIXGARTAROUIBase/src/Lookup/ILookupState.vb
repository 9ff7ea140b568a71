' Defines a lookup's state: the selected row, the selected rows with or without analytics entries,
' and the settable source table.
Imports System.Data
Imports GALRIRIX.GARTARO.UIBase.Entities

Namespace Lookup
    Public Interface ILookupState
        ReadOnly Property SelectItem() As DataRow
        ReadOnly Property SelectRows(ByVal getIncludingAnalytics As Boolean) As ArrayList
        Property Source() As DataTable
    End Interface

End Namespace
