' Exposes the form's address operations to the external browser through IExternalCreditor.
' Incoming JSON is deserialized, shown in a modal address dialog or passed to the contact mapper,
' and the result is returned as JSON. The file also declares combinable hide flags with a holder
' that edits them bit by bit. It also has an archive handler that runs on text changes in the
' save-date box.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.WebForms.AddressForm
Imports GALRIRIX.GARTARO.Domain.Address
Imports log4net

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm2
        Inherits Form
        Implements IExternalCreditor

#Region "Impl IExternalCreditor"
        Public Function OpenFactAddressForm(json As String) As String Implements IExternalCreditor.OpenFactAddressForm
            Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
            ' False gives the dialog the location title; the edited address comes back as JSON, or
            ' Nothing if the user cancels.
            Return ShowAddressDialog(address, False)
        End Function

        Public Function OpenPostAddressForm(json As String) As String Implements IExternalCreditor.OpenPostAddressForm
            Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
            Return ShowAddressDialog(address, True)
        End Function

        Public Function ParseProbiliAddress(json As String) As String Implements IExternalCreditor.ParseProbiliAddress
            ' With no target type the JSON is read untyped, so a JSON string literal comes back as
            ' text that CStr can pass to the mapper.
            Dim addressText = JsonConvert.DeserializeObject(json)
            Return JsonConvert.SerializeObject(CreditorContactMapper.ParseAddress(CStr(addressText)))
        End Function
#End Region

        ''' <summary>
        ''' Each member is a distinct power of two, so members can be combined with Or; for example,
        ''' HideMultiplyAddButton Or HidePenaltiesButton is 3.
        ''' </summary>
        <Flags>
        Public Enum FormHideFlags As Integer
            None = 0
            HideMultiplyAddButton = 1
            HidePenaltiesButton = 2
            HideEfrsbMsgLink = 4
        End Enum

        Public Class SettingFlagsHolder
            Public Property FormSettingFlags As FormHideFlags
            Public ReadOnly Property IsEmptySettingFlags As Boolean
                Get
                    Return Me.FormSettingFlags = FormHideFlags.None
                End Get
            End Property

            Public Sub AddFlag(flag As FormHideFlags)
                ' Or only sets bits, so adding a flag that is already present changes nothing.
                Me.FormSettingFlags = Me.FormSettingFlags Or flag
            End Sub

            Public Sub RemoveFlag(flag As FormHideFlags)
                ' And Not clears only the given bits; removing HideMultiplyAddButton from 3 leaves
                ' 2, and removing a flag that is absent leaves the value unchanged.
                Me.FormSettingFlags = Me.FormSettingFlags And Not flag
            End Sub
        End Class

        Private Enum CreditorQueue As Integer
            Queue1 = 0
            Queue2 = 1
            Queue3_1 = 2
            Queue3_2 = 3
            Queue3_3 = 4
            Queue3_4 = 5
            Queue41 = 6
            Queue42 = 7
            Queue43_1 = 8
            Queue43_2 = 9
            Queue43_3 = 10
            Queue43_4 = 11
            Queue44_1 = 12
            Queue44_2 = 13
            Queue44_3 = 14
            Queue44_4 = 15
            Queue50_1 = 16
            Queue50_2 = 17
            Queue50_3 = 18
            Queue50_4 = 19
            Queue10_1 = 20
            Queue10_2 = 21
            Queue10_3 = 22
            Queue10_4 = 23
            Queue12 = 24
            Queue13 = 25
        End Enum

#Region "Таб Примечания"

        Private Sub SanitizeText(sender As Object, e As EventArgs) Handles txtNote.TextChanged, txtClaimDocumentNumber.TextChanged
            StringUtils.ClearControlCharInString(sender.Text)
        End Sub

#End Region

#Region "Создать архив"
        ''' <summary>
        ''' This runs on every text change of the save-date box, not on a click, and it acts only
        ''' while the archive checkbox is ticked.
        ''' </summary>
        Private Sub OnCreateArchClick(sender As Object, e As EventArgs) Handles mtbSaveChangedDate.TextChanged
            If chkCreateArch.Checked Then
                Try
                    CreateArchiveHistoryRecord()
                    UpdateButtonsByClaimValidity()
                Catch excp As Exception
                    ' The exception is logged and not rethrown, so the form stays open and the
                    ' buttons may not reflect the failed record.
                    _classLogger.Error("Error", excp)
                End Try
            End If
        End Sub

#End Region

        Private Function ShowAddressDialog(address As Address, Optional isPostal As Boolean = False) As String
            ' Validation is off, so the dialog accepts whatever address the user enters.
            Dim options As AddressOptions = New AddressOptions() With {.ShowCountrySection = True, .ValidateAddress = False}
            Using addressForm As FormAddress = New FormAddress(address, options)
            If isPostal Then
                addressForm.Text = "Адрес для почтовых уведомлений"
            Else
                addressForm.Text = "Адрес местонахождения"
            End If

            ' Only OK produces JSON; any other result falls through to Nothing, and Using disposes
            ' the dialog on both paths.
            If addressForm.ShowDialog(Me) = DialogResult.OK Then Return JsonConvert.SerializeObject(addressForm.Address)
            End Using
            Return Nothing
        End Function
    End Class
End Namespace
