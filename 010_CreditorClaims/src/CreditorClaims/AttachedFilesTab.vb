' Backs the attached-files tab of the procedure properties form by listing, adding, deleting,
' previewing and printing files kept in a subfolder under the procedure's storage folder. Every
' file operation resolves its path through GetAttacedFilesPath, which builds the folder path once
' and then caches it. Previews swap two controls owned by the parent form: previewHandlerHost
' shows Word documents and photoPreview shows everything else. The constructor calls
' LayoutPreview, which sets the bounds of both controls. Printing stores the chosen file in
' _fileInfo so the page handler can read it later, and the list and add results go back as JSON
' arrays of file names.
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports log4net
Imports System.IO
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class AttachedFilesTab
    Inherits ProcedureTabBase
    Implements IManagerProcedurePropsAttachedFileTabExternal

    ''' <summary>
    ''' Lowercase extensions that PrintAttachedFile prints itself through PrintDocument; any other
    ''' file goes to the shell's PrintTo verb. The file's extension is lowercased before it is
    ''' compared with this list.
    ''' </summary>
    Private ReadOnly _imageExts As New List(Of String)({".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tiff", ".tga"})
    ''' <summary>
    ''' Set by PrintAttachedFile before printing and read by PrintDocument_PrintPage, which has no
    ''' other way to learn which file to draw.
    ''' </summary>
    Private _fileInfo As FileInfo
    Private _folderPath As String = String.Empty
    Private _parentForm As ManagerProcedureForm
    ''' <summary>
    ''' Preview width and height recorded by LayoutPreview; at ratio 1.5 or more, each is 100*ratio
    ''' below the photoPreview size.
    ''' </summary>
    Private _width As Integer
    Private _height As Integer

    Private Shared log As ILog = LogManager.GetLogger(GetType(AttachedFilesTab))

    Private ReadOnly Property GetAttacedFilesPath As String
        Get
            ' The path is built on the first call and cached, so the procedure id is read only
            ' once; later calls return the stored path even if ManProc changes.
            If String.IsNullOrEmpty(_folderPath) Then
                _folderPath = Path.Combine(GALRIRIX.GARTARO.Data.BO.FileStorageBO.GetProcedureFolderPath(ManProc.manproc_id), "Приложенные файлы")
            End If

            Return _folderPath
        End Get
    End Property

    Private ReadOnly Property GetParentForm As ManagerProcedureForm
        Get
            ' Parent is assigned by the base constructor, so this cast works from the constructor
            ' onward; it throws if the parent form is not a ManagerProcedureForm.
            If _parentForm Is Nothing Then
                _parentForm = CType(Parent, ManagerProcedureForm)
            End If

            Return _parentForm
        End Get
    End Property

    Public Sub New(parentForm As Form, procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow, debtorRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow, managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow)
        MyBase.New(CType(parentForm, IManagerProcedureForm), procedureRow, debtorRow, managerRow)

        ' Runs after MyBase.New has returned, so Parent is already set when LayoutPreview reads
        ' it.
        LayoutPreview()
    End Sub

    ''' <summary>
    ''' Places both preview controls to the right of the first 30% of wbAttacedFiles, with a
    ''' 50*ratio margin at the top and bottom. For example, at ratio 1 with wbAttacedFiles at (0,0)
    ''' and 1000x600, X = 0+300+10 = 310, Y = 50, height = 600-100 = 500 and width = 1000-310-10 =
    ''' 680.
    ''' </summary>
    Public Sub LayoutPreview()
        Dim parentForm = GetParentForm
        Dim ratio = parentForm.GetCurrentRatio
        Dim locationX As Integer = parentForm.wbAttacedFiles.Location.X + parentForm.wbAttacedFiles.Size.Width * 0.3 + 10 * ratio
        Dim locationY As Integer = parentForm.wbAttacedFiles.Location.Y + 50 * ratio
        Dim sizeHeight As Integer = parentForm.wbAttacedFiles.Size.Height - 100 * ratio
        Dim sizeWidth As Integer = parentForm.wbAttacedFiles.Size.Width - locationX - 10 * ratio

        ' Higher scaling takes 30% of a reduced width and widens the right margin. At ratio 1.5 on
        ' the same 1000-wide area, X = (1000-52.5)*0.3 ≈ 284 and width ≈ 1000-284-97.5 ≈ 618.
        If ratio >= 1.5 Then
            locationX = parentForm.wbAttacedFiles.Location.X + (parentForm.wbAttacedFiles.Size.Width - 35 * ratio) * 0.3
            sizeWidth = parentForm.wbAttacedFiles.Size.Width - locationX - 65 * ratio
        ElseIf ratio >= 1.25 Then
            locationX = parentForm.wbAttacedFiles.Location.X + (parentForm.wbAttacedFiles.Size.Width - 10 * ratio) * 0.3
            sizeWidth = parentForm.wbAttacedFiles.Size.Width - locationX - 40 * ratio
        End If

        ' Both controls get identical bounds because ViewSelectedFile places only one of them on
        ' the tab at a time, in the same spot.
        parentForm.previewHandlerHost.Location = New Point(locationX, locationY)
        parentForm.previewHandlerHost.Size = New Size(sizeWidth, sizeHeight)
        parentForm.photoPreview.Location = New Point(locationX, locationY)
        parentForm.photoPreview.Size = New Size(sizeWidth, sizeHeight)

        _width = parentForm.photoPreview.Size.Width
        _height = parentForm.photoPreview.Size.Height

        If (ratio >= 1.5) Then
            _width = parentForm.photoPreview.Size.Width - 100 * ratio
            _height = parentForm.photoPreview.Size.Height - 100 * ratio
        End If
    End Sub

    Public Function GetTabName() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetTabName
        Return "attachedFile"
    End Function

    Public Sub TabReady() Implements IManagerProcedurePropsAttachedFileTabExternal.TabReady
        Parent.SetTabReady("additional")
    End Sub

    ''' <summary>
    ''' Returns the bare names of the files directly inside the folder as a JSON array; a missing
    ''' folder gives an empty list, and any exception is logged and gives "[]".
    ''' </summary>
    Public Function GetContentForTab() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetContentForTab
        Try
            Dim fileList As New List(Of String)()

            Dim directoryInfo = New DirectoryInfo(GetAttacedFilesPath)

            If (directoryInfo.Exists) Then
                Dim files = directoryInfo.GetFiles()

                fileList = files.Select(Function(c) c.Name).ToList()
            End If

            Return JsonConvert.SerializeObject(fileList)
        Catch ex As Exception
            log.Error("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация':", ex)
        End Try

        Return "[]"
    End Function

    Public Sub ViewSelectedFile(fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.ViewSelectedFile
        Dim parentForm = GetParentForm
        ' A null or empty name leaves the current preview as it is.
        If (Not String.IsNullOrEmpty(fileName)) Then
            Dim arg As String

            ' These extension checks are case-sensitive, so ".DOCX" or ".GIF" fall through to the
            ' last branch.
            If (Path.GetExtension(fileName) = ".docx" OrElse Path.GetExtension(fileName) = ".doc") Then
                parentForm.tabAttacedFiles.Controls.Remove(parentForm.photoPreview)
                parentForm.tabAttacedFiles.Controls.Add(parentForm.previewHandlerHost)
                ' Child index 0 brings the added control to the front of the tab's z-order.
                parentForm.tabAttacedFiles.Controls.SetChildIndex(parentForm.previewHandlerHost, 0)

                arg = Path.Combine(GetAttacedFilesPath, fileName)
                parentForm.previewHandlerHost.Open(arg)
            ElseIf (Path.GetExtension(fileName) = ".gif") Then
                parentForm.tabAttacedFiles.Controls.Remove(parentForm.previewHandlerHost)
                parentForm.tabAttacedFiles.Controls.Add(parentForm.photoPreview)
                parentForm.tabAttacedFiles.Controls.SetChildIndex(parentForm.photoPreview, 0)

                parentForm.photoPreview.Image = IconList.GetImage("preview.png")
            Else
                parentForm.tabAttacedFiles.Controls.Remove(parentForm.previewHandlerHost)
                parentForm.tabAttacedFiles.Controls.Add(parentForm.photoPreview)
                parentForm.tabAttacedFiles.Controls.SetChildIndex(parentForm.photoPreview, 0)

                Dim itemFile = New ItemListFile(Path.Combine(GetAttacedFilesPath, fileName))

                ' An image that fits inside photoPreview is shown at its native size. A larger
                ' image is redrawn into a new Bitmap of exactly the preview size, which stretches
                ' it without keeping its aspect ratio. Files that are not images get the
                ' placeholder icon.
                If (itemFile.FileType = ItemListFile.FileTypes.IMAGE) Then
                    If (parentForm.photoPreview.Width >= itemFile.AFile.Width And parentForm.photoPreview.Height >= itemFile.AFile.Height) Then
                        parentForm.photoPreview.Image = itemFile.AFile
                    Else
                        parentForm.photoPreview.Image = New Bitmap(itemFile.AFile, parentForm.photoPreview.Size)
                    End If
                Else
                    parentForm.photoPreview.Image = IconList.GetImage("preview.png")
                End If
            End If
        End If
    End Sub

    Public Function AddAttachedFile() As String Implements IManagerProcedurePropsAttachedFileTabExternal.AddAttachedFile
        Dim result = New List(Of String)()
        Dim fileDialog = New OpenFileDialog() With {.Multiselect = True}

        Dim DialaogResult = fileDialog.ShowDialog()
        If (DialaogResult = DialogResult.OK) Then
            ' CreateDirectory does nothing when the folder already exists, so repeated adds work
            ' the same way.
            Directory.CreateDirectory(GetAttacedFilesPath)

            For Each filePath In fileDialog.FileNames
                Dim itemFile = New ItemListFile(filePath)

                ' ItemListFile.Save writes the file into the folder, and the name the item
                ' reports, not the source path, is what goes back to the caller.
                itemFile.Save(GetAttacedFilesPath)
                result.Add(itemFile.FileName)
            Next

            ' Statistics and analytics are sent once per confirmed dialog, not once per file.
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.OFFICE_SELECT_File2ManagerProcedure)
            GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства процедуры", "Добавить файл", "Добавление файла в Свойствах процедуры")
        End If

        ' A cancelled dialog returns "[]".
        Return JsonConvert.SerializeObject(result)
    End Function

    Public Function RemoveAttachedFile(fileName As String) As Boolean Implements IManagerProcedurePropsAttachedFileTabExternal.RemoveAttachedFile
        Try
            ' Returns the user's answer, so True means the user confirmed and the delete did not
            ' throw. A delete that throws is logged and reported as False. The analytics action is
            ' sent whether or not the user confirmed.
            Dim result = GALRIRIX.GARTARO.Common.Alert.YesNoWarning(GetParentForm, "Вы действительно хотите удалить этот файл?")
            If (result = True) Then
                File.Delete(Path.Combine(GetAttacedFilesPath, fileName))
            End If

            GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendAction("Свойства процедуры", "Удалить файл", "Удаление файла в Свойствах процедуры")

            Return result
        Catch ex As Exception
            log.Error("Ошибка при удалении файла на форме 'Свойства процедуры', вкладка 'Общая информация':", ex)
        End Try

        Return False
    End Function

    Public Sub OpenAttachedFileFolder() Implements IManagerProcedurePropsAttachedFileTabExternal.OpenAttachedFileFolder
        Dim folder = New DirectoryInfo(GetAttacedFilesPath)
        ' The folder is created first so the shell has something to open even before any file has
        ' been attached.
        If (Not folder.Exists) Then
            folder.Create()
        End If

        ' Process.Start on a folder path opens it through the shell.
        Process.Start(GetAttacedFilesPath)
    End Sub

    Public Sub PrintAttachedFile(fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.PrintAttachedFile
        If (Not String.IsNullOrEmpty(fileName)) Then
            Try
                ' Stored in the field before the dialog opens so PrintDocument_PrintPage can reach
                ' it while Print runs.
                _fileInfo = New FileInfo(Path.Combine(GetAttacedFilesPath, fileName))

                Using dlg = New PrintDialog()
                    Dim result = dlg.ShowDialog()
                    If (result = DialogResult.OK) Then
                        ' Image files are drawn by this process. Any other file is handed to the
                        ' application registered for its PrintTo verb, with the chosen printer
                        ' name in quotes as the argument.
                        If (_imageExts.FindIndex(Function(ext) ext = _fileInfo.Extension.ToLower()) >= 0) Then
                            dlg.Document = New PrintDocument() With {.PrinterSettings = dlg.PrinterSettings}
                            AddHandler dlg.Document.PrintPage, AddressOf PrintDocument_PrintPage
                            dlg.Document.Print()
                        Else
                            Process.Start(New ProcessStartInfo(_fileInfo.FullName) With {.Arguments = Chr(34) + dlg.PrinterSettings.PrinterName + Chr(34),
                                      .CreateNoWindow = True,
                                      .WindowStyle = ProcessWindowStyle.Hidden,
                                      .UseShellExecute = True,
                                      .Verb = "PrintTo"})
                        End If
                    End If
                End Using
            Catch ex As Exception
                log.Error("Ошибка при попытки напечатать файл:", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws the image once at the page origin without fitting it to the page. HasMorePages stays
    ''' False, so only one page is printed. The file is opened and disposed each time the handler
    ''' runs.
    ''' </summary>
    Private Sub PrintDocument_PrintPage(sender As Object, e As PrintPageEventArgs)
        Using img = System.Drawing.Image.FromFile(_fileInfo.FullName)
            e.Graphics.DrawImage(img, New Point(0, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Removes both preview controls from the tab; ViewSelectedFile adds back whichever one it
    ''' needs.
    ''' </summary>
    Public Sub ClearPreview() Implements IManagerProcedurePropsAttachedFileTabExternal.ClearPreview
        GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.photoPreview)
        GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.previewHandlerHost)
    End Sub
End Class
End Namespace
