Imports System.IO

Namespace GARTARO.Data.CS.AttachedFile
''' <summary>A file attached to an item (a transaction, a property item), as its list shows it.</summary>
Public Class AttachedFileInfo

    Private Shared ReadOnly ImageExtensions As String() = {".bmp", ".gif", ".jpg", ".jpeg", ".png", ".tif", ".tiff"}

    Public Sub New(ByVal info As FileInfo)
        Me.Info = info
    End Sub

    Public ReadOnly Property Info As FileInfo

    Public ReadOnly Property Name As String
        Get
            Return Info.Name
        End Get
    End Property

    Public ReadOnly Property IsImage As Boolean
        Get
            Return ImageExtensions.Contains(Info.Extension.ToLowerInvariant())
        End Get
    End Property

    ''' <summary>Prints the file with the program the system prints it with; False when that fails.</summary>
    Public Function TryPrintFile() As Boolean
        Try
            Process.Start(New ProcessStartInfo(Info.FullName) With {.Verb = "print", .UseShellExecute = True})
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
