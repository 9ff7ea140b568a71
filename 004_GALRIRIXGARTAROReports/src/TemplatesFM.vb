' Manages Word .doc template files in the user template folder: it picks unused file names, fills
' them from the empty template, a chosen file or another document's template, deletes them, and
' builds full or display paths. The creating and loading functions return a bare file name, which
' FullTemplateFileName then turns into a path. On an exception they show it through Alert and
' return Nothing.
Imports System.IO
Imports GALRIRIX.GARTARO.Common

Public Class TemplatesFM

    Shared Function TemplateFileNames() As String()
        ' Directory.GetFiles returns full paths, which is why the name checks compare against the
        ' folder combined with the candidate name.
        Return Directory.GetFiles(Settings.Instance.UserTemplateFolder)
    End Function

    Shared Function UserTemplateFileName(ByVal name As String) As String
        'запрещенные символы - только \ "?" "/" "|" "%" "<" ">" "*"		
        Dim fname As String = name & ".doc"
        ' The caller's name is kept only if it is a valid file name and no file with that full
        ' path, ignoring letter case, exists in the user folder. Otherwise a numbered name replaces
        ' it, so callers must use the returned name.
        If FM.CommonFM.IsValidFileName(fname) AndAlso Array.FindIndex(TemplateFileNames(), Function(f) String.Equals(f, Path.Combine(Settings.Instance.UserTemplateFolder, fname), StringComparison.OrdinalIgnoreCase)) = -1 Then
            Return fname
        End If
        ' The caller's name is not used here; only the sequence number changes.
        Return GenerateTemplateFileName("Шаблон документа ", TemplateFileNames())
    End Function

    ''' <summary>
    ''' For example, with "X 1.doc" and "X 2.doc" present, BaseName "X " gives "X 3.doc"; if every
    ''' index up to MaxIndex is taken, it returns BaseName alone, with no number and no extension.
    ''' </summary>
    Shared Function GenerateTemplateFileName(ByVal BaseName As String, ByVal Names As String(), Optional ByVal MaxIndex As Integer = 1000) As String
        For i As Integer = 1 To MaxIndex
            Dim name As String = BaseName & i & ".doc"
            If Array.FindIndex(Names, Function(f) String.Equals(f, Path.Combine(Settings.Instance.UserTemplateFolder, name), StringComparison.OrdinalIgnoreCase)) = -1 Then
                Return name
            End If
        Next
        Return BaseName
    End Function

    Shared Function FullTemplateFileName(ByVal templatename As String, Optional ByVal isCustom As Boolean = True) As String
        Dim DirectoryName As String = Settings.Instance.UserTemplateFolder
        ' A False isCustom reads from the example folder instead of the user folder.
        If Not isCustom Then DirectoryName = Settings.Instance.UserTemplateExampleFolder
        Return Path.Combine(DirectoryName, templatename)
    End Function

    Shared Function VisibleTemplateFileName(ByVal templatename As String) As String
        ' Replace is case-sensitive, so a root that differs only in letter case stays as it is;
        ' all backslashes then become slashes.
        Return FullTemplateFileName(templatename).Replace(Settings.Instance.AConnectedFMRoot, "%ФАЙЛОВОЕ ХРАНИЛИЩЕ%").Replace("\", "/")
    End Function

    Shared Function CreateNewTemplateFile(ByVal name As String) As String
        Try
            ' An empty name returns Nothing without a message.
            If name <> String.Empty Then
                Dim rname As String = UserTemplateFileName(name)
                CopyTemplateFile(Settings.Instance.EmptyUserTemplateFile, FullTemplateFileName(rname))
                Return rname
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return Nothing
    End Function

    Shared Sub CopyTemplateFile(ByVal FileFrom As String, ByVal FileTo As String)
        ' Overwrite is on, so an existing target is replaced.
        File.Copy(FileFrom, FileTo, True)
        ' Attributes copied from the source, such as read-only, are reset so the template can
        ' later be edited or deleted.
        File.SetAttributes(FileTo, FileAttributes.Normal)
    End Sub

    Shared Sub RemoveTemplate(ByVal templatename As String)
        ' Empty or invalid names return silently, so a bad name is never turned into a path and
        ' deleted.
        If templatename = String.Empty Then Exit Sub
        If Not FM.CommonFM.IsValidFileName(templatename) Then Exit Sub
        ' GetAttributes throws when the file does not exist, so a missing template raises an
        ' exception instead of being skipped.
        If File.GetAttributes(FullTemplateFileName(templatename)) <> FileAttributes.Normal Then
            File.SetAttributes(FullTemplateFileName(templatename), FileAttributes.Normal)
        End If
        File.Delete(FullTemplateFileName(templatename))
    End Sub

    Shared Function LoadTemplate(ByVal name As String) As String
        Try
            Dim resultname As String = String.Empty
            Dim opfd As New OpenFileDialog()
            opfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            opfd.Filter = "Word files (*.doc)|*.doc"
            opfd.RestoreDirectory = True

            ' If the dialog is cancelled, the empty string is returned; Nothing means an error was
            ' shown.
            If opfd.ShowDialog() = DialogResult.OK Then
                resultname = UserTemplateFileName(name)
                CopyTemplateFile(opfd.FileName, FullTemplateFileName(resultname))
            End If
            Return resultname
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' This overload takes the source path from the caller and shows no dialog.
    ''' </summary>
    Shared Function LoadTemplate(ByVal filename As String, ByVal name As String) As String
        Try
            Dim resultname As String = UserTemplateFileName(name)
            CopyTemplateFile(filename, FullTemplateFileName(resultname))
            Return resultname
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return Nothing
    End Function

    Shared Function SelectWordFile() As String
        Try
            Dim opfd As New OpenFileDialog()
            opfd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            opfd.Filter = "Word files (*.doc)|*.doc"
            opfd.RestoreDirectory = True

            If opfd.ShowDialog() = DialogResult.OK Then
                Return opfd.FileName
            Else
                ' Cancel returns Nothing, the same value as the error path, so callers cannot tell
                ' the two apart.
                Return Nothing
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return Nothing
    End Function

    Shared Function CloneTemplate(ByVal templatename As String, ByVal baseRow As Data.DocumentGroupValuesDS.DocumentGroupValuesRow) As String
        Try
            Dim baseFile As String
            ' With no referenced document, the row's own template and custom flag locate the
            ' source file; otherwise the referenced document's first row does.
            If baseRow.Isref_document_idNull Then
                baseFile = FullTemplateFileName(baseRow.template, baseRow.customdoc)
            Else
                Dim baseDoc As Data.DocumentDS.DocumentRow = Data.BO.DocumentBO.GetById(baseRow.ref_document_id).Document(0)
                baseFile = FullTemplateFileName(baseDoc.template, baseDoc.custom)
            End If

            Dim resultname As String = UserTemplateFileName(templatename)
            ' The copy overwrites any existing target, although UserTemplateFileName normally
            ' gives a name that is not yet in use.
            File.Copy(baseFile, FullTemplateFileName(resultname), True)
            Common.Util.SetNotReadOnly(FullTemplateFileName(resultname))

            Return resultname
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return Nothing
    End Function

End Class
