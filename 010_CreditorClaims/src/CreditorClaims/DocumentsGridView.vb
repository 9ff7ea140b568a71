' Shows document templates grouped by activity in an Xceed grid, with coloured group headers,
' remembered collapse states and Info and Done header buttons. When a group appears, GroupAdded
' colours its header from the activity's done, hidden and deadline fields, restores or applies its
' collapsed state from GroupStates, and wires the header clicks. OnGroupCollapsedChanged writes
' every group's collapsed flag back into GroupStates by title, so a later rebuild reopens the same
' groups. NumericPrefixComparer orders activity groups by the number in their name, and
' AddNewRowViewer draws the add-template placeholder cell.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class DocumentsGridView
    Inherits GridSectionControl

    ''' <summary>
    ''' Groups form on this column, so all rows of a group share one activity name; the header click
    ''' handlers rely on that when they read a group's first row.
    ''' </summary>
    Friend Const ActivityNameColumn As String = "a_name"

    Private Shared m_defaultNewColumns As ColumnInfo() = New ColumnInfo() {
        New ColumnInfo("dd_document_name", "Название документа", 400, True, True, Xceed.Grid.SortDirection.Ascending, 0),
        New ColumnInfo("a_name", "Мероприятие", 300, True, False, Xceed.Grid.SortDirection.Ascending, 1)}

    ''' <summary>
    ''' The getter returns the shared ActionController instance whatever was assigned; the setter
    ''' only forwards the value to the base.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return ActionController.ActionControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New DocDocumentsDefState(Me)
        End Get
    End Property


    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return Me.State
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            Return ActivityNameColumn
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
        Get
            Return m_defaultNewColumns
        End Get
    End Property
    Public Overrides ReadOnly Property GridName As String
        Get
            Return "Documents grid"
        End Get
    End Property

    ''' <summary>
    ''' GroupStates starts empty here, so GroupAdded finds no saved state and collapses each group
    ''' it meets.
    ''' </summary>
    Protected Overrides Sub InitView()
        GroupStates = New Dictionary(Of String, Boolean)
        MyBase.InitView()
        If Not Me.ContentViewGrid.Grid.CurrentRow Is Nothing Then
            Me.ContentViewGrid.Grid.CurrentRow.ParentGroup.Collapse()
        End If
        AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf GroupAdded
    End Sub

    Public Overrides Sub LoadInterface(withImage As Boolean)
        ' An empty GroupStates is swapped for a new one, while a non-empty one survives the reload
        ' and keeps the user's collapsed groups.
        If GroupStates IsNot Nothing AndAlso GroupStates.Count <= 0 Then
            GroupStates = New Dictionary(Of String, Boolean)
        End If
        MyBase.LoadInterface(withImage)
        Me.ContentViewGrid.Grid.Columns("dd_document_name").CellViewer = New AddNewRowViewer("Добавить шаблон документа")
    End Sub

    ''' <summary>
    ''' Any group's change rewrites the flag of every group, keyed by header title, so groups
    ''' sharing a title share one entry.
    ''' </summary>
    Private Sub OnGroupCollapsedChanged(sender As Object, e As EventArgs)
        For Each groupItem As Xceed.Grid.GroupBase In Me.ContentViewGrid.Grid.Groups
            If GroupStates.ContainsKey(CType(CType(groupItem.HeaderRows(0), CustomGroupManagerRow), Xceed.Grid.GroupManagerRow).Title) Then
                GroupStates(CType(CType(groupItem.HeaderRows(0), CustomGroupManagerRow), Xceed.Grid.GroupManagerRow).Title) = groupItem.Collapsed
            Else
                GroupStates.Add(CType(CType(groupItem.HeaderRows(0), CustomGroupManagerRow), Xceed.Grid.GroupManagerRow).Title, groupItem.Collapsed)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Header colour, first matching rule wins: done gives dark gray, hidden light gray, a deadline
    ''' before ExpiredAccount error red, a deadline before DeadlineWeek white if this data row is
    ''' selected or accent blue otherwise, and anything else stays black.
    ''' </summary>
    Private Sub GroupAdded(sender As Object, e As Xceed.Grid.GroupAddedEventArgs)
        ' The row is the one the grid row is bound to, whatever the grid's sorting or grouping.
        Dim row As ViewDocumentsDS.ViewDocumentsRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, ViewDocumentsDS.ViewDocumentsRow)
        Dim groupForeColor As Color = Color.Black
        If row.a_done Then
            groupForeColor = ColorPalette.DarkGray
        Else
            If row.a_is_hided Then
                groupForeColor = ColorPalette.LightGray
            Else
                If Not row.Isa_deadline_dateNull Then
                    Dim deadLine As DateTime = row.a_deadline_date
                    If deadLine < Me.GARTAROState.ExpiredAccount Then
                        groupForeColor = ColorPalette.ErrorRed
                    ElseIf deadLine < Me.GARTAROState.DeadlineWeek Then
                        If Me.ContentViewGrid.Grid.SelectedRows.IndexOf(e.DataRow) <> -1 Then
                            groupForeColor = ColorPalette.White
                        Else
                            groupForeColor = ColorPalette.AccentBlue
                        End If
                    End If
                End If
            End If
        End If
        Dim groupheader = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)
        AddHandler groupheader.ParentGroup.CollapsedChanged, AddressOf OnGroupCollapsedChanged
        groupheader.ForeColor = groupForeColor
        groupheader.IsInfoVisible = True
        ' The Done button is hidden for guests and for the group whose title equals the archive
        ' title literal.
        groupheader.IsDoneVisible = Not CreditorClaims.GartaroState.IsGuest AndAlso groupheader.ParentGroup.Title <> "Архив неактуальных документов"
        groupheader.TextInfo = "– Свойства"
        groupheader.TextDone = "– Сделано"

        ' With no saved states, or a title not saved yet, the group collapses; a saved title
        ' collapses only when its stored flag is True, so a group the user expanded stays open.
        If GroupStates.Count > 0 Then
            If GroupStates.ContainsKey(CType(groupheader, Xceed.Grid.GroupManagerRow).Title) Then
                If GroupStates.Item(CType(groupheader, Xceed.Grid.GroupManagerRow).Title) Then
                    groupheader.ParentGroup.Collapse()
                End If

            Else
                groupheader.ParentGroup.Collapse()
            End If
        Else
            groupheader.ParentGroup.Collapse()
        End If

        ' A null deadline leaves the subtitle unset.
        If Not row.Isa_deadline_dateNull Then
            groupheader.Subtitle = row.a_deadline_date.ToShortDateString()
        End If
        AddHandler groupheader.ClickInfo, AddressOf OnClickInfo
        If Not CreditorClaims.GartaroState.IsGuest Then
            AddHandler groupheader.ClickDone, AddressOf OnClickDoneAction
        End If
    End Sub

    Private Sub OnClickInfo(sender As Object)
        ' The group's first row in sorted order stands for the activity; rows not of
        ' ViewDocumentsRow type are ignored.
        Dim firstRowInGroup = CType(sender, CustomGroupManagerRow).ParentGroup.GetSortedDataRows(True)(0)
        Dim row = CType(firstRowInGroup.SourceObject, DataRowView).Row
        If row IsNot Nothing AndAlso TypeOf row Is ViewDocumentsDS.ViewDocumentsRow Then
            ActionController.ActionControllerInstance.ShowActionProperties(CType(row, ViewDocumentsDS.ViewDocumentsRow))
        End If
    End Sub

    Private Sub OnClickDoneAction(sender As Object)
        Dim firstRowInGroup = CType(sender, CustomGroupManagerRow).ParentGroup.GetSortedDataRows(True)(0)
        Dim row = CType(firstRowInGroup.SourceObject, DataRowView).Row
        If row IsNot Nothing AndAlso TypeOf row Is ViewDocumentsDS.ViewDocumentsRow Then
            ' Toggles the activity's done status with the process id from GARTAROState, then
            ' issues Refresh through the controller.
            ActionController.ToggleActionStatus(CType(row, ViewDocumentsDS.ViewDocumentsRow), Me.GARTAROState.ManProcId)
            Controller.DoCommand("Refresh")
        End If
    End Sub

    Protected Overrides Sub OnBeforeDataLoad()
        ' Set before each load so activity groups sort by their number rather than alphabetically.
        ContentViewGrid.Grid.Columns("a_name").DataComparer = New NumericPrefixComparer()
    End Sub

End Class
''' <summary>
''' Orders values by the first run of digits in their text; no digits, a run too large for Integer,
''' or 0 counts as 999. Example: "2. Claim" vs "10. Report" compares 2 with 10 and returns -1, and
''' "Archive" vs "3. Sale" compares 999 with 3, so Archive goes last.
''' </summary>
Friend Class NumericPrefixComparer
    Implements System.Collections.IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        If (x Is Nothing) Or (y Is Nothing) Then
            Return -1
        End If
        Dim xStr As Integer = GetNumberAction(x.ToString())
        If xStr = 0 Then
            xStr = 999
        End If
        Dim yStr As Integer = GetNumberAction(y.ToString())
        If yStr = 0 Then
            yStr = 999
        End If
        Return xStr.CompareTo(yStr)

    End Function

    Private Function GetNumberAction(ByVal text As String) As Integer
        Dim num As Integer
        Integer.TryParse(System.Text.RegularExpressions.Regex.Match(text, "\d+").Value, num)
        Return num
    End Function
End Class

''' <summary>
''' Draws a cell whose text equals the given placeholder as an icon plus gray label; other cells go
''' to the base painter at left offset 4.
''' </summary>
Public Class AddNewRowViewer
    Inherits ViewRowBase

    Private m_imgNew As Image
    Private m_newText As String

    Public ReadOnly Property ImgNew As Image
        Get
            If m_imgNew Is Nothing Then
                m_imgNew = IconList.GetImage("new_item.png")
            End If
            Return m_imgNew
        End Get
    End Property

    Public Sub New(Optional ByVal newText As String = "Добавить шаблон документа")
        m_newText = newText
    End Sub

    Default Public ReadOnly Property IsAddNew(ByVal cell As Xceed.Grid.Cell) As Boolean
        Get
            If cell Is Nothing OrElse cell.Value Is Nothing Then
                Return False
            Else
                Return cell.Value.ToString() = m_newText
            End If
        End Get
    End Property

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        If cell.Value IsNot Nothing Then
            Dim isNew As Boolean = IsAddNew(cell)
            Dim left As Integer = 4
            If isNew Then
                left = 8
                ' A 20 px row with a 16 px icon puts the icon at y 2, and a 16 px wide icon moves
                ' the text to x 24.
                e.Graphics.DrawImage(ImgNew, left, (e.ClientRectangle.Height - ImgNew.Height) \ 2)
                left = left + ImgNew.Width
            End If
            Dim textColor As Color = CType(IIf(isNew, Color.Gray, cell.ForeColor), Color)
            Using textBrush As New SolidBrush(textColor)
                Dim text As String = cell.Value.ToString()
                Dim textSize As SizeF = e.Graphics.MeasureString(text, cell.Font)
                If isNew Then
                    e.Graphics.DrawString(text, cell.Font, textBrush, left, (e.ClientRectangle.Height - textSize.Height) / 2)
                Else
                    MyBase.PaintString(e, cell, left, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
                End If
            End Using
        End If
    End Sub
End Class
End Namespace
