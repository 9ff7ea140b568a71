Imports System.IO

Namespace GARTARO.Data.CS.AttachedFile
''' <summary>
''' The files attached to one item while its form is open. Added files are copied into the item's
''' folder (for an item not yet saved, into a folder of its own that CopyFilesToNewItem moves to
''' the saved item); removals wait for ApplyChanges; CancelChanges takes the added files back.
''' </summary>
Public Class AttachedFile

    Private ReadOnly _added As New List(Of String)
    Private ReadOnly _removed As New List(Of String)

    Public Sub New(ByVal folderPath As String, ByVal isNewItem As Boolean)
        ItemFolder = New DirectoryInfo(If(isNewItem, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()), folderPath))
        _storageFolder = Path.GetDirectoryName(folderPath)
    End Sub

    Private ReadOnly _storageFolder As String

    Public ReadOnly Property ItemFolder As DirectoryInfo

    ''' <summary>The item's files as they will stand after the changes (removed ones left out).</summary>
    Public ReadOnly Property FileList As List(Of AttachedFileInfo)
        Get
            ItemFolder.Refresh()
            If Not ItemFolder.Exists Then Return New List(Of AttachedFileInfo)
            Return ItemFolder.GetFiles().Where(Function(f) Not _removed.Contains(f.Name)).OrderBy(Function(f) f.Name).Select(Function(f) New AttachedFileInfo(f)).ToList()
        End Get
    End Property

    ''' <summary>The list to bind to a list box (DisplayMember "Name").</summary>
    Public ReadOnly Property ViewFileName As List(Of AttachedFileInfo)
        Get
            Return FileList
        End Get
    End Property

    Public ReadOnly Property HaveChanges As Boolean
        Get
            Return _added.Count > 0 OrElse _removed.Count > 0
        End Get
    End Property

    ''' <summary>Asks for files and copies them in; returns the names they got (none when cancelled).</summary>
    Public Function AddAttachedFile() As List(Of String)
        Dim names As New List(Of String)
        Using dialog As New OpenFileDialog With {.Multiselect = True, .Title = "Приложить файлы"}
            If dialog.ShowDialog() <> DialogResult.OK Then Return names
            ItemFolder.Create()
            For Each source As String In dialog.FileNames
                Dim name = FreeName(Path.GetFileName(source))
                File.Copy(source, Path.Combine(ItemFolder.FullName, name))
                _added.Add(name)
                names.Add(name)
            Next
        End Using
        Return names
    End Function

    ''' <summary>A name not yet used in the folder: "a.txt", then "a (1).txt", ...</summary>
    Private Function FreeName(ByVal name As String) As String
        Dim result = name
        Dim index = 0
        While File.Exists(Path.Combine(ItemFolder.FullName, result))
            index += 1
            result = String.Format("{0} ({1}){2}", Path.GetFileNameWithoutExtension(name), index, Path.GetExtension(name))
        End While
        _removed.Remove(result)
        Return result
    End Function

    Public Sub RemoveAttachedFile(ByVal file As AttachedFileInfo)
        If Not _removed.Contains(file.Name) Then _removed.Add(file.Name)
    End Sub

    Public Sub OpenAttachedFileFolder()
        ItemFolder.Create()
        Process.Start(New ProcessStartInfo(ItemFolder.FullName) With {.UseShellExecute = True})
    End Sub

    ''' <summary>Deletes the removed files; returns the names of those that could not be deleted.</summary>
    Public Function ApplyChanges() As List(Of String)
        Dim failed = DeleteFiles(_removed)
        _added.Clear()
        Return failed
    End Function

    ''' <summary>Deletes the added files again; returns the names of those that could not be deleted.</summary>
    Public Function CancelChanges() As List(Of String)
        Dim failed = DeleteFiles(_added)
        _removed.Clear()
        Return failed
    End Function

    Private Function DeleteFiles(ByVal names As List(Of String)) As List(Of String)
        Dim failed As New List(Of String)
        For Each name As String In names
            Try
                File.Delete(Path.Combine(ItemFolder.FullName, name))
            Catch ex As IOException
                failed.Add(name)
            Catch ex As UnauthorizedAccessException
                failed.Add(name)
            End Try
        Next
        names.Clear()
        Return failed
    End Function

    ''' <summary>Moves the files of a new item into the folder of the item saved under newId.</summary>
    Public Sub CopyFilesToNewItem(ByVal newId As Guid)
        ItemFolder.Refresh()
        If Not ItemFolder.Exists Then Return
        Dim target = Path.Combine(_storageFolder, newId.ToString())
        Directory.CreateDirectory(target)
        For Each file As FileInfo In ItemFolder.GetFiles()
            file.CopyTo(Path.Combine(target, file.Name), True)
        Next
        ItemFolder.Delete(True)
    End Sub

End Class
End Namespace
