' Migration for version 1.9.0.0. Its only change renames the field "name" to "readablename" in
' every saved "Procedures templates grid" layout. Every other grid goes to the base Update, which
' changes nothing because all three lists here are empty.
Imports GALRIRIX.Common.UI.Grids

Public Class UpdateUserSetting1900
    Inherits BaseUpdateUserSettings

    Sub New()
        m_Log = log4net.LogManager.GetLogger(GetType(GALRIRIX.GARTARO.UIBase.UpdateUserSetting1900))
        m_version = New Version(1, 9, 0, 0)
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
    ''' "Procedures templates grid" skips the base Update entirely; only its field text is changed.
    ''' </summary>
    Public Overrides Sub Update(ByVal GridName As String)
        Select Case GridName
            Case "Procedures templates grid"
                UpdateFildName("name", "readablename", GridName)
            Case Else
                MyBase.Update(GridName)

        End Select
    End Sub

    ''' <summary>
    ''' Scans every entry whose key_grid starts with GridName and changes only the field text, so
    ''' title, width and indices stay as saved. A second run finds no "name" left and changes
    ''' nothing.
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
