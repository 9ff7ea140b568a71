' Wraps a DataRow as a list entry whose ToString gives its display text, either a fixed creation
' caption or text built from the row's visible columns.
Namespace Lookup.ListLookup
    Public Class ListItemLookup

        Public Property IsNewObject As Boolean

        Public Property Item As DataRow

        Private ReadOnly _visibleColumns As String()
        Private ReadOnly _formatTitle As String

        Public Sub New(ByVal row As DataRow, ByVal visibleColumns As String(), formatTitle As String)
            Me.Item = row
            _visibleColumns = visibleColumns
            _formatTitle = formatTitle
        End Sub

        Public Overrides Function ToString() As String
            If Not IsNewObject Then
                If String.IsNullOrEmpty(_formatTitle) Then
                    ' Without a format, only the first visible column is shown.
                    Return Item(_visibleColumns(0)).ToString()
                Else
                    ' Visible columns fill the placeholders in order, with DBNull shown as empty,
                    ' e.g. format {0} ({1}) over Code 7 and Name Bolt gives 7 (Bolt).
                    Return String.Format(_formatTitle, _visibleColumns.Select(Function(column) IIf(Not IsDBNull(Item(column)), Item(column), String.Empty)).ToArray())
                End If
            Else
                Return "Создать..."
            End If
        End Function
    End Class
End Namespace
