' Manages photo files kept in a "Фотографии" folder under a procedure's storage folder. An
' instance finds that folder from a manager-procedure id. For a given item id it works in the
' subfolder named by that id; for an empty id it works in a temp folder that is emptied when the
' instance is built. It then lists the files there, skipping preview images and .bnd files. Shared
' helpers copy per-item and per-debt photo folders from one procedure to another, estimate the
' free disk space left after such a copy, and query free space through the Windows API.
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Public Class PhotoBO

    Private Shared Log As log4net.ILog = OptimizationLog.Log

    Private logger As log4net.ILog

    Dim m_RootFolder As String
    Dim m_ProcedureRootFolder As String
    Dim m_BackupFolder As String

    ''' <summary>
    ''' File names collected by LoadFiles, read by position through GetItemNameById and counted by
    ''' GetItemsCount.
    ''' </summary>
    Dim m_FileNames As ArrayList
    Dim m_FileAtributes As ArrayList
    Dim m_DeletedFiles As ArrayList

    Public ReadOnly Property RootFolder() As String
        Get
            Return m_RootFolder
        End Get
    End Property

    ''' <summary>
    ''' Prefix that marks preview images. GetPreview builds names with it, and LoadFiles leaves such
    ''' names out.
    ''' </summary>
    Protected Const PR_EXT As String = "preview-"

    Public Const MsgFolderRec As String = "Folder in recycle"

    ''' <summary>
    ''' Finds the photo folder of a procedure and creates it if missing, so callers can rely on it
    ''' existing.
    ''' </summary>
    Protected Shared Function GetPath(ByVal managerId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid) As String
        Dim folderPath As String = Path.Combine(FileStorageBO.GetProcedureFolderPath(managerId, debtorId, procedureId, Nothing), "Фотографии")
        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If
        Return folderPath
    End Function

    Public Sub New(ByVal id As Guid, ByVal manprocId As Guid)

        logger = log4net.LogManager.GetLogger(GetType(PhotoBO))

        m_FileNames = New ArrayList
        m_FileAtributes = New ArrayList
        m_DeletedFiles = New ArrayList

        Try

            ' Only the first row for the manager-procedure id is used. A BO failure is logged and
            ' rethrown, so no half-built instance is returned.
            Dim mpRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
            m_RootFolder = GetPath(mpRow.manager_id, mpRow.deptor_id, mpRow.procedure_id)

            m_ProcedureRootFolder = m_RootFolder

        Catch ex As BOException
            logger.Error(ex)
            Throw
        End Try

        ' For an empty id, the photo folder is kept as the backup folder, and the instance works
        ' in a "temp" subfolder of the configured temp location instead.
        If id = Guid.Empty Then

            Me.m_BackupFolder = RootFolder
            If Not IO.Directory.Exists(m_BackupFolder) Then
                IO.Directory.CreateDirectory(m_BackupFolder)
            End If

            'Создаем папку temp..
            m_RootFolder = Settings.Instance.TempFolder

            m_RootFolder = System.IO.Path.Combine(m_RootFolder, "temp")
            If Not IO.Directory.Exists(m_RootFolder) Then
                IO.Directory.CreateDirectory(m_RootFolder)
            Else

                ' An existing temp folder is deleted with all its content and recreated, so each
                ' instance starts empty. If access is denied, the error is logged and the old
                ' folder and its files stay in place, so LoadFiles will list them.
                Dim dirInfo As New DirectoryInfo(RootFolder)
                Dim allowCreateTempDirectory As Boolean = True

                Try
                    If dirInfo.Exists Then
                        dirInfo.Delete(True)
                    End If
                Catch ex As UnauthorizedAccessException
                    allowCreateTempDirectory = False
                    logger.Error("Ошибка доступа к временной директории", ex)
                End Try

                If allowCreateTempDirectory Then
                    IO.Directory.CreateDirectory(RootFolder)
                End If

            End If

        Else
            ' For any other id, the working folder is the photo-folder subfolder named by that id.
            m_RootFolder = Path.Combine(m_RootFolder, id.ToString)
            If Not IO.Directory.Exists(m_RootFolder) Then
                IO.Directory.CreateDirectory(m_RootFolder)
            End If
        End If

        LoadFiles()

    End Sub

    Private Sub LoadFiles()

        Dim dirInfo As New DirectoryInfo(RootFolder)

        Dim fileItem As FileInfo

        ' Only the top-level files of the working folder are scanned.
        For Each fileItem In dirInfo.GetFiles

            If Path.GetExtension(fileItem.Name) <> ".bnd" Then

                ' Names no longer than the 8-character prefix cannot carry it and are kept. Longer
                ' names are kept unless they start with the prefix, e.g. "preview-a.jpeg" is
                ' skipped and "photo1.jpg" is kept.
                If fileItem.Name.Length > PR_EXT.Length Then

                    If fileItem.Name.Substring(0, 8) <> PR_EXT Then
                        ' Только для тех, в имени которых не присутствует preview
                        m_FileNames.Add(fileItem.Name)
                    End If

                Else
                    m_FileNames.Add(fileItem.Name)
                End If

            End If

        Next

    End Sub

    Public Function GetItemsCount() As Integer
        Return m_FileNames.Count
    End Function

    Public Function GetItemNameById(ByVal id As Integer) As String

        ' An out-of-range index returns an empty string instead of throwing.
        If id < 0 OrElse id >= m_FileNames.Count Then
            Return ""
        End If

        Return CType(m_FileNames(id), String)

    End Function

    Public Function GetRootFolder() As String

        If m_RootFolder IsNot Nothing Then
            Return m_RootFolder
        End If

        Return String.Empty

    End Function

    Private Function GetPreview(ByVal fileName As String) As String
        ' E.g. "C:\p\img.png" gives "C:\p\preview-img.jpeg".
        Return Path.GetDirectoryName(fileName) & "\" & PhotoBO.PR_EXT & Path.GetFileNameWithoutExtension(fileName) & ".jpeg"
    End Function

    ''' <summary>
    ''' Item ids of the old procedure are gathered group by group, then the new procedure's items
    ''' are walked in the same order and paired with them by position. Debt records are paired with
    ''' each other the same way.
    ''' </summary>
    Public Shared Sub CopyFotosToNewProcFolder(ByVal mg_id As Guid, ByVal old_proc_id As Guid, ByVal new_proc_id As Guid, ByVal dp_id As Guid)

        ' GetPath creates both photo folders if they are missing.
        Dim fotoFolder As String = GetPath(mg_id, dp_id, old_proc_id)
        Dim foto2Folder As String = GetPath(mg_id, dp_id, new_proc_id)

        Try

            Dim mn_proc As Guid = ManagerProcedureBO.GetManProcID(mg_id, old_proc_id, dp_id, Nothing)
            Dim itemGroups As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(mn_proc, Nothing).ItemGroup

            Dim fotoIds As New List(Of Guid)

            For Each itemGroupRow As ItemGroupDS.ItemGroupRow In itemGroups

                Dim itemList As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(mn_proc, itemGroupRow.group_id).ItemList

                For Each itemListRow As ItemListDS.ItemListRow In itemList
                    fotoIds.Add(itemListRow.item_id)
                Next

            Next

            Dim photoDebtorsIds As New List(Of Guid)

            Dim debts As DeptorsDebtDS = DeptorDebtsBO.GetByManProcId(mn_proc, Nothing, Nothing)

            For Each item As DeptorsDebtDS.DeptorsDebtRow In debts.DeptorsDebt
                photoDebtorsIds.Add(item.ID)
            Next

            Dim myMpNew As Guid = ManagerProcedureBO.GetManProcID(mg_id, new_proc_id, dp_id, Nothing)
            Dim itemGroupsNew As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(myMpNew, Nothing).ItemGroup
            Dim newfolder As String

            Dim idx As Integer = 0
            'поскольку и в наборе старой и новой процедуры фотографии из одного набора имеют одинаковый индекс-здесь циклы сохранения на месте
            For Each ItemGrRow As ItemGroupDS.ItemGroupRow In itemGroupsNew

                Dim newItemList As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(myMpNew, ItemGrRow.group_id).ItemList
                For Each itemListRow As ItemListDS.ItemListRow In newItemList
                    ' The source folder is named by the old id and the destination by the new id
                    ' at the same position. CopyDirictory does nothing for a pair whose source
                    ' folder does not exist.
                    newfolder = System.IO.Path.Combine(fotoFolder, fotoIds(idx).ToString())
                    CopyDirictory(newfolder, System.IO.Path.Combine(foto2Folder, itemListRow.item_id.ToString()))
                    idx = idx + 1
                Next

            Next

            'здесь аналогично
            idx = 0
            Dim debtsNew As DeptorsDebtDS = DeptorDebtsBO.GetByManProcId(myMpNew, Nothing, Nothing)
            For Each item As DeptorsDebtDS.DeptorsDebtRow In debtsNew.DeptorsDebt
                newfolder = System.IO.Path.Combine(fotoFolder, photoDebtorsIds(idx).ToString())
                CopyDirictory(newfolder, System.IO.Path.Combine(foto2Folder, item.ID.ToString()))
                idx = idx + 1
            Next

        Catch ex As Exception

            ' Any failure, including a failed lookup, is shown to the user and ends the copy.
            ' Folders already copied stay in place.
            Alert.ShowErrorBox(ex, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces DestDir with a flat copy of the top-level files of SourceDir; subfolders are not
    ''' copied. A missing source leaves DestDir untouched.
    ''' </summary>
    Public Shared Sub CopyDirictory(ByVal SourceDir As String, ByVal DestDir As String)

        If System.IO.Directory.Exists(SourceDir) Then

            If System.IO.Directory.Exists(DestDir) = False Then
                System.IO.Directory.CreateDirectory(DestDir)

            Else
                ' An existing destination is deleted and recreated, so no stale files from earlier
                ' copies remain.
                System.IO.Directory.Delete(DestDir, True)
                System.IO.Directory.CreateDirectory(DestDir)
            End If

            Dim dirInfo As New DirectoryInfo(SourceDir)

            Dim files As FileInfo() = dirInfo.GetFiles()
            Try

                For Each sourceFile As FileInfo In files

                    System.IO.File.Copy(Path.Combine(SourceDir, sourceFile.Name), Path.Combine(DestDir, sourceFile.Name))

                Next

            Catch ex As Exception
                ' On any copy error, the partly filled destination is removed after the message is
                ' shown.
                Alert.Error(Nothing, "Не могу скопировать фотографии в новую директорию", ex)
                System.IO.Directory.Delete(DestDir, True)
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Returns the free space on the storage root minus the total size of the procedure's item
    ''' photo folders, and -1 after an error. For example, 500 MB free and 120 MB of photos gives
    ''' 380 MB; a result below zero means the photos would not fit.
    ''' </summary>
    Public Shared Function IsDiskFreeSpaceEnougth(ByVal mg_id As Guid, ByVal proc_id As Guid, ByVal dp_id As Guid) As Long

        Dim freadSpace As Long = PhotoBO.GetFreeSpace(Settings.Instance.AConnectedFMRoot)
        Dim photoRoot As String = GetPath(mg_id, dp_id, proc_id)

        Dim freeSpace2 As Long = 0

        Try

            Dim mn_proc As Guid = ManagerProcedureBO.GetManProcID(mg_id, proc_id, dp_id, Nothing)
            Dim myitemGroups As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(mn_proc, Nothing).ItemGroup
            Dim photofolder As String

            For Each ig_row As ItemGroupDS.ItemGroupRow In myitemGroups

                Dim itemList As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(mn_proc, ig_row.group_id).ItemList

                For Each il_row As ItemListDS.ItemListRow In itemList

                    photofolder = Path.Combine(photoRoot, il_row.item_id.ToString)

                    If Directory.Exists(photofolder) Then

                        Dim photoDirInfo As New DirectoryInfo(photofolder)
                        Dim photoFiles As FileInfo() = photoDirInfo.GetFiles

                        ' Only top-level files in each item folder add to the total.
                        For Each photoFile As FileInfo In photoFiles
                            freeSpace2 = freeSpace2 + photoFile.Length
                        Next

                    End If

                Next

            Next

        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return -1
        End Try

        ' Free space is converted to a string and back to Long before the sum of photo sizes in
        ' bytes is subtracted.
        Return CLng(freadSpace.ToString) - freeSpace2

    End Function

    ''' <summary>
    ''' GetDiskFreeSpaceEx reports the bytes available to the calling user, which can be less than
    ''' the total free bytes when quotas apply. A trailing backslash is added because the call
    ''' expects a directory.
    ''' </summary>
    Public Shared Function GetFreeSpace(ByVal path As String) As Long
        Dim dFreeBytesAvailableToCaller, dTotalNumberOfBytes, dTotalNumberOfFreeBytes As Long
        WinAPI.GetDiskFreeSpaceEx(path & "\", dFreeBytesAvailableToCaller, dTotalNumberOfBytes, dTotalNumberOfFreeBytes)
        Return dFreeBytesAvailableToCaller
    End Function

End Class
