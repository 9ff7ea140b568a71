' Collects Win32 interop for window activation, message sending, HTML Help, file enumeration,
' shell file information and special-folder lookup, along with the constants, enums and structures
' these calls marshal. The class has a private constructor, so everything is reached through
' shared members. File enumeration follows the Win32 pattern: a handle from FindFirstFile or
' FindFirstFileEx is passed to FindNextFile repeatedly and then released with FindClose.
' GetSpecialFolderPath is the only member with managed logic: it fills a fixed buffer through
' SHGetFolderPath and falls back to Environment.GetFolderPath when the DLL cannot be loaded.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.ComponentModel

Friend NotInheritable Class NativeMethods

#Region "Win32 Constants"
    Public Const LimitThirty As Integer = 30
    Public Const LeftButtonDownMessage As Integer = &H201
    Public Const LeftButtonUpMessage As Integer = &H202
    ''' <summary>
    ''' The key flags are distinct bits (1, 2, 4, 8), so they can be combined with Or into the
    ''' wParam of a mouse message.
    ''' </summary>
    Public Const LeftButtonKeyFlag As Integer = 1
    Public Const RightButtonKeyFlag As Integer = 2
    Public Const ShiftKeyFlag As Integer = 4
    Public Const ControlKeyFlag As Integer = 8
    Public Const NoFlags As Integer = 0
    Public Const ModeOne As Integer = 1
    Public Const SelectionOne As Integer = 1
    Public Const ModeTwo As Integer = 2
    Public Const ModeThree As Integer = 3
    ''' <summary>
    ''' ModeThreeAlt and ModeThree hold the same value, as do ModeElevenAlt and ModeEleven, so each
    ''' pair compares equal.
    ''' </summary>
    Public Const ModeThreeAlt As Integer = 3
    Public Const ModeFour As Integer = 4
    Public Const ModeFive As Integer = 5
    Public Const ModeSix As Integer = 6
    Public Const ModeSeven As Integer = 7
    Public Const ModeEight As Integer = 8
    Public Const ModeNine As Integer = 9
    Public Const ModeTen As Integer = 10
    Public Const ModeEleven As Integer = 11
    Public Const ModeElevenAlt As Integer = 11
    ''' <summary>
    ''' These values are single bits from &amp;H1 to &amp;H2000, so they can be Or-combined and
    ''' tested with And.
    ''' </summary>
    Public Const ModeOneFlag As Integer = &H1
    Public Const ModeTwoFlag As Integer = &H2
    Public Const ModeFourFlag As Integer = &H4
    Public Const ModeSixteen As Integer = &H10
    Public Const ModeThirtyTwo As Integer = &H20
    Public Const ModeSixtyFour As Integer = &H40
    Public Const ModeOneTwentyEight As Integer = &H80
    Public Const ModeTwoFiftySix As Integer = &H100
    Public Const ModeFiveTwelve As Integer = &H200
    Public Const ModeOneThousandTwentyFour As Integer = &H400
    Public Const ModeTwoThousandFortyEight As Integer = &H800
    Public Const ModeFourThousandNinetySix As Integer = &H1000
    Public Const ModeEightThousandOneNinetyTwo As Integer = &H2000
    Public Const ModeTwoFiftySixAlt As Integer = &H100
    Public Const ModeOneFlagAlt As Integer = 1
    Public Const NoneValue As Integer = 0
#End Region
    ''' <summary>
    ''' Passed as fInfoLevelId to FindFirstFileEx; the standard level makes the API fill a buffer
    ''' laid out like FindFileData.
    ''' </summary>
    Public Enum FindInfoLevel
        FindExInfoStandard = 0
    End Enum

    Public Enum FindSearchOperation
        FindExSearchNameMatch = 0
        FindExSearchLimitToDirectories = 1
        FindExSearchLimitToDevices = 2
    End Enum

#Region "Win32 Structures and Other Objects"


    ''' <summary>
    ''' Sequential layout means the field order must match the native find-data record exactly. With
    ''' CharSet.Auto the strings marshal as Unicode on NT-based Windows, matching the Auto-charset
    ''' FindFirstFile and FindNextFile imports.
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure FindFileData
        Public FileAttributes As Integer
        Public CreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public LastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public LastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
        ''' <summary>
        ''' The size is split into two 32-bit halves: size = High * 4294967296 + Low, with Low read
        ''' as unsigned. For example, High 1 and Low 0 give 4294967296 bytes.
        ''' </summary>
        Public FileSizeHigh As Integer
        Public FileSizeLow As Integer
        Public Reserved0 As Integer
        Public Reserved1 As Integer
        ''' <summary>
        ''' ByValTStr embeds a fixed 260-character buffer inline, and the API writes a
        ''' null-terminated name into it.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260), VBFixedString(260)> _
        Public FileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14), VBFixedString(14)> _
        Public AlternateFileName As String
    End Structure

    ''' <summary>
    ''' Mirrors the shell file-info record. The caller passes Marshal.SizeOf of this structure as
    ''' cbFileInfo so the API knows how much it may write.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure ShellFileInfo
        Public IconHandle As IntPtr
        Public IconIndex As Integer
        Public Attributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public DisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public TypeName As String

    End Structure

#End Region

#Region "Win32 API Declarations"
    Public Enum HtmlHelpCommand
        HH_DISPLAY_TOPIC = 0
        HH_DISPLAY_TOC = 1
        HH_DISPLAY_INDEX = 2
        HH_DISPLAY_SEARCH = 3
        HH_HELP_CONTEXT = 15
        HH_CLOSE_ALL = 18
    End Enum

    ''' <summary>
    ''' EnumWindows calls this once for each top-level window; returning nonzero continues the
    ''' enumeration, and returning zero stops it.
    ''' </summary>
    Public Delegate Function WindowEnumProc( _
            ByVal hWnd As IntPtr, _
            ByVal lParam As Integer) _
            As Integer

    <DllImport("USER32.DLL", EntryPoint:="SetForegroundWindow")> _
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function

    <DllImport("USER32.DLL", EntryPoint:="ShowWindow")> _
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    <DllImport("USER32.DLL", EntryPoint:="BringWindowToTop")> _
    Public Shared Function BringWindowToTop(ByVal hWnd As IntPtr) As Boolean
    End Function

    <DllImport("USER32.DLL", EntryPoint:="MessageBeep")> _
    Public Shared Function MessageBeep(ByVal n As Integer) As Integer
    End Function

    <DllImport("KERNEL32.DLL", EntryPoint:="GetUserDefaultLCID")> _
    Public Shared Function GetUserDefaultLCID() As Integer
    End Function

    <DllImport("USER32.DLL", EntryPoint:="EnumWindows")> _
    Public Shared Function EnumWindows(ByVal lpEnumFunc As WindowEnumProc, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' The caller supplies a StringBuilder whose capacity is at least cch. The return value is the
    ''' number of characters copied, or zero on failure.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="GetClassName")> _
    Public Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
    End Function

    ''' <summary>
    ''' uCommand takes an HtmlHelpCommand value cast to Integer, and dwData depends on that command.
    ''' </summary>
    <DllImport("hhctrl.ocx", EntryPoint:="HtmlHelp", CharSet:=CharSet.Auto)> _
    Public Shared Function HtmlHelp(ByVal hWndCaller As IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="FindFirstFile", CharSet:=CharSet.Auto)> _
    Public Shared Function FindFirstFile( _
            ByVal lpFileName As String, _
            ByRef lpFindFileData As FindFileData _
            ) As IntPtr
    End Function

    ''' <summary>
    ''' The find-data buffer is a raw pointer, so the caller must allocate unmanaged memory, free it
    ''' afterwards, and read it with Marshal.PtrToStructure.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="FindFirstFileEx")> _
    Public Shared Function FindFirstFileEx( _
                            ByVal lpFileName As String, _
                            ByVal fInfoLevelId As FindInfoLevel, _
                            ByVal lpFindFileData As IntPtr, _
                            ByVal fSearchOp As FindSearchOperation, _
                            ByVal lpSearchFilter As IntPtr, _
                            ByVal dwAdditionalFlags As UInt32) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="FindNextFile", CharSet:=CharSet.Auto)> _
    Public Shared Function FindNextFile( _
            ByVal hFindFile As IntPtr, _
            ByRef lpFindFileData As FindFileData _
            ) As Boolean
    End Function

    ''' <summary>
    ''' Each handle from FindFirstFile or FindFirstFileEx must be closed here, except
    ''' INVALID_HANDLE_VALUE (-1), which these calls return on failure instead of zero.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="FindClose")> _
    Public Shared Function FindClose( _
            ByVal hFindFile As IntPtr _
            ) As Boolean
    End Function

    ''' <summary>
    ''' With Auto, the runtime binds to the Unicode export on NT-based Windows. The meaning of the
    ''' returned IntPtr depends on uFlags.
    ''' </summary>
    Declare Auto Function GetShellFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" _
        (ByVal pszPath As String, _
         ByVal dwFileAttributes As Integer, _
         ByRef psfi As ShellFileInfo, _
         ByVal cbFileInfo As Integer, _
         ByVal uFlags As Integer) _
         As IntPtr

    ''' <summary>
    ''' The result is an HRESULT that is zero on success, and lpszPath must have room for 260
    ''' characters.
    ''' </summary>
    <DllImport("shfolder.dll", EntryPoint:="SHGetFolderPath", CharSet:=CharSet.Auto)> _
    Friend Shared Function GetFolderPath( _
         ByVal hwndOwner As IntPtr, _
         ByVal nFolder As Integer, _
         ByVal hToken As IntPtr, _
         ByVal dwFlags As Integer, _
         ByVal lpszPath As System.Text.StringBuilder) _
         As Integer
    End Function


#End Region

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Places HiWord in the upper 16 bits and LoWord in the lower: with LoWord 10 and HiWord 20,
    ''' the result is 20 * 65536 + 10 = 1310730 (&amp;H14000A). VB integer arithmetic is checked, so
    ''' a HiWord above 32767 throws OverflowException. A negative LoWord is subtracted rather than
    ''' masked.
    ''' </summary>
    Public Shared Function MakeLong(ByVal LoWord As Integer, ByVal HiWord As Integer) As Integer
        Return HiWord * 65536 + LoWord
    End Function

    ''' <summary>
    ''' Retrieves the path of the specified special folder.
    ''' </summary>
    ''' <param name="folder">Folder code (CSIDL value).</param>
    Public Shared Function GetSpecialFolderPath(ByVal folder As Integer) As String
        ' The capacity of 260 matches the buffer size the folder API writes into.
        Dim ret As New System.Text.StringBuilder(260)
        Try
            ' The HRESULT is not inspected, so the method returns whatever text the API left in
            ' the builder.
            GetFolderPath(IntPtr.Zero, folder, IntPtr.Zero, 0, ret)
        Catch ex As DllNotFoundException
            ' Off Windows there is no shfolder.dll; Environment.SpecialFolder has the CSIDL values.
            Return Environment.GetFolderPath(CType(folder, Environment.SpecialFolder))
        End Try
        Return ret.ToString
    End Function

End Class
