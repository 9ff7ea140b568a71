' Captures a machine description in three sections, BIOS, disk drives and operating system, and
' converts it to and from a compact XML string. One constructor collects the data at a given
' detail level through the component classes. The other rebuilds it from XML produced by ToString.
' ToString writes a root "mi" with sections "bi", "dd" and "os", and the Read methods accept
' exactly the element names the Append methods write. Any unknown element or non-element child
' makes parsing throw. The install date is written and read with the same DateFormat pattern, so
' it survives the round trip.
Imports System.Xml

Namespace CreditorClaims
  Friend Class SystemInfo
    ''' <summary>
    ''' Shared by AppendOsInfo and ReadOsInfo; ParseExact requires the stored text to follow this
    ''' exact pattern.
    ''' </summary>
    Private Const DateFormat As String = "yyyyMMdd hh:mm:ss"

    Protected BiosInfo As BiosInfo
    Protected DiskDriveInfo As DiskDriveInfo
    Protected OsInfo As OperatingSystemInfo

    Sub New(ByVal level As Integer)
      BiosInfo = New BiosInfo(level)
      DiskDriveInfo = New DiskDriveInfo(level)
      OsInfo = New OperatingSystemInfo(level)
    End Sub

    ''' <summary>
    ''' A section missing from the XML leaves its field Nothing, because only the Read methods
    ''' assign the fields here.
    ''' </summary>
    Sub New(ByVal xml As String)
      LoadFromXml(xml)

    End Sub

    Sub LoadFromXml(ByVal xml As String)

      Dim doc As XmlDocument = New XmlDocument()
      ' Whitespace between elements is kept as nodes; the output of ToString contains none, so it
      ' loads as written.
      doc.PreserveWhitespace = True
      doc.LoadXml(xml)

      ' Any other root name throws before a section is read.
      If doc.DocumentElement.Name = "mi" Then

        ' Sections may appear in any order. A repeated section replaces the object built from the
        ' earlier one.
        For Each element As XmlElement In doc.DocumentElement

          Select Case element.NodeType
            Case XmlNodeType.Element
              Select Case element.Name
                Case "bi"
                  ReadBiosInfo(element)
                Case "dd"
                  ReadDiskDriveInfo(element)
                Case "os"
                  ReadOsInfo(element)
                Case Else
                  Throw New Exception("Failed to parse system information: unknown element """ & element.Name & """")
              End Select
            Case Else
              Throw New Exception("Failed to parse system information: invalid element type """ & element.NodeType.ToString & """")
          End Select

        Next element

      Else
        Throw New Exception("Failed to parse system information: invalid root element """ & doc.DocumentElement.Name & """")
      End If

    End Sub

    Public Overrides Function ToString() As String
      Dim doc As XmlDocument = New XmlDocument()
      ' Sections are always written in the fixed order bi, dd, os.
      Dim root As XmlElement = doc.CreateElement("mi")
      doc.AppendChild(root)
      AppendBiosInfo(doc, root)
      AppendDiskDriveInfo(doc, root)
      AppendOsInfo(doc, root)
      Return doc.OuterXml.ToString
    End Function

    Private Sub AppendBiosInfo(ByVal doc As XmlDocument, ByVal root As XmlElement)
      Dim node As XmlElement = doc.CreateElement("bi")
      root.AppendChild(node)
      Dim bios As BiosInfo = Me.BiosInfo

      AppendValue(doc, node, "name", bios.Name)
      AppendValue(doc, node, "caption", bios.Caption)
      AppendValue(doc, node, "sernum", bios.SerialNumber)
      AppendValue(doc, node, "biosver", bios.SMBIOSBIOSVersion)
      AppendValue(doc, node, "biosmaj", bios.SMBIOSMajorVersion)
      AppendValue(doc, node, "biosmin", bios.SMBIOSMinorVersion)
      AppendValue(doc, node, "ver", bios.Version)

      bios = Nothing
    End Sub

    Private Sub AppendDiskDriveInfo(ByVal doc As XmlDocument, ByVal root As XmlElement)
      Dim node As XmlElement = doc.CreateElement("dd")
      root.AppendChild(node)

      ' Writes one "drive" element per drive, each holding "devid" and "mod". Index i selects both
      ' the device id and, through the default indexer, the model. The root parameter is reused to
      ' hold the current drive element.
      For i As Integer = 0 To Me.DiskDriveInfo.DiskDriveCount - 1
        root = doc.CreateElement("drive")
        node.AppendChild(root)

        AppendValue(doc, root, "devid", Me.DiskDriveInfo.GetDeviceId(i))
        AppendValue(doc, root, "mod", Me.DiskDriveInfo(i))

      Next

    End Sub

    Private Sub AppendOsInfo(ByVal doc As XmlDocument, ByVal root As XmlElement)
      Dim node As XmlElement = doc.CreateElement("os")
      root.AppendChild(node)
      Dim os As OperatingSystemInfo = Me.OsInfo

      AppendValue(doc, node, "boot", os.BootDevice)
      AppendValue(doc, node, "name", os.Name)
      ' Formatted with DateFormat so ReadOsInfo can parse it back with ParseExact.
      AppendValue(doc, node, "instd", os.InstallDate.ToString(DateFormat))
      AppendValue(doc, node, "regu", os.RegisteredUser)
      AppendValue(doc, node, "sernum", os.SerialNumber)
      AppendValue(doc, node, "sysdir", os.SystemDirectory)

      os = Nothing
    End Sub

    ''' <summary>
    ''' By default the value is set as text and escaped. With asXml it is parsed as markup, and then
    ''' it must be well-formed. Every call in this class uses the default.
    ''' </summary>
    Private Sub AppendValue(ByVal doc As XmlDocument, ByVal parent As XmlElement, ByVal name As String, ByVal value As String, Optional ByVal asXml As Boolean = False)
      Dim child As XmlElement = doc.CreateElement(name)

      If asXml Then
        child.InnerXml = value
      Else
        child.InnerText = value
      End If

      parent.AppendChild(child)
    End Sub

    Private Sub ReadBiosInfo(entry As XmlElement)
      Dim name As String = String.Empty
      Dim caption As String = String.Empty
      Dim serialNumber As String = String.Empty
      Dim biosVersion As String = String.Empty
      Dim majorVersion As String = String.Empty
      Dim minorVersion As String = String.Empty
      Dim version As String = String.Empty

      ' Elements that are absent leave their value as an empty string; only names not in the list
      ' throw.
      For Each item As XmlElement In entry

        Select Case item.NodeType
          Case XmlNodeType.Element
            Dim itemName As String = item.Name

            Select Case itemName

              Case "name"
                name = item.InnerText

              Case "caption"
                caption = item.InnerText

              Case "sernum"
                serialNumber = item.InnerText

              Case "biosver"
                biosVersion = item.InnerText

              Case "biosmaj"
                majorVersion = item.InnerText

              Case "biosmin"
                minorVersion = item.InnerText

              Case "ver"
                version = item.InnerText

              Case Else
                Throw New Exception("Failed to parse BIOS information: unknown element """ & item.Name & """")
            End Select

          Case Else
            Throw New Exception("Failed to parse BIOS information: invalid element type """ & item.NodeType.ToString & """")
        End Select

      Next

      BiosInfo = New BiosInfo(name, caption, serialNumber, biosVersion, majorVersion, minorVersion, version)

    End Sub

    Private Sub ReadDiskDriveInfo(entry As XmlElement)

      Dim models As ArrayList = New ArrayList()
      Dim deviceIds As ArrayList = New ArrayList()

      For Each item As XmlElement In entry

        Select Case item.NodeType
          Case XmlNodeType.Element
            Dim itemName As String = item.Name

            Select Case itemName

              Case "drive"
                ' GetElementsByTagName searches all descendants of the drive, so exactly one devid
                ' element is required; zero or several throw.
                Dim nodes As XmlNodeList = item.GetElementsByTagName("devid")

                If nodes.Count = 1 Then
                  deviceIds.Add(nodes.Item(0).InnerText)
                Else
                  Throw New Exception("Failed to parse Disk Drive information: no device ID")
                End If

                nodes = item.GetElementsByTagName("mod")

                If nodes.Count = 1 Then
                  models.Add(nodes.Item(0).InnerText)
                Else
                  Throw New Exception("Failed to parse Disk Drive information: no model")
                End If

              Case Else
                Throw New Exception("Failed to parse Disk Drives information: unknown element """ & item.Name & """")
            End Select
          Case Else
            Throw New Exception("Failed to parse Disk Drives information: invalid element type """ & item.NodeType.ToString & """")
        End Select
      Next

      ' Each drive adds one id and one model or throws, so both lists stay aligned by index.
      DiskDriveInfo = New DiskDriveInfo(models, deviceIds)
    End Sub

    Private Sub ReadOsInfo(entry As XmlElement)
      Dim bootDevice As String = String.Empty
      Dim name As String = String.Empty
      ' Stays DateTime.MinValue when no "instd" element is present.
      Dim installDate As DateTime
      Dim registeredUser As String = String.Empty
      Dim serialNumber As String = String.Empty
      Dim systemDirectory As String = String.Empty

      For Each item As XmlElement In entry

        Select Case item.NodeType
          Case XmlNodeType.Element
            Dim itemName As String = item.Name

            Select Case itemName

              Case "boot"
                bootDevice = item.InnerText

              Case "name"
                name = item.InnerText

              Case "instd"
                ' A Nothing format provider means the current culture is used with the fixed
                ' pattern.
                installDate = DateTime.ParseExact(item.InnerText, DateFormat, Nothing)

              Case "regu"
                registeredUser = item.InnerText

              Case "sernum"
                serialNumber = item.InnerText

              Case "sysdir"
                systemDirectory = item.InnerText

              Case Else
                Throw New Exception("Failed to parse OS information: unknown element """ & item.Name & """")
            End Select

          Case Else
            Throw New Exception("Failed to parse OS information: invalid element type """ & item.NodeType.ToString & """")
        End Select

      Next

      OsInfo = New OperatingSystemInfo(bootDevice, name, installDate, registeredUser, serialNumber, systemDirectory)
    End Sub
  End Class
End Namespace
