' Runs an installer executable that sits beside this assembly, elevated through the shell, to
' install or remove an add-in. Success means a zero exit code. Both public entry points share one
' start-info builder and one runner, differing only in the argument passed.
Imports System.IO

Namespace CreditorClaims
Public Class AddinInstaller
    ''' <summary>
    ''' One minute, after which the wait stops even if the installer is still running.
    ''' </summary>
    Const AddinInstallationTimeoutMillis As Integer = 60000

    Public Shared Function InstallAddin() As Boolean
        Dim processInfo = GetProcessInfo()
        processInfo.Arguments = "/i"
        Return RunProcess(processInfo)
    End Function

    Public Shared Function UninstallAddin() As Boolean
        Dim processInfo = GetProcessInfo()
        processInfo.Arguments = "/u"
        Return RunProcess(processInfo)
    End Function

    Private Shared Function RunProcess(ByVal processInfo As ProcessStartInfo) As Boolean
        Try
            Using proc As Process = New Process With {
                    .StartInfo = processInfo
                }
            proc.Start()
            ' If the installer has not exited when the wait ends, reading ExitCode throws and the
            ' Catch turns that into False, as it does when Start fails, for example because the
            ' elevation prompt is declined.
            proc.WaitForExit(AddinInstallationTimeoutMillis)
            Return proc.ExitCode = 0
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function GetProcessInfo() As ProcessStartInfo
        Dim startInfo As ProcessStartInfo = New ProcessStartInfo()
        Dim exePath = GetInstallerExePath()
        startInfo.WorkingDirectory = Path.GetDirectoryName(exePath)
        startInfo.FileName = exePath
        ' The runas verb, which requests elevation, is only honoured when the shell launches the
        ' process.
        startInfo.UseShellExecute = True
        startInfo.Verb = "runas"
        Return startInfo
    End Function

    Private Shared Function GetInstallerExePath() As String
        Dim dir = Path.GetDirectoryName(GetType(AddinInstaller).Assembly.Location)
        Return Path.Combine(dir, "GARTAROOfficeAddinInstaller.exe")
    End Function
End Class
End Namespace
