Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' The Windows version as the program numbers it: 1 Windows 2000, 2 XP, 3 XP x64/Server 2003,
''' 7 Vista, 9 Windows 7, 10 Windows 8, 11 Windows 8.1 and later; 0 on any other system.
''' </summary>
Public NotInheritable Class WinVersion
    Private Sub New()
    End Sub

    Public Shared Function GetWindowsVersion() As Integer
        Dim os = Environment.OSVersion
        If os.Platform <> PlatformID.Win32NT Then Return 0
        Dim v = os.Version
        If v.Major = 5 Then Return Math.Min(v.Minor + 1, 3)
        If v.Major = 6 AndAlso v.Minor = 0 Then Return 7
        If v.Major = 6 AndAlso v.Minor = 1 Then Return 9
        If v.Major = 6 AndAlso v.Minor = 2 Then Return 10
        If v.Major >= 6 Then Return 11
        Return 0
    End Function

    Public Shared Function IsServer() As Boolean
        Return WinAPIWrapper.IsWindowsServer()
    End Function
End Class
End Namespace
