' Migration for version 2.7.11.0. For "MassaAllByGroup grid" it adds an "is_write_off" column
' through AddNewColumns and overwrites the saved title, width and sort direction of "at_balance"
' through the base Update. Every other grid gets empty lists and is unchanged.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2711
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2711))
        m_version = New Version(2, 7, 11, 0)
    End Sub

    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "MassaAllByGroup grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(11, _
                "is_write_off", "Списано", 50, True, True))
        End Select
        ColumnList = MakeHashtable(CollumnInfoList)
        Return ColumnList
    End Function



    ''' <summary>
    ''' at_balance changes only in layouts that already hold it. Its sortDirection is also
    ''' overwritten with the integer form of whatever SortDir this ColumnInfo carries, and
    ''' visibleIndex only when its DefaultVisibleIndex is positive.
    ''' </summary>
    Public Overloads Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "MassaAllByGroup grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(12, _
                "at_balance", "На балансе", 100, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Bool))
        End Select
        ColumnList = MakeHashtable(CollumnInfoList)
        Return ColumnList
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        Dim DeleteColumnNames As System.Collections.Specialized.StringCollection
        DeleteColumnNames = New System.Collections.Specialized.StringCollection()
        Return DeleteColumnNames
    End Function

End Class
