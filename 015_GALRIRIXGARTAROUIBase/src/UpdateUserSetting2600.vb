' Migration for version 2.6.0.0. For "RegistryCreditor grid" it resets the sort of default layouts
' (key_grid ending ".По умолчанию"): number_line first, creditor_no second, both ascending, and
' every other column unsorted. Other grids pass to the base Update, which changes nothing because
' its lists are empty.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2600
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2600))
        m_version = New Version(2, 6, 0, 0)
    End Sub

    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable

        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Return MakeHashtable(CollumnInfoList)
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
    ''' The creditor grid takes only this sort reset; the base Update is skipped for it.
    ''' </summary>
    Public Overrides Sub Update(ByVal GridName As String)
        Select Case GridName
            Case "RegistryCreditor grid"
                UpdateSortPref(GridName)
            Case Else
                MyBase.Update(GridName)
        End Select
    End Sub

    ''' <summary>
    ''' Example: a default layout holding number_line, creditor_no and a third column ends with
    ''' sortIndex 0/Ascending, 1/Ascending and -1/None. The key_grid check keeps user-made layouts
    ''' as saved.
    ''' </summary>
    Private Sub UpdateSortPref(ByVal GridName As String)
        Dim nodes As Xml.XmlNodeList
        nodes = Me.GetSectionColumnSettings(GridName)
        For Each node As Xml.XmlNode In nodes
            Dim fild, grid As Xml.XmlNode
            fild = GetChildColumNode(node, "field")
            grid = GetChildColumNode(node, "key_grid")
            If grid.InnerText.EndsWith(".По умолчанию") Then
                If fild.InnerText = "number_line" Then
                    Dim sort As Xml.XmlNode
                    Dim sortDirect As Xml.XmlNode
                    sort = GetChildColumNode(node, "sortIndex")
                    sort.InnerText = "0"
                    sortDirect = GetChildColumNode(node, "sortDirection")
                    sortDirect.InnerText = "Ascending"
                End If
                If fild.InnerText = "creditor_no" Then
                    Dim FildSort As Xml.XmlNode
                    Dim FildSortDirect As Xml.XmlNode
                    FildSort = GetChildColumNode(node, "sortIndex")
                    FildSort.InnerText = "1"
                    FildSortDirect = GetChildColumNode(node, "sortDirection")
                    FildSortDirect.InnerText = "Ascending"
                End If
                ' Comparison binds tighter than Not, and Not tighter than And, so this reads as
                ' "neither number_line nor creditor_no" and covers every remaining field.
                If Not fild.InnerText = "number_line" And Not fild.InnerText = "creditor_no" Then
                    Dim FildSort As Xml.XmlNode
                    Dim FildSortDirect As Xml.XmlNode
                    FildSort = GetChildColumNode(node, "sortIndex")
                    FildSort.InnerText = "-1"
                    FildSortDirect = GetChildColumNode(node, "sortDirection")
                    FildSortDirect.InnerText = "None"
                End If
            End If

        Next
    End Sub
End Class
