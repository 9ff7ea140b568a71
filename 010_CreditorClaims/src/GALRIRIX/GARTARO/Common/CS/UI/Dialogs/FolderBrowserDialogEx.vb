Namespace GALRIRIX.GARTARO.Common.CS.UI.Dialogs
''' <summary>
''' The folder choice of the program: the system folder dialog under the given title, starting
''' at SelectedPath within RootFolder. ShowEditbox and StartPosition are kept for the callers; the
''' system dialog places itself and has its own path field where the system offers one.
''' </summary>
Public Class FolderBrowserDialogEx
    Public Property Title As String = String.Empty
    Public Property ShowEditbox As Boolean
    Public Property RootFolder As Environment.SpecialFolder = Environment.SpecialFolder.Desktop
    Public Property SelectedPath As String = String.Empty
    Public Property StartPosition As FormStartPosition = FormStartPosition.CenterParent

    Public Function ShowDialog(owner As IWin32Window) As DialogResult
        Using dialog As New FolderBrowserDialog() With {.Description = Title, .RootFolder = RootFolder, .SelectedPath = SelectedPath, .ShowNewFolderButton = True}
            Dim result = dialog.ShowDialog(owner)
            If result = DialogResult.OK Then SelectedPath = dialog.SelectedPath
            Return result
        End Using
    End Function
End Class
End Namespace
