' Migration for version 2.6.19.0. Its only change removes every "canvote" entry from saved
' "RegistryClaimBuildings grid" layouts, through the delete step of the base Update. No columns
' are added or changed.
Imports System.Collections.Specialized
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2619
    Inherits BaseUpdateUserSettings

    Sub New()
        MyBase.New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2619))
        m_version = New Version(2, 6, 19, 0)
    End Sub

    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Return MakeHashtable(CollumnInfoList)
    End Function

    Public Overloads Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Return MakeHashtable(CollumnInfoList)
    End Function

    Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
        Dim DeleteColumnNames As System.Collections.Specialized.StringCollection
        DeleteColumnNames = New System.Collections.Specialized.StringCollection()
        Select Case GridName
            Case "RegistryClaimBuildings grid"
                ' The removal reaches every layout whose key_grid starts with the grid name. The
                ' positions of the remaining entries are not renumbered.
                DeleteColumnNames.Add("canvote")
        End Select
        Return DeleteColumnNames
    End Function

End Class
