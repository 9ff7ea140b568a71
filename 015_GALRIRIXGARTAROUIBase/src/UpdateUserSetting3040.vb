' A user-settings upgrade step tagged with version 3.0.4.0. It adds and deletes no columns and
' updates only the Number column of the grid named "Assembly grid", giving it a new title and
' width 100.
Imports GALRIRIX.Common.UI.Grids.ColumnInfo
Imports GALRIRIX.Common.USettings
Public Class UpdateUserSetting3040
    Inherits BaseUpdateUserSettings

    Public Sub New()
        MyBase.New()
        m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting3040))
        m_version = New System.Version(3, 0, 4, 0)

    End Sub
    Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As System.Collections.Hashtable

    
        Return MakeHashtable(New ArrayList)
    End Function

    Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
        Dim lst As New ArrayList
        ' Any other grid name yields an empty table, so this step changes only that one grid.
        Select Case GridName
            Case "Assembly grid"
                lst.Add(New GALRIRIX.Common.UI.Grids.ColumnInfo("Number", "Номер", 100, True, False))

        End Select
        Return MakeHashtable(lst)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection

     
        Return New System.Collections.Specialized.StringCollection
    End Function
End Class
