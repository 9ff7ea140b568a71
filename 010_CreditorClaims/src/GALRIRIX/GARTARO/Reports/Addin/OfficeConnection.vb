Imports Microsoft.Win32

Namespace GALRIRIX.GARTARO.Reports.Addin
    ''' <summary>
    ''' The program's add-in for MS Word (its COM class, ProgId PluginConfig.ProgId): whether Word
    ''' has it among its add-ins.
    ''' </summary>
    Public NotInheritable Class OfficeConnection
        Public Shared Function IsInstalled() As Boolean
            Using key = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\" & GALRIRIX.ReportLib.OfficeAddin.PluginConfig.TheInstance.ProgId)
                Return key IsNot Nothing
            End Using
        End Function
    End Class
End Namespace
