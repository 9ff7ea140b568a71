' Migration for version 2.5.11.0. For "MailOut grid" and "MailIn grid" it changes only default
' layouts, those whose key_grid ends with ".По умолчанию": there mail_number gets sortIndex "1"
' and sortDirection "Ascending". Other columns keep their saved sort. Other grids pass to the base
' Update, which changes nothing because its lists are empty.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2511
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2511))
        m_version = New Version(2, 5, 11, 0)
    End Sub

    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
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
    ''' <summary>
    ''' Both mail grids take the same sort change and bypass the base Update.
    ''' </summary>
    Public Overrides Sub Update(ByVal GridName As String)
        Select Case GridName
            Case "MailOut grid"
                UpdateSortPref(GridName)
            Case "MailIn grid"
                UpdateSortPref(GridName)
            Case Else
                MyBase.Update(GridName)
        End Select
    End Sub

    ''' <summary>
    ''' key_grid is present on every selected entry for a non-empty GridName, because the selection
    ''' itself tests starts-with on it.
    ''' </summary>
    Private Sub UpdateSortPref(ByVal GridName As String)
        Dim nodes As Xml.XmlNodeList
        nodes = Me.GetSectionColumnSettings(GridName)
        For Each node As Xml.XmlNode In nodes
            Dim fild, grid As Xml.XmlNode
            fild = GetChildColumNode(node, "field")
            grid = GetChildColumNode(node, "key_grid")
            ' And evaluates both sides, so field must exist on every entry. Only mail_number
            ' changes; whichever column already holds sortIndex 0 keeps it.
            If fild.InnerText = "mail_number" And grid.InnerText.EndsWith(".По умолчанию") Then
                Dim sort As Xml.XmlNode
                Dim sortDirect As Xml.XmlNode
                sort = GetChildColumNode(node, "sortIndex")
                sort.InnerText = "1"
                sortDirect = GetChildColumNode(node, "sortDirection")
                ' The direction is written as the name "Ascending", not the integer form the base
                ' Update writes.
                sortDirect.InnerText = "Ascending"
            End If

        Next
    End Sub
End Class
