' Migration for version 2.4.12.0. Its only change adds a "note" column to "RegistryCreditor grid"
' through AddNewColumns. Update is not overridden, and the base Update changes nothing because the
' update and delete lists are empty.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2412
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2412))
        m_version = New Version(2, 4, 12, 0)
    End Sub

    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        ' Any other grid gets an empty table, which AddNewColumns skips.
        Select Case GridName
            Case "RegistryCreditor grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(1, _
                "note", "Отметки", 150, True, True))
        End Select
        ColumnList = MakeHashtable(CollumnInfoList)
        Return ColumnList
    End Function

    Public Overloads Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable

        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Return MakeHashtable(CollumnInfoList)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        Dim DeleteColumnNames As System.Collections.Specialized.StringCollection
        DeleteColumnNames = New System.Collections.Specialized.StringCollection()
        Return DeleteColumnNames
    End Function

End Class
