' Wraps the Russian Post API client for the creditor-claims mail module. It builds API and user
' tokens from the current manager's stored credentials, checks authorization and licensing, and
' sends outgoing-mail rows for address and name cleaning. It also maps API status codes to Russian
' labels and prepares registry folders and file names. Each token read loads the manager record
' again, so token checks always see the values currently stored in the database. ApplyTokens must
' run before RussianPostAPI calls that need credentials, and both EnsureAuthorized and
' ShipmentCreator's shared constructor call it.
Imports GALRIRIX.GARTARO.WorkContext
Imports GALRIRIX.GARTARO.Analytics.RussianPost
Imports GALRIRIX.GARTARO.Analytics.RussianPost.Models

Namespace CreditorClaims
Public Class RussianPostService
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RussianPostService))

#Region "Properties"

    ''' <summary>
    ''' Not cached: each read runs a fresh manager lookup and decryption through GetApiToken.
    ''' </summary>
    Private Shared ReadOnly Property ApiToken() As String
        Get
            Return GetApiToken()
        End Get
    End Property

    ''' <summary>
    ''' Not cached: each read rebuilds the Base64 credential from the database through GetUserToken.
    ''' </summary>
    Private Shared ReadOnly Property UserToken() As String
        Get
            Return GetUserToken()
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Pushes the current stored credentials into RussianPostAPI; values saved later are not picked
    ''' up until this runs again.
    ''' </summary>
    Public Shared Sub ApplyTokens()
        RussianPostAPI.SetTokens(ApiToken, UserToken)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the manager row is missing or has no stored token; otherwise
    ''' returns the stored token, trimmed and then decrypted.
    ''' </summary>
    Private Shared Function GetApiToken() As String
        Dim token As String = String.Empty
        Dim manager As GALRIRIX.GARTARO.Data.ManagerDS = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetById(GartaroState.Manager_ID)
        If manager.Manager.Count > 0 AndAlso manager.Manager(0).russian_post_token <> String.Empty Then
            token = GALRIRIX.GARTARO.Common.Util.DecriptString(manager.Manager(0).russian_post_token.Trim())
        End If

        Return token
    End Function

    ''' <summary>
    ''' Builds a Basic-style credential by Base64-encoding UTF-8 "login:password", with the password
    ''' decrypted first. For example, login "user" and password "pw" encode "user:pw". If the row is
    ''' missing or either field is empty, it returns an empty string.
    ''' </summary>
    Private Shared Function GetUserToken() As String
        Dim token As String = String.Empty
        Dim manager As GALRIRIX.GARTARO.Data.ManagerDS = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetById(GartaroState.Manager_ID)
        If manager.Manager.Count > 0 AndAlso manager.Manager(0).russian_post_login <> String.Empty AndAlso
            manager.Manager(0).russian_post_password <> String.Empty Then
            token = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(manager.Manager(0).russian_post_login.Trim() + ":" +
                GALRIRIX.GARTARO.Common.Util.DecriptString(manager.Manager(0).russian_post_password.Trim())))
        End If

        Return token
    End Function

    ''' <summary>
    ''' Both properties are read here, so a single call does two database lookups.
    ''' </summary>
    Public Shared Function HasTokens() As Boolean
        If UserToken = String.Empty OrElse ApiToken = String.Empty Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' If any of the three credential fields is empty, the user is asked to fill them in, and
    ''' tokens are applied only after the edit form returns OK. The result is then recomputed from
    ''' the database, so declining the prompt or cancelling the form returns False. A missing
    ''' manager row also gives False, because both tokens come back empty.
    ''' </summary>
    Public Shared Function EnsureAuthorized(owner As System.Windows.Forms.IWin32Window) As Boolean
        Dim manager As GALRIRIX.GARTARO.Data.ManagerDS = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetById(GartaroState.Manager_ID)
        If manager.Manager.Count > 0 Then
            If manager.Manager(0).russian_post_password = String.Empty OrElse
                manager.Manager(0).russian_post_login = String.Empty OrElse
                manager.Manager(0).russian_post_token = String.Empty Then
                If GALRIRIX.GARTARO.Common.Alert.YesNo(owner, "Для работы с Почтой России необходимо заполнить данные для авторизации. " & vbNewLine & vbNewLine &
                                       "Заполнить данные?") Then
                    If New ManagerEditForm(GartaroState.Manager_ID, False).ShowInsuranceTab() = DialogResult.OK Then
                        ApplyTokens()
                    End If
                End If
            Else
                ApplyTokens()
            End If
        End If
        ' This check is independent of the branch above, so it reports the state after any edit
        ' the user made.
        If UserToken = String.Empty OrElse ApiToken = String.Empty Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' A positive debtors_count on an activated license blocks the feature before edition is
    ''' considered. Otherwise the registration status must be IsSupported and the edition must not
    ''' be "Lite".
    ''' </summary>
    Public Shared Function IsLicensed() As Boolean
        If LicenseService.IsActivated AndAlso LicenseService.License IsNot Nothing AndAlso LicenseService.License.debtors_count > 0 Then
            'debt
            Return False
        ElseIf GartaroState.GetStatusRegistred = StatusRegistred.IsSupported And GartaroState.ProductEdition <> "Lite" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsOnlineBalanceEnabled() As Boolean
        Return RussianPostAPI.OnlineBalanceEnabled
    End Function

    ''' <summary>
    ''' Serializes one request per row, keyed by mail_id, and returns the service's cleaned
    ''' addresses. Any failure is logged with its message and rethrown as a generic exception, so
    ''' callers lose the original exception type.
    ''' </summary>
    Public Shared Function CleanAddresses(mailOutRows As List(Of GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow)) As List(Of CleanAddressResponse)
        Dim cleanAddressList As List(Of CleanAddressResponse) = New List(Of CleanAddressResponse)
        Try
            Dim addresses As String = Models.JsonFunctions.WriteToString(BuildCleanAddressRequests(mailOutRows))
            Dim api As RussianPostAPI = New RussianPostAPI
            cleanAddressList = api.CleanAddress(addresses)
        Catch ex As Exception
            log.ErrorFormat("Ошибка проверки адрес: {0}", ex.Message)
            Throw New Exception("Ошибка проверки адрес")
        End Try

        Return cleanAddressList
    End Function

    ''' <summary>
    ''' Translates an address-type code from the cleaning service into a Russian label; unknown
    ''' codes come back unchanged.
    ''' </summary>
    Public Shared Function DescribeAddressType(value As String) As String
        Dim re As String
        Dim str As String = value

        Select Case str
            Case "GOOD"
                re = "Пригоден для почтовой рассылки"
            Case "ON_DEMAND"
                re = "До востребования"
            Case "POSTAL_BOX"
                re = "Абонентский ящик"
            Case "UNDEF_01"
                re = "Не определен регион"
            Case "UNDEF_02"
                re = "Не определен город или населенный пункт"
            Case "UNDEF_03"
                re = "Не определена улица"
            Case "UNDEF_04"
                re = "Не определен номер дома"
            Case "UNDEF_05"
                re = "Не определена квартира/офис"
            Case "UNDEF_06"
                re = "Не определен"
            Case "UNDEF_07"
                re = "Иностранный адрес"
            Case Else
                re = value
        End Select
        Return re
    End Function

    ''' <summary>
    ''' Translates a validation-result code into a Russian label; unknown codes are returned as
    ''' given.
    ''' </summary>
    Public Shared Function DescribeValidationResult(value As String) As String
        Dim re As String
        Dim str As String = value

        Select Case str
            Case "CONFIRMED_MANUALLY"
                re = "Подтверждено контролером"
            Case "VALIDATED"
                re = "Уверенное распознавание"
            Case "OVERRIDDEN"
                re = "Распознан: адрес был перезаписан в справочнике"
            Case "NOT_VALIDATED_HAS_UNPARSED_PARTS"
                re = "На проверку, неразобранные части"
            Case "NOT_VALIDATED_HAS_ASSUMPTION"
                re = "На проверку, предположение"
            Case "NOT_VALIDATED_HAS_NO_MAIN_POINTS"
                re = "На проверку, нет основных частей"
            Case "NOT_VALIDATED_HAS_NUMBER_STREET_ASSUMPTION"
                re = "На проверку, предположение по улице"
            Case "NOT_VALIDATED_HAS_NO_KLADR_RECORD"
                re = "На проверку, нет в КЛАДР"
            Case "NOT_VALIDATED_HOUSE_WITHOUT_STREET_OR_NP"
                re = "На проверку, нет улицы или населенного пункта"
            Case "NOT_VALIDATED_HOUSE_EXTENSION_WITHOUT_HOUSE"
                re = "На проверку, нет дома"
            Case "NOT_VALIDATED_HAS_AMBI"
                re = "На проверку, неоднозначность"
            Case "NOT_VALIDATED_EXCEDED_HOUSE_NUMBER"
                re = "На проверку, большой номер дома"
            Case "NOT_VALIDATED_INCORRECT_HOUSE"
                re = "На проверку, некорректный дом"
            Case "NOT_VALIDATED_INCORRECT_HOUSE_EXTENSION"
                re = "На проверку, некорректное расширение дома"
            Case "NOT_VALIDATED_FOREIGN"
                re = "Иностранный адрес"
            Case "NOT_VALIDATED_DICTIONARY"
                re = "На проверку, не по справочнику"
            Case Else
                re = value
        End Select

        Return re
    End Function

    ''' <summary>
    ''' Unlike CleanAddresses, this has no try block, so serialization or API exceptions reach the
    ''' caller unchanged.
    ''' </summary>
    Public Shared Function CleanSenderNames(mailOut As GALRIRIX.GARTARO.Data.MailOutDS) As List(Of CleanSenderNameResponse)

        Dim senderNames As String = Models.JsonFunctions.WriteToString(BuildCleanSenderNameRequests(mailOut))
        Dim api As RussianPostAPI = New RussianPostAPI
        Return api.CleanSenderName(senderNames)
    End Function

    ''' <summary>
    ''' The request id is mail_id as a string, which is what ShipmentCreator later uses to match
    ''' each cleaned address back to its row.
    ''' </summary>
    Private Shared Function BuildCleanAddressRequests(mailOutRows As List(Of GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow)) As List(Of CleanAddressRequest)
        Dim m_addresCleanReqList As List(Of CleanAddressRequest) = New List(Of CleanAddressRequest)
        For Each action As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In mailOutRows
            Dim r_sender_address As String = action.sender_address
            'Trim all supporting elements from comment
            If Not action.IscommentNull AndAlso Not String.IsNullOrEmpty(action.comment) Then
                ' Every space-separated word of the comment is removed from the address wherever
                ' it appears, including inside other words. For example, the comment "att" turns
                ' "Main st 1, att" into "Main st 1, ".
                For Each cmt As String In action.comment.Split(" "c)
                    If cmt <> String.Empty Then
                        r_sender_address = r_sender_address.Replace(cmt, "")
                    End If
                Next

                ' Removes the " ," fragment that can be left where a removed word stood before a
                ' comma.
                r_sender_address = r_sender_address.Replace(" ,", "")
            End If
            m_addresCleanReqList.Add(New CleanAddressRequest(action.mail_id.ToString, r_sender_address))
        Next
        Return m_addresCleanReqList
    End Function

    Private Shared Function BuildCleanSenderNameRequests(mailOut As GALRIRIX.GARTARO.Data.MailOutDS) As List(Of CleanSenderNameRequest)
        Dim m_senderNameCleanReqList As List(Of CleanSenderNameRequest) = New List(Of CleanSenderNameRequest)

        For Each action As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In mailOut.MailOut
            m_senderNameCleanReqList.Add(New CleanSenderNameRequest(action.mail_id.ToString, action.sender))
        Next
        Return m_senderNameCleanReqList
    End Function

    ''' <summary>
    ''' Ensures two nested subfolders exist under the procedure's storage folder, creating each
    ''' level if needed, and returns the inner path.
    ''' </summary>
    Public Shared Function GetRegistryFolder(procedureId As System.Guid) As String
        Dim folderPath As String = GALRIRIX.GARTARO.Data.BO.FileStorageBO.GetProcedureFolderPath(procedureId)
        folderPath = IO.Path.Combine(folderPath, "Корреспонденция")
        If Not IO.Directory.Exists(folderPath) Then
            IO.Directory.CreateDirectory(folderPath)
        End If
        folderPath = IO.Path.Combine(folderPath, "Реестры")
        If Not IO.Directory.Exists(folderPath) Then
            IO.Directory.CreateDirectory(folderPath)
        End If

        Return folderPath
    End Function

    ''' <summary>
    ''' Maps internal envelope codes to the API's format names. "DL" becomes "110x220", A6 and A7
    ''' gain a "_STICKER" suffix, and unknown codes give an empty string.
    ''' </summary>
    Public Shared Function GetEnvelopeFormat(value As String) As String
        Dim re As String
        Dim str As String = value

        Select Case str
            Case "C4"
                re = "C4"
            Case "C5"
                re = "C5"
            Case "C6"
                re = "C6"
            Case "DL"
                re = "110x220"
            Case "A6"
                re = "A6_STICKER"
            Case "A7"
                re = "A7_STICKER"
            Case Else
                re = String.Empty
        End Select

        Return re
    End Function

    ''' <summary>
    ''' Extracts every entry because no file filter is passed. On failure it logs the error and
    ''' returns False instead of throwing.
    ''' </summary>
    Public Shared Function ExtractArchive(zipFileName As String, targetFolder As String) As Boolean
        Try
            Dim fast As ICSharpCode.SharpZipLib.Zip.FastZip = New ICSharpCode.SharpZipLib.Zip.FastZip()
            fast.ExtractZip(zipFileName, targetFolder, Nothing)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при распаковке файла {0}", ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the rows contain both zero and non-zero declared amounts. For
    ''' example, amounts {0, 150} give True, while {0, 0}, {150, 200} or an empty list give False.
    ''' </summary>
    Public Shared Function HasMixedDeclaredValues(rows As Collections.IList) As Boolean
        Dim validAmount As Boolean
        Dim nonValidAmount As Boolean

        If rows.Count > 0 Then
            For Each row As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In rows
                If Convert.ToDouble(row.declared_amount) = 0D Then
                    nonValidAmount = True
                Else
                    validAmount = True
                End If
            Next
        End If

        If validAmount = nonValidAmount Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Takes the first space-separated token and drops its first character, so "#12 from" yields
    ''' "12". Any exception, such as a token that is too short, is logged and an empty string is
    ''' returned.
    ''' </summary>
    Public Shared Function ExtractBatchName(value As String) As String
        Dim batchName As String = String.Empty
        Try
            If Not value = String.Empty Then
                batchName = value.Split(" "c)(0).Substring(1)
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при получении имени партии, {0}", ex.Message)
        End Try

        Return batchName
    End Function

    ''' <summary>
    ''' Every dot in the combined name becomes a dash, including dots in a send date such as
    ''' "dd.MM.yyyy" and any dots in the number or batch name.
    ''' </summary>
    Public Shared Function BuildRegistryFileName(mailNumber As String, batchName As String, sendDate As String) As String
        Return $"Реестр_Исх_{mailNumber}_партия_{batchName}_{sendDate}".Replace(".", "-")
    End Function

    ''' <summary>
    ''' Returns one line per row whose sender exceeds 147 characters; an empty string means no row
    ''' failed the check.
    ''' </summary>
    Public Shared Function GetSenderNameErrors(mailOutRows As List(Of GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow)) As String
        Dim re As New Text.StringBuilder()

        For Each action As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow In mailOutRows
            Dim fullName As String = action.sender
            If fullName.Length > 147 Then
                re.AppendLine(String.Format("Исходящее №{0}. Имя получателя не может превышать 147 символов.", action.mail_number))
            End If
        Next

        Return re.ToString
    End Function


End Class
End Namespace
