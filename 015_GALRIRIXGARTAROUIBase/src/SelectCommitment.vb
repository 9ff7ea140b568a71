' Wraps a commitment data row as a list item. Name, vote flag and id come from the columns named
' at positions 0, 1 and 2 of visibleColumns. The parameterless constructor builds the blue
' "Создать..." entry instead.
Imports System.Data

Public Class SelectCommitment
  Public Sub New(row As DataRow, visibleColumns As String())
    Me.Item = row
    Me.CommitmentName = CStr(row.Item(visibleColumns(0)))
    ' A true flag column gives the text "не голосует"; false gives an empty string.
    Me.VoteText = CStr(IIf(CBool(row.Item(visibleColumns(1))), "не голосует", String.Empty))
    Me.CommitmentID = CType(row.Item(visibleColumns(2)), Guid)
    Me.ItemTextColor = "#000000"
    Me.visibleColumns = visibleColumns
  End Sub

  Public Sub New()
    Me.CommitmentName = "Создать..."
    Me.CommitmentID = Guid.Empty
    Me.VoteText = String.Empty
    Me.ItemTextColor = "#0000ff"
  End Sub

  Private ReadOnly visibleColumns As String()

  ''' <summary>
  ''' Shows the create label when IsNewObject is set; otherwise it shows the current value of the
  ''' first visible column.
  ''' </summary>
  Public Overrides Function ToString() As String
    If Me.IsNewObject Then
      Return "Создать..."
    Else
      Return Me.Item.Item(Me.visibleColumns(0)).ToString
    End If
  End Function

  Public Property Item As DataRow
  Public Property IsNewObject As Boolean
  Public Property CommitmentName As String
  Public Property CommitmentID As Guid
  Public Property VoteText As String

  Public Property ItemTextColor As String
End Class
