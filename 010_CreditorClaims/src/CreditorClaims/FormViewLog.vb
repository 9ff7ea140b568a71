Imports System.IO

Namespace CreditorClaims
''' <summary>
''' Shows the log an import wrote (its file's text) under the import's title once it has ended.
''' </summary>
Public Class FormViewLog
    Inherits Form

    Public Sub New(ByVal title As String, ByVal logFileName As String, ByVal isReadOnly As Boolean)
        Text = title
        Size = New Size(700, 500)
        StartPosition = FormStartPosition.CenterParent
        Dim logText As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                          .Dock = DockStyle.Fill, .ReadOnly = isReadOnly}
        If File.Exists(logFileName) Then logText.Text = File.ReadAllText(logFileName)
        Controls.Add(logText)
    End Sub
End Class
End Namespace
