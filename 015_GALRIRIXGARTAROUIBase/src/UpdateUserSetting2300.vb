' Migration that reports version 2.2.18.0. It adds an "inventory_number" column to
' "MassaAllByGroup grid" through AddNewColumns. In Update it renames the field "procedure_finish"
' to "procedure_stop" in saved "Procedures templates grid" layouts, and every other grid passes to
' the base Update, which changes nothing here.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting2300
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting2300))
        m_version = New Version(2, 2, 18, 0)
    End Sub

    ''' <summary>
    ''' inventory_number is built with a fixed False where the 1.8 migration passed visibale, so the
    ''' IsDefault flag has no effect here.
    ''' </summary>
    Public Overloads Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
        Dim ColumnList As Hashtable
        Dim CollumnInfoList As ArrayList
        CollumnInfoList = New ArrayList
        Select Case GridName
            Case "MassaAllByGroup grid"
                CollumnInfoList.Add( _
                New GALRIRIX.Common.UI.Grids.ColumnInfo(1, _
                "inventory_number", "Инв. №", 50, True, False))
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
    ''' The renamed grid bypasses the base Update; its update and delete lists are empty anyway.
    ''' </summary>
    Public Overrides Sub Update(ByVal GridName As String)
        Select Case GridName
            Case "Procedures templates grid"
                UpdateFildName("procedure_finish", "procedure_stop", GridName)
            Case Else
                MyBase.Update(GridName)

        End Select
    End Sub

    ''' <summary>
    ''' Only the field text of matching entries changes; positions, widths and sort settings are
    ''' kept. After one run no entry holds the old name, so repeating it does nothing.
    ''' </summary>
    Private Sub UpdateFildName(ByVal oldName As String, ByVal newName As String, ByVal GridName As String)

        Dim nodes As Xml.XmlNodeList
        Dim node As Xml.XmlNode
        Dim FildNode As Xml.XmlNode

        nodes = Me.GetSectionColumnSettings(GridName)
        For Each node In nodes
            FildNode = Me.GetChildColumNode(node, "field")
            If FildNode.InnerText = oldName Then
                FildNode.InnerText = newName

            End If

        Next
    End Sub
End Class
