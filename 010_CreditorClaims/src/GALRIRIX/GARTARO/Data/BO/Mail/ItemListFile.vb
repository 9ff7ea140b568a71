Imports System.IO

Namespace GALRIRIX.GARTARO.Data.BO.Mail
    ''' <summary>
    ''' A file attached to a letter, a measure or a procedure, as the attachment lists show it: the
    ''' file where the user picked it, copied into the item's folder by Save.
    ''' </summary>
    Public Class ItemListFile

        Public Enum FileTypes
            Image
            Other
        End Enum

        Private Shared ReadOnly ImageExtensions As String() = {".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff"}

        Public ReadOnly FullFilePath As String
        Public ReadOnly FileType As FileTypes

        Public Sub New(ByVal fullFilePath As String)
            Me.FullFilePath = fullFilePath
            FileType = If(ImageExtensions.Contains(Path.GetExtension(fullFilePath).ToLowerInvariant()), FileTypes.Image, FileTypes.Other)
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(FullFilePath)
            End Get
        End Property

        Public ReadOnly Property FilePath As String
            Get
                Return Path.GetDirectoryName(FullFilePath)
            End Get
        End Property

        ''' <summary>The picture of an image file, read through a copy so the file stays free.</summary>
        Public ReadOnly Property AFile As Image
            Get
                Using stream As New MemoryStream(File.ReadAllBytes(FullFilePath))
                    Return New Bitmap(Image.FromStream(stream))
                End Using
            End Get
        End Property

        ''' <summary>Copies the file into folder (a file there of the same name is replaced).</summary>
        Public Sub Save(ByVal folder As String)
            Dim target As String = Path.Combine(folder, FileName)
            If Not String.Equals(Path.GetFullPath(target), Path.GetFullPath(FullFilePath), StringComparison.OrdinalIgnoreCase) Then
                File.Copy(FullFilePath, target, True)
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return FileName
        End Function
    End Class
End Namespace
