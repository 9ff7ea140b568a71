' Migration for version 2.6.16.0. It adds a Bool "canvote" column to "RegistryClaimBuildings grid"
' through AddNewColumns. When Update runs for that grid, it moves the include entry and every
' later entry one place on in each saved layout, instead of calling the base Update. Other grids
' go to the base Update, which changes nothing because the update and delete lists are empty.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2616
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2616))
        m_version = New Version(2, 6, 16, 0)
    End Sub

    ''' <summary>
    ''' The fixed True in the sixth position means the IsDefault flag passed as visibale has no
    ''' effect on this column.
    ''' </summary>
    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "RegistryClaimBuildings grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(1, _
                "canvote", "Голосующее", 50, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Bool))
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

    ''' <summary>
    ''' The shift replaces the base Update for this grid; nothing else in its saved entries changes.
    ''' </summary>
    Public Overrides Sub Update(ByVal GridName As String)
        Select Case GridName
            Case "RegistryClaimBuildings grid"
                UpdateFildName("include", GridName)
            Case Else
                MyBase.Update(GridName)

        End Select
    End Sub

    ''' <summary>
    ''' From the first include entry onward, every entry's visibleIndex goes up by one, in
    ''' document order. find starts again for each layout. Example: 2,
    ''' 3, 4 become 3, 4, 5.
    ''' </summary>
    Private Sub UpdateFildName(ByVal Name As String, ByVal GridName As String)

        Dim nodes As Xml.XmlNodeList
        Dim node As Xml.XmlNode
        Dim FildNode As Xml.XmlNode
        Dim VisibleIndexNode As Xml.XmlNode
        Dim find As Boolean
        ' VB compares Nothing as an empty string, so the first entry with a non-empty key starts a
        ' new layout and clears find.
        Dim LayoutKey As String = Nothing

        nodes = Me.GetSectionColumnSettings(GridName)
        For Each node In nodes
            ' Every entry sits under the DSSettings root; a layout's entries share its key_grid.
            If Me.GetChildColumNode(node, "key_grid").InnerText <> LayoutKey Then
                find = False
                LayoutKey = Me.GetChildColumNode(node, "key_grid").InnerText
            End If
            FildNode = Me.GetChildColumNode(node, "field")
            ' Example across two layouts: A holds a(0), include(1), b(2) and B holds c(0), d(1). A
            ' becomes 0, 2, 3, while B has no include and is unchanged.
            If find OrElse FildNode.InnerText = Name Then
                find = True
                VisibleIndexNode = Me.GetChildColumNode(node, "visibleIndex")
                ' CInt throws on text that is not a whole number; the sum is written back as text.
                VisibleIndexNode.InnerText = CInt(VisibleIndexNode.InnerText) + 1

            End If

        Next
    End Sub
End Class
