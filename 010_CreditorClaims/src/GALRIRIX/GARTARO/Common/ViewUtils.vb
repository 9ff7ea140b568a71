Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' The pieces of the totals strips under the registry grids: labels, link labels and copy icons
''' docked in a row, whose Tag holds the text a click copies to the clipboard.
''' </summary>
Public NotInheritable Class ViewUtils
    Private Sub New()
    End Sub

    Private Shared ReadOnly _toolTip As New ToolTip()

    ''' <summary>The titles of the grid's groups (and of their subgroups, indented), one a line.</summary>
    Public Shared Function GetCopyAllGroupText(ByVal groups As IList(Of Xceed.Grid.Group)) As String
        Dim text As New System.Text.StringBuilder()
        AppendGroups(text, groups)
        Return text.ToString().TrimEnd()
    End Function

    Private Shared Sub AppendGroups(ByVal text As System.Text.StringBuilder, ByVal groups As IList(Of Xceed.Grid.Group))
        If groups Is Nothing Then Return
        For Each group In groups
            text.Append(New String(" "c, group.Level * 4)).AppendLine(group.Title)
            AppendGroups(text, group.Groups)
        Next
    End Sub

    Public Shared Function GetNewLable(ByVal text As String, ByVal dock As DockStyle, ByVal font As Font, ByVal align As ContentAlignment,
                                       Optional ByVal bold As Boolean = False, Optional ByVal tabIndex As Integer = 0, Optional ByVal margin As Padding? = Nothing) As Label
        Return GetNewLable(text, Color.Black, dock, font, align, bold, tabIndex, margin)
    End Function

    ''' <summary>A label sized to its text; bold sets its font (or the given one) bold.</summary>
    Public Shared Function GetNewLable(ByVal text As String, ByVal foreColor As Color, ByVal dock As DockStyle, ByVal font As Font, ByVal align As ContentAlignment,
                                       ByVal bold As Boolean, ByVal tabIndex As Integer, ByVal margin As Padding?) As Label
        Dim label As New Label With {.Text = text, .ForeColor = foreColor, .Dock = dock, .TextAlign = align, .AutoSize = True, .TabIndex = tabIndex}
        If font IsNot Nothing Then label.Font = font
        If bold Then label.Font = New Font(label.Font, FontStyle.Bold)
        If margin.HasValue Then label.Padding = margin.Value
        Return label
    End Function

    ''' <summary>A link label whose Tag is the text a click copies.</summary>
    Public Shared Function GetNewLinkLabel(ByVal text As String, ByVal dock As DockStyle, ByVal font As Font, ByVal linkColor As Color, ByVal activeLinkColor As Color,
                                           ByVal visitedLinkColor As Color, ByVal tabIndex As Integer, ByVal align As ContentAlignment, ByVal copyText As String) As LinkLabel
        Dim link As New LinkLabel With {.Text = text, .Dock = dock, .LinkColor = linkColor, .ActiveLinkColor = activeLinkColor, .VisitedLinkColor = visitedLinkColor,
                                        .TabIndex = tabIndex, .TextAlign = align, .AutoSize = True, .Tag = copyText}
        If font IsNot Nothing Then link.Font = font
        Return link
    End Function

    ''' <summary>A picture (the copy icon) whose Tag is the text a click copies.</summary>
    Public Shared Function GetNewPictureBox(ByVal image As Image, ByVal cursor As Cursor, ByVal dock As DockStyle, ByVal copyText As String, ByVal tabIndex As Integer,
                                            ByVal margin As Padding) As PictureBox
        Return New PictureBox With {.Image = image, .Cursor = cursor, .Dock = dock, .Tag = copyText, .TabIndex = tabIndex, .Padding = margin,
                                    .SizeMode = PictureBoxSizeMode.CenterImage, .Width = If(image Is Nothing, 16, image.Width) + margin.Horizontal}
    End Function

    ''' <summary>Copies the Tag of the control clicked to the clipboard.</summary>
    Public Shared Sub CopySum_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim text = TryCast(CType(sender, Control).Tag, String)
        If Not String.IsNullOrEmpty(text) Then Clipboard.SetText(text)
    End Sub

    ''' <summary>A second click of a double click copies as the first did.</summary>
    Public Shared Sub LinkLabel_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        CopySum_Click(sender, e)
    End Sub

    Public Shared Sub CopySum_MouseHover(ByVal sender As Object, ByVal e As EventArgs)
        Dim control = CType(sender, Control)
        _toolTip.SetToolTip(control, "Скопировать " & CStr(control.Tag))
    End Sub

End Class
End Namespace
