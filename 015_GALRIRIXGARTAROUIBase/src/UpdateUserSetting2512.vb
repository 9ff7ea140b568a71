' Migration for version 2.5.12.0. In default layouts of "MailOut grid" and "MailIn grid" (key_grid
' ending ".По умолчанию") it resets the whole sort: send_date first, mail_number second, both
' ascending, and every other column unsorted. Other layouts and grids keep their sort. The base
' Update handles other grids and changes nothing here.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2512
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2512))
        m_version = New Version(2, 5, 12, 0)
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
    ''' Example: a default layout with send_date, mail_number and a third field ends with sortIndex
    ''' 0/Ascending, 1/Ascending and -1/None.
    ''' </summary>
    Private Sub UpdateSortPref(ByVal GridName As String)
        Dim nodes As Xml.XmlNodeList
        nodes = Me.GetSectionColumnSettings(GridName)
        For Each node As Xml.XmlNode In nodes
            Dim fild, grid As Xml.XmlNode
            fild = GetChildColumNode(node, "field")
            grid = GetChildColumNode(node, "key_grid")
            ' Layouts whose key does not end with ".По умолчанию" are skipped whole, so user-made
            ' layouts keep their sort.
            If grid.InnerText.EndsWith(".По умолчанию") Then
                If fild.InnerText = "mail_number" Then
                    Dim sort As Xml.XmlNode
                    Dim sortDirect As Xml.XmlNode
                    sort = GetChildColumNode(node, "sortIndex")
                    sort.InnerText = "1"
                    sortDirect = GetChildColumNode(node, "sortDirection")
                    sortDirect.InnerText = "Ascending"
                End If
                If fild.InnerText = "send_date" Then
                    Dim FildSort As Xml.XmlNode
                    Dim FildSortDirect As Xml.XmlNode
                    FildSort = GetChildColumNode(node, "sortIndex")
                    FildSort.InnerText = "0"
                    FildSortDirect = GetChildColumNode(node, "sortDirection")
                    FildSortDirect.InnerText = "Ascending"
                End If
                ' This branch catches every field other than the two named ones, so after the pass
                ' they are the only sorted columns.
                If Not (fild.InnerText = "send_date" Or fild.InnerText = "mail_number") Then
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
