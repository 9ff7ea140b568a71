' Wraps a data row as a search list item whose text is either the first visible column or
' formatTitle filled with every visible column.
Imports System.Data
Imports System.Collections.Generic

Public Class SelectSearch
  Private ReadOnly visibleColumns As String()
  Private ReadOnly formatTitle As String

  Public Sub New(row As DataRow, visibleColumns() As String, formatTitle As String)
    Me.Item = row
    Me.visibleColumns = visibleColumns
    Me.formatTitle = formatTitle
  End Sub

  Public Overrides Function ToString() As String
    ' Without a format, only the first visible column is shown.
    If String.IsNullOrEmpty(formatTitle) Then
      Return Item.Item(visibleColumns(0)).ToString
    Else
      Dim Arg As New List(Of String)
      For Each Col In Me.visibleColumns
        If Not IsDBNull(Item.Item(Col)) Then
          Arg.Add(CStr(Item.Item(Col)))
        Else
          ' A null column becomes "_", keeping argument positions. Example: "{0} ({1})" with a
          ' null second column gives "Main (_)".
          Arg.Add("_")
        End If
      Next

      Return String.Format(Me.formatTitle, Arg.ToArray)
    End If
  End Function

  Public Property Item As DataRow
End Class
