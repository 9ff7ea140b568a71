Imports System.Drawing

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The window and disk calls the program makes, in portable code; what GALRIRIX.Common.WinAPI
    ''' already does is handed on to it.
    ''' </summary>
    Public NotInheritable Class WinAPI

        Private Sub New()
        End Sub

        Public Shared Function MakeLong(ByVal low As Integer, ByVal high As Integer) As Integer
            Return GALRIRIX.Common.WinAPI.MakeLong(low, high)
        End Function

        Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
            Return GALRIRIX.Common.WinAPI.SendMessage(hWnd, msg, wParam, lParam)
        End Function

        ''' <summary>Brings a window of this program forward; another program's window can't be reached portably (False).</summary>
        Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
            Dim window = TryCast(Control.FromHandle(hWnd), Form)
            If window Is Nothing Then Return False
            window.Activate()
            Return True
        End Function

        ''' <summary>Shows a window of this program (any command but 0, SW_HIDE); False for another program's window.</summary>
        Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
            Dim window = Control.FromHandle(hWnd)
            If window Is Nothing Then Return False
            window.Visible = nCmdShow <> 0
            Return True
        End Function

        ''' <summary>The free and total space of the disk that holds the folder.</summary>
        Public Shared Function GetDiskFreeSpaceEx(ByVal directoryName As String, ByRef freeBytesAvailable As Long,
                                                  ByRef totalNumberOfBytes As Long, ByRef totalNumberOfFreeBytes As Long) As Boolean
            Dim fullPath = Path.GetFullPath(directoryName.Replace("\"c, Path.DirectorySeparatorChar))
            Dim drive = DriveInfo.GetDrives().Where(Function(d) d.IsReady AndAlso fullPath.StartsWith(d.RootDirectory.FullName)).
                OrderByDescending(Function(d) d.RootDirectory.FullName.Length).FirstOrDefault()
            If drive Is Nothing Then Return False
            freeBytesAvailable = drive.AvailableFreeSpace
            totalNumberOfBytes = drive.TotalSize
            totalNumberOfFreeBytes = drive.TotalFreeSpace
            Return True
        End Function

    End Class

    ''' <summary>Opening files and addresses, system icons and system checks; ShellExecute hands on to GALRIRIX.Common.WinAPIWrapper.</summary>
    Public NotInheritable Class WinAPIWrapper

        Private Sub New()
        End Sub

        Public Shared Sub ShellExecute(ByVal file As String)
            GALRIRIX.Common.WinAPIWrapper.ShellExecute(file)
        End Sub

        Public Shared Function GetSystemIcon(ByVal icon As MessageBoxIcon) As Icon
            Select Case icon
                Case MessageBoxIcon.Error : Return SystemIcons.Error
                Case MessageBoxIcon.Exclamation : Return SystemIcons.Exclamation
                Case MessageBoxIcon.Question : Return SystemIcons.Question
                Case MessageBoxIcon.Information : Return SystemIcons.Information
                Case Else : Return SystemIcons.Application
            End Select
        End Function

        ''' <summary>UAC file virtualization is a Windows setting of the process; elsewhere there is nothing to turn on.</summary>
        Public Shared Sub EnableUACVirtualized()
        End Sub

        Public Shared Function IsWindowsServer() As Boolean
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return False
            Dim product = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", "")
            Return Convert.ToString(product).Contains("Server")
        End Function

    End Class

End Namespace
