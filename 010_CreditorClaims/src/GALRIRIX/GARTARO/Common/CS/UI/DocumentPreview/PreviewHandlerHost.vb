Namespace GALRIRIX.GARTARO.Common.CS.UI.DocumentPreview
''' <summary>
''' Shows a preview of an attached file: pictures as they are, text files as text, any other file
''' by its name (the system's document preview handlers are not to be had here).
''' </summary>
Public Class PreviewHandlerHost
    Inherits UserControl

    Private Shared ReadOnly TextExtensions As String() = {".txt", ".csv", ".xml", ".json", ".log"}
    Private ReadOnly Picture As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly TextView As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private ReadOnly NameLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    ''' <summary>Shows the file; False when it can only be named.</summary>
    Public Function Open(ByVal fileName As String) As Boolean
        Controls.Clear()
        If Picture.Image IsNot Nothing Then Picture.Image.Dispose()
        Picture.Image = Nothing
        Dim extension = IO.Path.GetExtension(fileName).ToLowerInvariant()
        Try
            If TextExtensions.Contains(extension) Then
                TextView.Text = IO.File.ReadAllText(fileName)
                Controls.Add(TextView)
                Return True
            End If
            Using stream As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                Picture.Image = New Bitmap(Image.FromStream(stream))
            End Using
            Controls.Add(Picture)
            Return True
        Catch ex As ArgumentException
        End Try
        NameLabel.Text = "Просмотр недоступен: " & IO.Path.GetFileName(fileName)
        Controls.Add(NameLabel)
        Return False
    End Function
End Class
End Namespace
