' Handles license data in three directions. It builds an encrypted request describing the product,
' the machine and a list of managers. It reads an encrypted license response into a chain of
' LicenseResponse objects. It checks a stored hash block against the current product, machine and
' manager. All symmetric work uses TripleDES in CBC mode with key and IV strings taken from the
' shared properties and turned into bytes with UTF-8, while local storage goes through Encrypt and
' Decrypt, which branch on WinVersion.GetWindowsVersion.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Class LicenseManager
    Protected Shared ReadOnly Property CustomerKey() As String
        Get
            Return "<CUSTOMER_KEY>"
        End Get
    End Property

    Protected Shared ReadOnly Property CustomerIV() As String
        Get
            Return "<CUSTOMER_IV>"
        End Get
    End Property

    Protected Friend Shared ReadOnly Property DeveloperKey() As String
        Get
            Return "<DEVELOPER_KEY>"
        End Get
    End Property

    Private Shared ReadOnly Property DeveloperKeyTrial() As String
        Get
            Return "<DEVELOPER_KEY_TRIAL>"
        End Get
    End Property

    Private Shared ReadOnly Property DeveloperIV() As String
        Get
            Return "<DEVELOPER_IV>"
        End Get
    End Property

    Private Shared ReadOnly Property AdditionalEntropy() As String
        Get
            Return "<ADDITIONAL_ENTROPY>"
        End Get
    End Property

    Private Shared ReadOnly Property EntropyKey() As String
        Get
            Return "<ENTROPY_KEY>"
        End Get
    End Property

    Private Shared ReadOnly Property EntropyIV() As String
        Get
            Return "<ENTROPY_IV>"
        End Get
    End Property

    ''' <summary>
    ''' Request building always hashes system info at this level, whereas ValidateLicenseWithKey
    ''' uses the level its caller passes.
    ''' </summary>
    Private Shared ReadOnly Property MachineInfoLevel() As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' Written as the v element of every request.
    ''' </summary>
    Private Shared ReadOnly Property RequestVersion() As Integer
        Get
            Return 10
        End Get
    End Property

    ''' <summary>
    ''' StreamEncryptor.Encrypt runs its input through a TripleDES decryptor. This therefore turns
    ''' Base64 ciphertext into UTF-8 plaintext, using DeveloperIV and the given key text, whose
    ''' UTF-8 bytes must form a valid TripleDES key length.
    ''' </summary>
    Public Shared Function DecryptWithKey(ByVal data As String, ByVal keyText As String) As String
        Dim encryptor As New StreamEncryptor(CipherAlgorithm.TripleDes)
        encryptor.IV = System.Text.Encoding.UTF8.GetBytes(DeveloperIV)
        Return System.Text.Encoding.UTF8.GetString(encryptor.Encrypt(System.Convert.FromBase64String(data), System.Text.Encoding.UTF8.GetBytes(keyText)))
    End Function

    ''' <summary>
    ''' Reverses Encrypt with the same version test. Windows versions 6 through 10 inclusive use
    ''' LegacyCipher with the machine store and AdditionalEntropy. Other versions decrypt with
    ''' TripleDES using EntropyKey and EntropyIV through StreamEncryptor.
    ''' </summary>
    Public Shared Function Decrypt(ByVal data As String) As String
        Dim str As String
        Dim windowsVersion As Integer = WinVersion.GetWindowsVersion()
        ' For example, a version of 6 or 10 takes the LegacyCipher branch, while 5 or 11 takes the
        ' TripleDES branch.
        If (windowsVersion >= 6 AndAlso windowsVersion <= 10) Then
            str = System.Text.Encoding.UTF8.GetString((New LegacyCipher(LegacyCipher.Store.USE_MACHINE_STORE)).Decrypt(System.Convert.FromBase64String(data), System.Text.Encoding.UTF8.GetBytes(AdditionalEntropy)))
        Else
            Dim encryptor As New StreamEncryptor(CipherAlgorithm.TripleDes)
            encryptor.IV = System.Text.Encoding.UTF8.GetBytes(EntropyIV)
            str = System.Text.Encoding.UTF8.GetString(encryptor.Encrypt(System.Convert.FromBase64String(data), System.Text.Encoding.UTF8.GetBytes(EntropyKey)))
        End If
        Return str
    End Function

    Public Shared Function Encrypt(ByVal text As String) As String
        Dim str As String
        Dim windowsVersion As Integer = WinVersion.GetWindowsVersion()
        If (windowsVersion >= 6 AndAlso windowsVersion <= 10) Then
            str = System.Convert.ToBase64String(New LegacyCipher(LegacyCipher.Store.USE_MACHINE_STORE).Encrypt(System.Text.Encoding.UTF8.GetBytes(text), System.Text.Encoding.ASCII.GetBytes(AdditionalEntropy)))
        Else
            ' The DataEncryptor is given both key and IV, so nothing is generated and the same
            ' text always produces the same Base64 output.
            str = System.Convert.ToBase64String((New DataEncryptor(CipherAlgorithm.TripleDes) With {.IV = System.Text.Encoding.UTF8.GetBytes(EntropyIV)}).Encrypt(System.Text.Encoding.UTF8.GetBytes(text), System.Text.Encoding.UTF8.GetBytes(EntropyKey)))
        End If
        Return str
    End Function

    ''' <summary>
    ''' Wraps the single manager in a list so the request still carries an m element, with cnt="1".
    ''' </summary>
    Public Shared Function BuildRequest(ByVal manager As ManagerRecord) As String
        Return BuildRequestXml(New System.Collections.ArrayList() From {manager})
    End Function

    ''' <summary>
    ''' Writes c-pkg containing v, the full product version with "P" appended, the product name, the
    ''' raw system info inside ci, and then m with a cnt attribute and one mi per manager. The
    ''' finished XML text is UTF-8 encoded, encrypted with CustomerKey and CustomerIV, and returned
    ''' as Base64.
    ''' </summary>
    Public Shared Function BuildRequestXml(ByVal managers As System.Collections.ArrayList) As String
        Dim textWriter As New System.IO.StringWriter()
        Dim xmlTextWriter As New System.Xml.XmlTextWriter(textWriter)
        xmlTextWriter.WriteStartElement("c-pkg")
        xmlTextWriter.WriteElementString("v", RequestVersion.ToString())
        xmlTextWriter.WriteElementString("bv", Settings.Instance.PRODUCT_VERSION_FULL & "P")
        xmlTextWriter.WriteElementString("pc", LicenseService.ProductName())
        xmlTextWriter.WriteStartElement("ci")
        ' WriteRaw inserts the system-info text unescaped, so it must already be well-formed XML
        ' content or the request breaks.
        xmlTextWriter.WriteRaw(LicenseService.CreateSystemInfo(MachineInfoLevel).ToString())
        xmlTextWriter.WriteEndElement()
        xmlTextWriter.WriteStartElement("m")
        xmlTextWriter.WriteAttributeString("cnt", CStr(managers.Count))
        ' The typed loop variable converts each ArrayList item to ManagerRecord, so an item of any
        ' other type throws InvalidCastException.
        For Each manager As ManagerRecord In managers
            xmlTextWriter.WriteElementString("mi", manager.ToString())
        Next
        xmlTextWriter.WriteEndElement()
        xmlTextWriter.WriteEndElement()
        ' Closing the writer finishes the open XML before the StringWriter text is read below.
        xmlTextWriter.Close()
        Return System.Convert.ToBase64String((New DataEncryptor(CipherAlgorithm.TripleDes) With {.IV = System.Text.Encoding.UTF8.GetBytes(CustomerIV)}).Encrypt(System.Text.Encoding.UTF8.GetBytes(textWriter.ToString()), System.Text.Encoding.UTF8.GetBytes(CustomerKey)))
    End Function

    ''' <summary>
    ''' Any exception from the trial-key attempt triggers a second attempt with DeveloperKey,
    ''' whether it comes from a wrong key, bad padding or malformed XML. An exception from the
    ''' second attempt propagates to the caller.
    ''' </summary>
    Public Shared Function ParseLicense(ByVal data As String) As LicenseResponse
        Dim response As LicenseResponse
        Try
            response = ParseLicenseWithKey(data, DeveloperKeyTrial)
        Catch exception As System.Exception
            response = ParseLicenseWithKey(data, DeveloperKey)
        End Try
        Return response
    End Function

    ''' <summary>
    ''' Decrypts data with the given key, then reads a d-pkg element whose v value becomes
    ''' SlotNumber and selects the layout. A v of 2 means one manager's fields sit directly under
    ''' d-pkg. A v of 3 or more followed by an ms element means cnt managers, each in its own m
    ''' element, chained through NextResponse starting from the returned object. Any other case
    ''' reads only v.
    ''' </summary>
    Public Shared Function ParseLicenseWithKey(ByVal data As String, ByVal keyText As String) As LicenseResponse
        Dim response As New LicenseResponse()
        Dim current As LicenseResponse
        current = Nothing
        ' The reader parses the decrypted string as an XML fragment in element context, not as a
        ' full document.
        Dim xmlTextReader As New System.Xml.XmlTextReader(DecryptWithKey(data, keyText), System.Xml.XmlNodeType.Element, Nothing)
        xmlTextReader.ReadStartElement("d-pkg")
        Dim versionMajor As Integer = CInt(xmlTextReader.ReadElementString("v"))
        response.SlotNumber = versionMajor
        If (response.SlotNumber = 2) Then
            response.RegistrarName = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(xmlTextReader.ReadElementString("n")))
            ' The h value is not kept as read but passed through the local Encrypt.
            ' ValidateLicenseWithKey expects exactly that form, because it calls Decrypt before
            ' DecryptWithKey.
            response.DeveloperPackage = Encrypt(xmlTextReader.ReadElementString("h"))
            xmlTextReader.ReadStartElement("p")
            response.InitDate = System.Xml.XmlConvert.ToDateTime(xmlTextReader.ReadElementString("i_d"), System.Xml.XmlDateTimeSerializationMode.Local)
            response.KeyDate = System.Xml.XmlConvert.ToDateTime(xmlTextReader.ReadElementString("k_d"), System.Xml.XmlDateTimeSerializationMode.Local)
            xmlTextReader.ReadEndElement()
        ElseIf (response.SlotNumber >= 3 AndAlso xmlTextReader.Name = "ms") Then
            ' cnt is read from the ms attribute, and a missing or non-numeric value makes CInt
            ' throw. MoveToElement returns to ms so ReadStartElement can consume it. A cnt of 0
            ' skips the loop and leaves the response with only SlotNumber set.
            xmlTextReader.MoveToAttribute("cnt")
            xmlTextReader.ReadAttributeValue()
            Dim count As Integer = CInt(xmlTextReader.Value)
            xmlTextReader.MoveToElement()
            xmlTextReader.ReadStartElement("ms")
            Dim isFirst As Boolean = True
            ' For example, cnt="3" yields the returned response, then a second and a third object
            ' linked through NextResponse, all carrying the same SlotNumber.
            While count > 0
                If (isFirst) Then
                    current = response
                    isFirst = False
                Else
                    current.NextResponse = New LicenseResponse()
                    current = current.NextResponse
                End If

                current.SlotNumber = versionMajor
                xmlTextReader.ReadStartElement("m")
                current.RegistrarName = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(xmlTextReader.ReadElementString("n")))
                current.DeveloperPackage = Encrypt(xmlTextReader.ReadElementString("h"))
                xmlTextReader.ReadStartElement("p")
                current.InitDate = System.Xml.XmlConvert.ToDateTime(xmlTextReader.ReadElementString("i_d"), System.Xml.XmlDateTimeSerializationMode.Local)
                current.KeyDate = System.Xml.XmlConvert.ToDateTime(xmlTextReader.ReadElementString("k_d"), System.Xml.XmlDateTimeSerializationMode.Local)
                ' s_d, m_d, t_c and c_n are read in that order, and a failing read is caught.
                ' SupportKeyDate then falls back to LicenseInfo.EmptyDate, while the other three
                ' keep whatever LicenseResponse initialises them to.
                Try
                    current.SupportKeyDate = System.Xml.XmlConvert.ToDateTime(xmlTextReader.ReadElementString("s_d"), System.Xml.XmlDateTimeSerializationMode.Local)
                Catch exception As System.Exception
                    current.SupportKeyDate = LicenseInfo.EmptyDate
                End Try
                Try
                    current.MaxDeptors = System.Xml.XmlConvert.ToInt32(xmlTextReader.ReadElementString("m_d"))
                Catch exception1 As System.Exception

                End Try
                Try
                    current.TerminalCount = System.Xml.XmlConvert.ToInt32(xmlTextReader.ReadElementString("t_c"))
                Catch exception2 As System.Exception

                End Try
                Try
                    current.ContractNumber = xmlTextReader.ReadElementString("c_n")
                Catch exception3 As System.Exception

                End Try
                ' The first ReadEndElement closes p and the second closes m.
                xmlTextReader.ReadEndElement()
                xmlTextReader.ReadEndElement()
                ' Maps v values 4 to 8 onto LevelCode 5, 6, 8, 9 and 10. For example, v = 6 gives
                ' every manager LevelCode 8, while v = 3 or v above 8 leaves LevelCode untouched.
                If (response.SlotNumber = 4) Then
                    current.LevelCode = 5
                End If
                If (response.SlotNumber = 5) Then
                    current.LevelCode = 6
                End If
                If (response.SlotNumber = 6) Then
                    current.LevelCode = 8
                End If
                If (response.SlotNumber = 7) Then
                    current.LevelCode = 9
                End If
                If (response.SlotNumber = 8) Then
                    current.LevelCode = 10
                End If
                count -= 1
            End While
            xmlTextReader.ReadEndElement()
        End If
        ' Closes d-pkg, so trailing content other than its end tag makes this throw.
        xmlTextReader.ReadEndElement()
        xmlTextReader.Close()
        Return response
    End Function

    ''' <summary>
    ''' Same fallback as ParseLicense: the trial key first, then DeveloperKey if anything throws.
    ''' </summary>
    Public Shared Sub ValidateLicense(ByVal text As String, ByVal manager As ManagerRecord, ByVal level As Integer)
        Try
            ValidateLicenseWithKey(DeveloperKeyTrial, text, manager, level)
        Catch exception As System.Exception
            ValidateLicenseWithKey(DeveloperKey, text, manager, level)
        End Try
    End Sub

    ''' <summary>
    ''' text is first decrypted locally by Decrypt, which undoes the Encrypt applied to
    ''' DeveloperPackage, and then with the developer key, giving an h element holding three Base64
    ''' hashes. These are compared in order with freshly computed values: MD5 of the product name,
    ''' SHA-1 of system info at the given level, and SHA-512 of manager.RegistrarName. The first
    ''' mismatch throws with both values, and success returns normally. The reader is closed in
    ''' Finally even when a check throws.
    ''' </summary>
    Public Shared Sub ValidateLicenseWithKey(ByVal keyText As String, ByVal text As String, ByVal manager As ManagerRecord, ByVal level As Integer)
        Dim xmlTextReader As New System.Xml.XmlTextReader(DecryptWithKey(Decrypt(text), keyText), System.Xml.XmlNodeType.Element, Nothing)
        Try
            xmlTextReader.ReadStartElement("h")
            Dim str As String = xmlTextReader.ReadElementString("pc")
            Dim str1 As String = System.Convert.ToBase64String((New System.Security.Cryptography.MD5CryptoServiceProvider()).ComputeHash(System.Text.Encoding.UTF8.GetBytes(LicenseService.ProductName())))
            If (str <> str1) Then
                Throw New System.Exception("Ошибка при проверке лицензии: код 0x800100" & System.Environment.NewLine & str & System.Environment.NewLine & str1)
            End If
            Dim str2 As String = xmlTextReader.ReadElementString("ci")
            Dim str3 As String = System.Convert.ToBase64String((New System.Security.Cryptography.SHA1CryptoServiceProvider()).ComputeHash(System.Text.Encoding.UTF8.GetBytes(LicenseService.CreateSystemInfo(level).ToString())))
            If (str2 <> str3) Then
                Throw New System.Exception("Ошибка при проверке лицензии: код 0x800101" & System.Environment.NewLine & str2 & System.Environment.NewLine & str3)
            End If
            Dim str4 As String = xmlTextReader.ReadElementString("mi")
            Dim str5 As String = System.Convert.ToBase64String((New System.Security.Cryptography.SHA512Managed()).ComputeHash(System.Text.Encoding.UTF8.GetBytes(manager.RegistrarName)))
            If (str4 <> str5) Then
                Throw New System.Exception("Ошибка при проверке лицензии: код 0x800110" & System.Environment.NewLine & str4 & System.Environment.NewLine & str5)
            End If
            xmlTextReader.ReadEndElement()
        Finally
            xmlTextReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts with DeveloperKey and DeveloperIV, so the output is what DecryptWithKey turns back
    ''' into text when given DeveloperKey.
    ''' </summary>
    Public Shared Function EncryptForDeveloper(ByVal text As String) As String
        Return System.Convert.ToBase64String((New DataEncryptor(CipherAlgorithm.TripleDes) With {.IV = System.Text.Encoding.UTF8.GetBytes(DeveloperIV)}).Encrypt(System.Text.Encoding.UTF8.GetBytes(text), System.Text.Encoding.UTF8.GetBytes(DeveloperKey)))
    End Function
End Class
End Namespace
