' Helpers for saving a generated document into a procedure's file storage. CopyFileToStorage picks
' a subfolder from the document's group and id, and then calls SelectFileName to let the user
' choose a target under that folder in a save dialog. It then copies the source file there,
' overwriting any existing file, and opens the copy through the shell. Problems are shown to the
' user as Alert warnings rather than thrown, and CopyFileToStorage returns True on every path. The
' module also offers a file-name check and a path builder for a debtor's procedure folder.
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Public Module CommonFM

#Region " Параметры Процедур "

    ''' <summary>
    ''' IsValidFileName checks only the last character of a name against these, so a name may not
    ''' end with a space or a dot.
    ''' </summary>
    Public ReadOnly Property InvalidLastFileNameChars() As Char()
        Get
            Return New Char() {" "c, "."c}
        End Get
    End Property

#End Region

    Public Function IsValidFileName(ByVal filename As String) As Boolean

        Dim invalidChars As Char() = New Char(8) {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}

        ' IndexOfAny rejects a reserved character anywhere in the name. LastIndexOfAny equal to
        ' Length - 1 means the name ends with a space or dot: "report." gives 6 = 7 - 1 and is
        ' rejected, while "a.b" gives 1, not 2, and passes. An empty name gives -1 = -1 and is
        ' rejected.
        If filename.IndexOfAny(invalidChars) >= 0 Or filename.LastIndexOfAny(InvalidLastFileNameChars) = filename.Length - 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The manager's root folder is joined with a procedure folder name built from the debtor name
    ''' and the procedure id.
    ''' </summary>
    Public Function GetProcFolderPathByNameDeptor(ByVal ManagerID As Guid, ByVal DeptorName As String, ByVal ProcedureID As Guid) As String
        Dim strFolderManager As String
        Dim strFolderProc As String

        strFolderManager = FileStorageBO.GetManagerFolderPath(ManagerID, Nothing)

        strFolderProc = FileStorageBO.CombineProcedureFolderName(DeptorName, ProcedureID, Nothing)

        Return Path.Combine(strFolderManager, strFolderProc)
    End Function

#Region " Проверка на документы отчета о деятельности Arb-0000001, Arb-0000002 "

    Public ReadOnly Property IsReportAU(ByVal document_id As Guid) As Boolean
        Get

            ' The document id is reduced to a number and matched against a fixed set of values.
            Dim val As Long = Util.ConvertGuidToLong(document_id)

            Select Case val
                Case 54, 76, 107, 108, 109, 186, 187, 207, 208, 221, 429, 430, 433, 434, 435, 436, 444, 50, 461
                    Return True

                Case Else
                    Return False

            End Select

        End Get
    End Property

    Public ReadOnly Property IsCreditorsRegistry(ByVal document_id As Guid) As Boolean
        Get

            Dim val As Long = Util.ConvertGuidToLong(document_id)

            Select Case val
                Case 37, 166  ' Arb-0000037, Arb-0000166

                    Return True

                Case Else
                    Return False

            End Select

        End Get
    End Property

#End Region

    Public Function CopyFileToStorage(ByVal ManagerID As Guid, _
    ByVal ProcedureID As Guid, _
    ByVal DeptorID As Guid, _
    ByVal DocumentID As Guid, _
    ByVal SourceFileName As String, _
    ByVal DefaultName As String, _
    Optional ByVal Extension As String = "doc") As Boolean

        Dim ManProcID As Guid
        Dim DestFileName As String
        Dim FolderPath As String = String.Empty
        Dim document As DocumentGroupValuesDS.DocumentGroupValuesRow

        ' A missing source is reported, but the function still returns True, as it does on every
        ' other exit, so the result does not tell success from failure.
        If Not System.IO.File.Exists(SourceFileName) Then
            Alert.Warning(Nothing, String.Format("Не могу найти файл {0}.", SourceFileName))
            Return True
        End If

        DestFileName = Nothing

        ManProcID = ManagerProcedureBO.GetManProcID(ManagerID, ProcedureID, DeptorID, Nothing)

        ' If no group row is found, FolderPath stays empty and SelectFileName uses the procedure
        ' folder itself.
        document = DocumentGroupValuesBO.GetRowByDocumentId(DocumentID)

        ' пустое имя папки сразу задается
        If Not document Is Nothing Then

            ' комитет кредиторов
            If DocumentGroupBO.DocumentsOnCommCreditors.Contains(document.documentgroup_id) Then
                FolderPath = "Комитет кредиторов"

            End If

            ' собрание работников
            If DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(document.documentgroup_id) Then
                FolderPath = "Собрания работников"

            End If

            ' собрание кредиторов
            If DocumentGroupBO.DocumentOnAssembly.Contains(document.documentgroup_id) OrElse _
            DocumentGroupBO.DocumentsOnBuildings.Contains(document.documentgroup_id) OrElse IsCreditorsRegistry(DocumentID) Then
                FolderPath = "Собрания кредиторов"

            End If

        End If

        ' The checks run in this order and each one overwrites FolderPath. A group in several
        ' lists therefore ends in the creditors' meetings folder, and a report document overrides
        ' every group.
        If IsReportAU(DocumentID) Then
            FolderPath = "Отчеты"
        End If

        ' SelectFileName fills DestFileName by reference. False means the user cancelled the
        ' dialog, so nothing is copied.
        If Not SelectFileName(ManagerID, ProcedureID, DeptorID, DocumentID, DefaultName, DestFileName, FolderPath, Extension) Then
            Return True
        End If

        Try
            ' Overwrite is allowed because the save dialog has already asked the user about
            ' replacing an existing file.
            System.IO.File.Copy(SourceFileName, DestFileName, True)
        Catch ex As PathTooLongException
            Alert.Warning(Nothing, "Не удается скопировать документ." & Chr(13) & Chr(10) & "Указано неправильное или слишком длинное имя файла. Задайте другое имя.")
            Return True
        Catch ex As Exception
            Alert.Warning(Nothing, "Ошибка при сохранении файла." & Chr(13) & Chr(10) & "Возможно перезаписываемый файл используется другим приложением.")
            Return True
        End Try

        OpenFileBySystem(DestFileName)

        Return True

    End Function

    ''' <summary>
    ''' Opens the saved file with the program associated with its type. A failure is shown to the
    ''' user, not thrown.
    ''' </summary>
    Private Sub OpenFileBySystem(ByVal destFileName As String)
        Try
            WinAPIWrapper.ShellExecute(destFileName)
        Catch ex As Exception
            Alert.Warning(Nothing, "Ошибка при открытии файла:" & vbCrLf & ex.Message)
        End Try
    End Sub

    Public Function SelectFileName(ByVal ManagerID As Guid, _
    ByVal ProcedureID As Guid, _
    ByVal DeptorID As Guid, _
    ByVal DocumentID As Guid, _
    ByVal DefaultName As String, _
    ByRef FileName As String, _
    ByVal subFolder As String, _
    Optional ByVal Extension As String = "doc") As Boolean

        Dim SaveFileDialog As New System.Windows.Forms.SaveFileDialog
        Dim folderPath As String
        Dim procedure As DocumentDS

        SaveFileDialog.DefaultExt = Extension
        SaveFileDialog.Filter = String.Format("Файл {0} |*.{0}", Extension)

        ' The target folder, with the optional subfolder, is created before the dialog opens, so
        ' InitialDirectory always points to an existing folder.
        folderPath = FileStorageBO.GetProcedureFolderPath(ManagerID, DeptorID, ProcedureID, Nothing)

        If Not String.IsNullOrEmpty(subFolder) Then
            folderPath = Path.Combine(folderPath, subFolder)
        End If

        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If

        SaveFileDialog.InitialDirectory = folderPath

        ' With no default name, the document's own name from the first returned row is suggested.
        ' If the lookup returns no rows, the name stays as passed.
        If DefaultName = String.Empty Then
            procedure = DocumentBO.GetById(DocumentID)

            If procedure.Document.Count > 0 Then
                DefaultName = procedure.Document(0).name
            End If
        End If

        ' Extension is appended, and ChangeExtension then swaps it for the same one, e.g. "Act "
        ' becomes "Act.doc".
        DefaultName = String.Format("{0}.{1}", DefaultName.Trim, Extension)
        SaveFileDialog.FileName = Path.ChangeExtension(DefaultName, Extension)

        If SaveFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            FileName = SaveFileDialog.FileName

            ' A name the user typed without an extension gets Extension appended, e.g. "list"
            ' becomes "list.doc".
            If System.IO.Path.GetExtension(FileName) = String.Empty Then
                FileName = String.Format("{0}.{1}", FileName.Trim, Extension)
            End If

            Return True
        Else
            Return False
        End If

    End Function
End Module
