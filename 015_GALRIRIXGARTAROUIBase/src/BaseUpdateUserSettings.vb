''' <summary>
''' Rewrites a user-settings XML document in place so that saved grid column layouts match a newer
''' program version. Init must run first: it keeps the document and binds the "dc" prefix to the
''' root's namespace, and every query here depends on that binding. Update selects a grid's saved
''' column entries, overwrites title, width, position and sort of the columns from GetUpdateColumn,
''' and removes the entries named by GetDeleteColumn. AddNewColumns works on GridSettings objects
''' instead, adding the GetAddColumn columns a grid does not have yet. Subclasses supply the three
''' per-grid lists and set m_Log and m_version in their constructors.
''' </summary>
Public MustInherit Class BaseUpdateUserSettings
    Private docUserSettings As System.Xml.XmlDocument
    ''' <summary>
    ''' VB is case-insensitive, so CONST_PREFIX below is this field; every XPath spells element
    ''' names as this prefix, a colon and the local name, because namespaced elements can't be
    ''' matched by bare names.
    ''' </summary>
    Private const_prefix As String = "dc"
    Private nsmgr As System.Xml.XmlNamespaceManager


    Protected m_Log As log4net.ILog
    Protected m_version As Version
    Public Sub Init(ByVal SettingDoc As System.Xml.XmlDocument)
        docUserSettings = SettingDoc
        ' The manager shares the document's NameTable so prefixed queries resolve against it; no
        ' query here works until Init has run.
        nsmgr = New System.Xml.XmlNamespaceManager(docUserSettings.NameTable)
        ' The namespace comes from the document's first child node, so the settings element must
        ' be that first child.
        nsmgr.AddNamespace(CONST_PREFIX, RootNode.NamespaceURI)
    End Sub

    Public Overridable Sub Update(ByVal GridName As String)
        Dim ColumnSettings As System.Xml.XmlNodeList
        ' Entries are matched by key_grid prefix, so every saved layout of this grid is changed in
        ' one pass.
        ColumnSettings = GetSectionColumnSettings(GridName)
        Dim DeleteColumnList As System.Collections.Specialized.StringCollection
        Dim UpdateColumnList As Hashtable
        UpdateColumnList = GetUpdateColumn(GridName)
        DeleteColumnList = GetDeleteColumn(GridName)
        ' The node list is filled while it is read, so it is copied before entries are removed.
        Dim ColumnSettingsCopy As New ArrayList
        For Each ColumSetting As System.Xml.XmlNode In ColumnSettings
            ColumnSettingsCopy.Add(ColumSetting)
        Next
        For Each ColumSetting As System.Xml.XmlNode In ColumnSettingsCopy
            Dim field As System.Xml.XmlNode
            Dim minWidth As System.Xml.XmlNode
            Dim title As System.Xml.XmlNode
            Dim sortDirection As System.Xml.XmlNode
            Dim visibleIndex As System.Xml.XmlNode
            ' Each lookup returns Nothing when the entry lacks that child; field is always read,
            ' and the other four are used only when the field is listed for update.
            field = GetChildColumNode(ColumSetting, "field")
            title = GetChildColumNode(ColumSetting, "title")
            minWidth = GetChildColumNode(ColumSetting, "minwidth")
            visibleIndex = GetChildColumNode(ColumSetting, "visibleIndex")
            sortDirection = GetChildColumNode(ColumSetting, "sortDirection")
            If UpdateColumnList.ContainsKey(field.InnerText) Then
                Dim colInfo As GALRIRIX.Common.UI.Grids.ColumnInfo
                colInfo = CType(UpdateColumnList(field.InnerText), GALRIRIX.Common.UI.Grids.ColumnInfo)
                m_Log.InfoFormat("Update fild={0}, last value Title={1}, new value Title={2}", field.InnerText, title.InnerText, colInfo.Title)
                title.InnerText = colInfo.Title
                m_Log.InfoFormat("Update fild={0}, last value Minwidth={1}, new value Minwidth={2}", field.InnerText, minWidth.InnerText, colInfo.Width)
                minWidth.InnerText = colInfo.Width
                ' A DefaultVisibleIndex of 0 or less keeps the user's saved position; only a
                ' positive value replaces it.
                If colInfo.DefaultVisibleIndex > 0 Then visibleIndex.InnerText = colInfo.DefaultVisibleIndex.ToString
                m_Log.InfoFormat("Update field={0}, last value SortDirection={1}, new value SortDirection={2}", field.InnerText, sortDirection.InnerText, colInfo.SortDir)
                ' The sort direction is stored as the enum's integer value, not its name.
                sortDirection.InnerText = CType(colInfo.SortDir, Integer)
                colInfo = Nothing
            End If
            ' The delete check runs after the update, so a field in both lists is changed and then
            ' removed; removal goes through the root because the matched entries are its direct
            ' children.
            If DeleteColumnList.Contains(field.InnerText) Then
                m_Log.InfoFormat("Remove fild={0}", field.InnerText)
                RootNode.RemoveChild(ColumSetting)
            End If
        Next
        UpdateColumnList.Clear()
        DeleteColumnList.Clear()
    End Sub

    ''' <summary>
    ''' For each GridSettings, the grid's IsDefault flag reaches GetAddColumn as visibale; columns
    ''' whose name sd.Columns already holds are dropped, the rest go to FillGridSettings, and each
    ''' then takes its VisibleIndex from DefaultVisibleIndex.
    ''' </summary>
    Public Sub AddNewColumns(ByVal AllGridSettings As IList)
        Dim NewColumns As Hashtable
        Dim sd As GALRIRIX.Common.USettings.GridSettings
        'gridsettings
        Dim IsDefault As Boolean
        For Each sd In AllGridSettings
            IsDefault = sd.IsDefault
            NewColumns = GetAddColumn(sd.Grid, IsDefault)
            If NewColumns.Count > 0 Then
                For Each columnsettings As GALRIRIX.Common.USettings.ColumnSettings In sd.Columns
                    If NewColumns.Contains(columnsettings.Name) Then
                        NewColumns.Remove(columnsettings.Name)
                    End If
                Next
                GALRIRIX.Common.UI.Helpers.GridHelper.FillGridSettings(sd, New ArrayList(NewColumns.Values))
                Dim collumn As GALRIRIX.Common.UI.Grids.ColumnInfo
                For Each collumn In NewColumns.Values
                    ' The lookup by FieldName expects sd to hold a column for each remaining field
                    ' after FillGridSettings has run.
                    sd.GetColumnSettings(collumn.FieldName).VisibleIndex = collumn.DefaultVisibleIndex
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' Each version supplies, per grid name, columns to add, columns to overwrite and field names
    ''' to delete; an empty result leaves that grid as it is.
    ''' </summary>
    Public MustOverride Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
    Public MustOverride Function GetUpdateColumn(ByVal GridName As String) As Hashtable
    Public MustOverride Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection


    Function GetChildColumNode(ByVal ColumnNode As System.Xml.XmlNode, ByVal ChildNodeName As String) As System.Xml.XmlNode
        Dim minWidth As System.Xml.XmlNode
        minWidth = ColumnNode.SelectSingleNode(String.Format("{0}:{1}", CONST_PREFIX, ChildNodeName), nsmgr)
        Return minWidth
    End Function

    Public ReadOnly Property GetVersion() As Version
        Get
            Return m_version
        End Get
    End Property


    ''' <summary>
    ''' Example: GridName "MailOut grid" gives
    ''' dc:DSSettings/dc:DColumnSettings[starts-with(child::dc:key_grid,'MailOut grid')], which
    ''' matches every entry whose key_grid begins with that name, such as "MailOut grid.По
    ''' умолчанию".
    ''' </summary>
    Function GetSectionColumnSettings(ByVal GridName As String) As System.Xml.XmlNodeList

        Dim xpath As String
        xpath = String.Format("{1}:DSSettings/{1}:DColumnSettings[starts-with(child::{1}:key_grid,'{0}')]", GridName, CONST_PREFIX)

        Return docUserSettings.SelectNodes(xpath, nsmgr)
    End Function

    ReadOnly Property RootNode() As System.Xml.XmlNode
        Get
            Dim root As System.Xml.XmlNode
            root = Me.docUserSettings.ChildNodes(0)
            Return root
        End Get
    End Property

    ''' <summary>
    ''' Keys are FieldName, so callers look columns up by field; two entries with the same FieldName
    ''' make Hashtable.Add throw, and an empty list gives an empty table.
    ''' </summary>
    Protected Function MakeHashtable(ByVal CollumnInfoList As IList) As Hashtable
        Dim ColumnList As Hashtable
        ColumnList = New Hashtable
        Dim Collumn As GALRIRIX.Common.UI.Grids.ColumnInfo
        For Each Collumn In CollumnInfoList
            ColumnList.Add(Collumn.FieldName, Collumn)
        Next
        Return ColumnList
    End Function
End Class
