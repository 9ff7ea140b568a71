Namespace CreditorClaims
''' <summary>
''' Redraws a picture into a box of the given size with its proportions kept, the rest of the box
''' white; the manager's photo is stored at the size of the default photo icons this way.
''' </summary>
Public Class ImageResizer
    Private ReadOnly _width As Integer
    Private ReadOnly _height As Integer

    Public Sub New(width As Integer, height As Integer)
        _width = width
        _height = height
    End Sub

    Public Function Resize(source As Image) As Image
        Dim ratio = Math.Min(_width / source.Width, _height / source.Height)
        Dim size As New Size(CInt(source.Width * ratio), CInt(source.Height * ratio))
        Dim result As New Bitmap(_width, _height)
        Using g As Graphics = Graphics.FromImage(result)
            g.Clear(Color.White)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(source, (_width - size.Width) \ 2, (_height - size.Height) \ 2, size.Width, size.Height)
        End Using
        Return result
    End Function
End Class
End Namespace
