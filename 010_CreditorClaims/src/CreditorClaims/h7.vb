' Reads BIOS, disk and operating-system details through WMI queries into three read-only holder
' classes, plus a helper that turns a WMI timestamp into a DateTime. Each class has one
' constructor that queries WMI and one that takes the values directly, and afterwards the values
' are only read through properties. An integer detail level steers each query: whether the BIOS
' serial falls back to the baseboard, whether disk models are filtered or disks are read at all,
' and which operating-system fields are kept, trimmed or upper-cased.
Imports System.Management

Namespace CreditorClaims
''' <summary>
''' Any BIOS field WMI does not report stays an empty string rather than Nothing.
''' </summary>
Friend Class BiosInfo
	Private m_name As String = String.Empty
	Private m_caption As String = String.Empty
	Private m_serialNumber As String = String.Empty
	Private m_smbiosBiosVersion As String = String.Empty
	Private m_smbiosMajorVersion As String = String.Empty
	Private m_smbiosMinorVersion As String = String.Empty
	Private m_version As String = String.Empty

	Public Sub New(ByVal detailLevel As Integer)
		Dim DO1 As ManagementObject
		Using DDS1 As New ManagementObjectSearcher("SELECT * FROM Win32_BIOS")
		Using DOC1 As ManagementObjectCollection = DDS1.Get
		' With several BIOS objects, each field ends with the last non-null value seen, since
		' later objects overwrite earlier ones.
		For Each DO1 In DOC1
			If DO1("Name") IsNot Nothing Then
				Me.m_name = DO1("Name").ToString
			End If
			If DO1("Caption") IsNot Nothing Then
				Me.m_caption = DO1("Caption").ToString
			End If
			If DO1("SerialNumber") IsNot Nothing Then
				Me.m_serialNumber = DO1("SerialNumber").ToString
			End If
			If DO1("SMBIOSBIOSVersion") IsNot Nothing Then
				Me.m_smbiosBiosVersion = DO1("SMBIOSBIOSVersion").ToString
			End If
			If DO1("SMBIOSMajorVersion") IsNot Nothing Then
				Me.m_smbiosMajorVersion = DO1("SMBIOSMajorVersion").ToString
			End If
			If DO1("SMBIOSMinorVersion") IsNot Nothing Then
				Me.m_smbiosMinorVersion = DO1("SMBIOSMinorVersion").ToString
			End If
			If DO1("Version") IsNot Nothing Then
				Me.m_version = DO1("Version").ToString
			End If
		Next
		End Using
		End Using
		' Levels 2 and below stop here; only above 2 is the baseboard consulted for a serial.
		If detailLevel <= 2 Then Return
		' The baseboard is queried only when the BIOS serial is empty or is the literal text
		' "System Serial Number".
		If String.IsNullOrEmpty(Me.m_serialNumber) Or Me.m_serialNumber = "System Serial Number" Then
			Using DDS2 As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
			Using DOC2 As ManagementObjectCollection = DDS2.Get
			For Each DO1 In DOC2
				If DO1("SerialNumber") IsNot Nothing Then
					' Rechecked per board so that once a board supplies some other value, later
					' boards do not replace it.
					If String.IsNullOrEmpty(Me.m_serialNumber) Or Me.m_serialNumber = "System Serial Number" Then
						Me.m_serialNumber = DO1("SerialNumber").ToString
					End If
				End If
			Next
			End Using
			End Using
		End If
	End Sub

	Public Sub New(ByVal biosName As String, ByVal biosCaption As String, ByVal biosSerial As String,
				   ByVal biosSmbiosVersion As String,
				   ByVal biosMajorVersion As String,
				   ByVal biosMinorVersion As String,
				   ByVal biosVersion As String)
		Me.m_name = biosName
		Me.m_caption = biosCaption
		Me.m_serialNumber = biosSerial
		Me.m_smbiosBiosVersion = biosSmbiosVersion
		Me.m_smbiosMajorVersion = biosMajorVersion
		Me.m_smbiosMinorVersion = biosMinorVersion
		Me.m_version = biosVersion
	End Sub

	Public Overloads ReadOnly Property Name() As String
		Get
			Return Me.m_name
		End Get
	End Property

	Public Overloads ReadOnly Property Caption() As String
		Get
			Return Me.m_caption
		End Get
	End Property

	Public Overloads ReadOnly Property SerialNumber() As String
		Get
			Return Me.m_serialNumber
		End Get
	End Property

	Public Overloads ReadOnly Property SMBIOSBIOSVersion() As String
		Get
			Return Me.m_smbiosBiosVersion
		End Get
	End Property

	Public Overloads ReadOnly Property SMBIOSMajorVersion() As String
		Get
			Return Me.m_smbiosMajorVersion
		End Get
	End Property

	Public Overloads ReadOnly Property SMBIOSMinorVersion() As String
		Get
			Return Me.m_smbiosMinorVersion
		End Get
	End Property

	Public Overloads ReadOnly Property Version() As String
		Get
			Return Me.m_version
		End Get
	End Property
End Class

''' <summary>
''' Keeps disk models and device IDs in two lists, both read by position.
''' </summary>
Friend Class DiskDriveInfo
	Private m_models As ArrayList = New ArrayList
	Private m_deviceIds As ArrayList = New ArrayList

	Public Sub New(ByVal detailLevel As Integer)
		' Above level 2 no disks are read, so DiskDriveCount is zero.
		If detailLevel > 2 Then Return
		Using DDS1 As New ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive")
		Using DOC1 As ManagementObjectCollection = DDS1.Get
		Dim DO1 As ManagementObject
		For Each DO1 In DOC1
			' Only drives whose MediaType contains "Fixed" are kept, and the match is
			' case-sensitive.
			If DO1("MediaType") IsNot Nothing AndAlso
			   DO1("MediaType").ToString.IndexOf("Fixed") >= 0 Then
				' From level 1 up, models naming USB or Removable are dropped and a missing model
				' is stored as an empty string; at level 0 every fixed drive's model is kept.
				If detailLevel >= 1 Then
					Dim model = DO1("Model")
					If model IsNot Nothing Then
						If model.ToString.IndexOf("USB") = -1 Then
							If model.ToString.IndexOf("Removable") = -1 Then
								Me.m_models.Add(model.ToString)
							End If
						End If
					Else
						Me.m_models.Add(String.Empty)
					End If
				Else
					Me.m_models.Add(IIf(DO1("Model") IsNot Nothing, DO1("Model").ToString, String.Empty))
				End If
				Me.m_deviceIds.Add(IIf(DO1("DeviceID") IsNot Nothing, DO1("DeviceID").ToString, String.Empty))
			End If
		Next
		End Using
		End Using
	End Sub

	''' <summary>
	''' Copies the given lists' items, so later changes to the caller's lists do not affect this
	''' object.
	''' </summary>
	Public Sub New(ByVal models As ArrayList, ByVal deviceIds As ArrayList)
		Me.m_models.AddRange(models)
		Me.m_deviceIds.AddRange(deviceIds)
	End Sub

	Public Overloads ReadOnly Property DiskDriveCount() As Integer
		Get
			Return Me.m_models.Count
		End Get
	End Property

	''' <summary>
	''' An index outside 0 to DiskDriveCount minus 1 throws ArgumentOutOfRangeException.
	''' </summary>
	Default Public Overloads ReadOnly Property Model(ByVal index As Integer) As String
		Get
			Return CStr(Me.m_models(index))
		End Get
	End Property

	Public Function GetDeviceId(ByVal index As Integer) As String
		Return CStr(Me.m_deviceIds(index))
	End Function
End Class

Friend Class OperatingSystemInfo
	Private m_bootDevice As String = String.Empty
	Private m_name As String = String.Empty
	Private m_installDate As DateTime
	Private m_serialNumber As String = String.Empty
	Private m_registeredUser As String = String.Empty
	Private m_systemDirectory As String = String.Empty

	''' <summary>
	''' Each level keeps less: below 1 the boot device is read, below 3 install date, registered
	''' user and system directory are read, from 1 the name is cut at its second '|', and from 2
	''' name, serial and system directory are upper-cased.
	''' </summary>
	Public Sub New(ByVal detailLevel As Integer)
		Using DDS1 As New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
		Using DOC1 As ManagementObjectCollection = DDS1.Get
		Dim DO1 As ManagementObject
		For Each DO1 In DOC1
			If DO1("Name") IsNot Nothing Then Me.m_name = DO1("Name").ToString
			' The CSDVersion text goes in before the first '|'; for example, name "A|B|C" with
			' "SP1" becomes "A SP1|B|C".
			If DO1("CSDVersion") IsNot Nothing AndAlso DO1("CSDVersion").ToString <> String.Empty Then
				Dim Index As Integer = m_name.IndexOf(ChrW(124))
				If Index > -1 Then Me.m_name = Me.m_name.Insert(Index, " " & DO1("CSDVersion").ToString)
			End If
			If detailLevel >= 1 Then
				Dim Index As Integer = Me.m_name.IndexOf(ChrW(124))
				' Continuing that example, the first '|' is at 5 and the second at 7, so the name
				' becomes "A SP1|B"; a name with only one '|' is left whole.
				If Index > -1 AndAlso Index + 1 < Me.m_name.Length Then
					Dim Index2 As Integer = Me.m_name.IndexOf(ChrW(124), Index + 1)
					If Index2 > -1 Then Me.m_name = Me.m_name.Substring(0, Index2)
				End If
			End If
			If DO1("SerialNumber") IsNot Nothing Then Me.m_serialNumber = DO1("SerialNumber").ToString
			If detailLevel < 3 Then
				If detailLevel < 1 Then
					If DO1("BootDevice") IsNot Nothing Then Me.m_bootDevice = DO1("BootDevice").ToString
				End If
				Me.m_installDate = InstallDateParser.ParseInstallDate(DO1("InstallDate").ToString())
				If DO1("RegisteredUser") IsNot Nothing Then Me.m_registeredUser = DO1("RegisteredUser").ToString()
				If DO1("SystemDirectory") IsNot Nothing Then Me.m_systemDirectory = DO1("SystemDirectory").ToString()
			End If
			' Below level 2 the values keep WMI's casing; at level 2 and above they are
			' upper-cased after each object is read.
			If detailLevel < 2 Then Continue For
			Me.m_name = Me.m_name.ToUpper()
			Me.m_serialNumber = Me.m_serialNumber.ToUpper()
			Me.m_systemDirectory = Me.m_systemDirectory.ToUpper()
		Next
		End Using
		End Using
	End Sub

	''' <summary>
	''' Stores the values as given, without any level-based trimming or upper-casing.
	''' </summary>
	Public Sub New(ByVal osBootDevice As String, ByVal osName As String, ByVal osInstallDate As DateTime, ByVal osRegisteredUser As String, ByVal osSerialNumber As String, ByVal osSystemDirectory As String)
		Me.m_bootDevice = osBootDevice
		Me.m_name = osName
		Me.m_installDate = osInstallDate
		Me.m_registeredUser = osRegisteredUser
		Me.m_serialNumber = osSerialNumber
		Me.m_systemDirectory = osSystemDirectory
	End Sub

	Public Overloads ReadOnly Property BootDevice() As String
		Get
			Return Me.m_bootDevice
		End Get
	End Property

	Public Overloads ReadOnly Property Name() As String
		Get
			Return Me.m_name
		End Get
	End Property

	Public Overloads ReadOnly Property InstallDate() As DateTime
		Get
			Return Me.m_installDate
		End Get
	End Property

	Public Overloads ReadOnly Property RegisteredUser() As String
		Get
			Return Me.m_registeredUser
		End Get
	End Property

	Public Overloads ReadOnly Property SerialNumber() As String
		Get
			Return Me.m_serialNumber
		End Get
	End Property
	Public Overloads ReadOnly Property SystemDirectory() As String
		Get
			Return Me.m_systemDirectory
		End Get
	End Property
End Class

Friend Module InstallDateParser
	''' <summary>
	''' Reads the first 14 characters as year, month, day, hour, minute and second, dropping any
	''' fraction and UTC offset that follow; shorter or non-numeric input throws, and the result's
	''' Kind is Unspecified.
	''' </summary>
	Public Function ParseInstallDate(ByVal value As String) As DateTime
		' e.g. 20130124193415
		Return Date.ParseExact(value.Substring(0, 14), "yyyyMMddHHmmss", Nothing)
	End Function
End Module
End Namespace
