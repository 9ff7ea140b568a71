Imports System.IO.Compression

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>A document kept packed in the archive (zipped_data): gzip of its bytes.</summary>
    Public NotInheritable Class ZippedData

        Private Sub New()
        End Sub

        Public Shared Function Compress(ByVal content As Byte()) As Byte()
            Using packed As New MemoryStream()
                Using zip As New GZipStream(packed, CompressionMode.Compress)
                    zip.Write(content, 0, content.Length)
                End Using
                Return packed.ToArray()
            End Using
        End Function

        Public Shared Function Extract(ByVal content As Byte()) As Byte()
            Using zip As New GZipStream(New MemoryStream(content), CompressionMode.Decompress), unpacked As New MemoryStream()
                zip.CopyTo(unpacked)
                Return unpacked.ToArray()
            End Using
        End Function

    End Class

    ''' <summary>
    ''' The file-kind helper that 004's BaseGenerator names by an alias (Imports FileMagic = ...);
    ''' no caller uses a member of it, so it holds none.
    ''' </summary>
    Public NotInheritable Class FileMagic

        Private Sub New()
        End Sub

    End Class

End Namespace
