' Composes sender and recipient data for printed envelopes. Each Create…Envelope function fills
' the recipient side from its own row or text, putting the name into the dative case where it
' applies, and then calls FillEnvelopeAddress to fill the sender side from the manager's record.
' FillEnvelopeAddress gets the sender names from GetEnvelopeName, once per case, and picks one of
' the manager's addresses by kind. JoinAddressParts orders region, area, city and street according
' to the ANewPostAddressForm setting, which also decides where a six-digit index is looked for.
Imports Interop.Probili.ProbiliClient
Imports Interop.Probili.ProbiliClient.Model
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports PrintEnvelope = GALRIRIX.PrintEnvelope

Namespace CreditorClaims
Module EnvelopeBuilder

#Region "Sender"
    ''' <summary>
    ''' Chooses the sender text by the global EnvelopeFrom setting and returns Nothing for an
    ''' unlisted setting. deptorName and deptorSex matter only in the modes that use them. Each
    ''' inflection call passes the negation of the stored sex as its gender argument.
    ''' </summary>
    Public Function GetEnvelopeName(manager_id As Guid, procedure_id As Guid, Optional ByVal _
        deptorName As String = "", Optional deptorSex As Boolean = False, Optional ByVal _
        nameCase As Padezh = Padezh.Родительный) As String
        Dim result As String

        ' Precondition: manager_id must resolve to at least one row, because index 0 is read
        ' directly.
        Dim dtManager As ManagerDS.ManagerRow = ManagerBO.GetById(manager_id).Manager(0)
        ' The two ВнешнееУправление procedure types are the exception case. In them the debtor
        ' name goes through the personal-name inflector rather than the plain-text one.
        Dim _isExceptionProcedure As Boolean = procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление) OrElse procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление_Санация)

        Select Case Settings.Instance.EnvelopeFrom
            Case Settings.EnvelopeFromEnum.Manager
                result = ExclusionWordsName.GetFIOToPadezh(dtManager.lastname & " " & dtManager.firstname & " " & dtManager.middlename, nameCase, Not dtManager.sex)
            Case Settings.EnvelopeFromEnum.Manager_InBrackets
                ' A name containing a straight or angled quotation mark is returned as it is. Only
                ' names without quotes are passed to the personal-name inflector.
                If deptorName.IndexOf(""""c) > -1 OrElse deptorName.IndexOf("«") > -1 OrElse deptorName.IndexOf("»") > -1 Then
                    result = deptorName
                Else
                    result = ExclusionWordsName.GetFIOToPadezh(deptorName, nameCase, Not deptorSex)
                End If
            Case Settings.EnvelopeFromEnum.FullSender_InBrackets
                result = ExclusionWordsName.GetFIOToPadezh(dtManager.lastname & " " & dtManager.firstname & " " & dtManager.middlename, nameCase, Not dtManager.sex) & " (" & deptorName & ")"
            Case Settings.EnvelopeFromEnum.ManagerFIO_Reverse
                ' IIf evaluates both branches, so both inflections run whatever the procedure.
                ' Only the selected result is kept, and the manager's full name follows in
                ' parentheses.
                result = IIf(_isExceptionProcedure, ExclusionWordsName.GetFIOToPadezh(deptorName, nameCase, Not deptorSex), StringUtils.GetTextToPadezh(deptorName, nameCase)).
                     ToString & " (" & dtManager.lastname & " " & dtManager.firstname & " " & dtManager.middlename & ")"
            Case Settings.EnvelopeFromEnum.ProcedureInstr_ManagerFIO
                ' Passing False returns the procedure's full managertitle, which is then put into
                ' nameCase. When the procedure has no title, the fallback is the debtor name plus
                ' the manager name fetched with all flags off.
                Dim pKind As String = GetProcedureShortTitle(procedure_id, False)

                If String.IsNullOrEmpty(pKind) Then
                    result = deptorName & " " & BO.ManagerBO.GetManagerName(manager_id, False, Nothing, False)
                Else
                    result = StringUtils.GetTextToPadezh(pKind, nameCase) & " " & IIf(_isExceptionProcedure, ExclusionWordsName.GetShortFIOToPadezh(deptorName, nameCase, Not deptorSex), deptorName).
                     ToString & " " & ManagerBO.GetManagerName(manager_id, True, Nothing, True)
                End If

            Case Settings.EnvelopeFromEnum.ProcedureInstrFull_ManagerFIO
                ' Passing True yields a fixed abbreviation when a keyword matches. This mode uses
                ' the title without inflection, unlike the previous one.
                Dim pKind As String = GetProcedureShortTitle(procedure_id, True)

                If String.IsNullOrEmpty(pKind) Then
                    result = deptorName & " " & BO.ManagerBO.GetManagerName(manager_id, False, Nothing, False)
                Else
                    result = pKind & " " & IIf(_isExceptionProcedure, ExclusionWordsName.GetShortFIOToPadezh(deptorName, nameCase, Not deptorSex), deptorName).
                         ToString & " " & ManagerBO.GetManagerName(manager_id, True, Nothing, True)
                End If
            Case Settings.EnvelopeFromEnum.ManagerCompanyName
                result = $"АУ СРО {dtManager.shortsro} {ManagerBO.GetManagerName(manager_id, True, Nothing, True)}"
            Case Else
                result = Nothing
        End Select

        Return result
    End Function
    ''' <summary>
    ''' Returns the procedure's managertitle, or an empty string when no procedure row is found.
    ''' With only_actions, the lower-cased title is checked for four keywords in a fixed order, and
    ''' the first match returns its abbreviation. Any other title comes back unchanged. For example,
    ''' a title containing both the first and the second keyword returns the first abbreviation.
    ''' </summary>
    Public Function GetProcedureShortTitle(procedure_id As Guid, Optional only_actions As Boolean = True) As String
        Dim result As String
        result = String.Empty
        Dim proc As ProcedureDS = BO.ProcedureBO.GetById(procedure_id, Nothing)
        If proc.Procedure.Count > 0 Then
            result = proc.Procedure(0).managertitle
            If only_actions Then
                Dim lower As String = result.ToLower()
                If lower.IndexOf("временный") > -1 Then
                    Return "Вр/У"
                ElseIf lower.IndexOf("конкурсный") > -1 Then
                    Return "К/У"
                ElseIf lower.IndexOf("внешний") > -1 Then
                    Return "Вн/У"
                ElseIf lower.IndexOf("финансовый") > -1 Then
                    Return "Ф/У"
                End If
            End If
        End If
        Return result
    End Function

#End Region

#Region "Receiver"
    ''' <summary>
    ''' Fills only the sender fields of data: the three name forms, the index and the address.
    ''' Recipient fields already set by the caller are left untouched.
    ''' </summary>
    Public Sub FillEnvelopeAddress(data As PrintEnvelope.Data, manager_id As Guid, _
        procedure_id As Guid, address_type As AddressKind, Optional ByVal deptorName As String = "", Optional deptorSex As Boolean = False)

        Dim dtManager As ManagerDS.ManagerRow = ManagerBO.GetById(manager_id).Manager(0)

        Dim _isExceptionProcedure As Boolean = procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление) OrElse procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление_Санация)

        ' deptorSex is passed through only for ВнешнееУправление procedures. Otherwise the debtor
        ' name is inflected with False as its sex argument.
        If _isExceptionProcedure Then
            data.FromName = GetEnvelopeName(manager_id, procedure_id, deptorName, deptorSex, Padezh.Родительный)
            ' The genitive field reuses the Родительный result instead of calling GetEnvelopeName
            ' a third time.
            data.FromNameGenitive = data.FromName
            data.FromNameDative = GetEnvelopeName(manager_id, procedure_id, deptorName, deptorSex, Padezh.Дательный)
        Else
            data.FromName = GetEnvelopeName(manager_id, procedure_id, deptorName, False, Padezh.Родительный)
            data.FromNameGenitive = data.FromName
            data.FromNameDative = GetEnvelopeName(manager_id, procedure_id, deptorName, False, Padezh.Дательный)
        End If

        Dim fromAddr As String = String.Empty
        Dim fromIndex As String = String.Empty

        Dim target As AddressKind = address_type
        ' DefaultAddress resolves to ReporterAddress when the correspondence JSON passes
        ' HasCorrespAddressModel, and to LegalAddress otherwise.
        If address_type = AddressKind.DefaultAddress Then
            target = IIf(HasCorrespAddressModel(dtManager), AddressKind.ReporterAddress, AddressKind.LegalAddress)
        End If

        ' A target kind not listed below leaves both address and index empty.
        Select Case target
            Case AddressKind.LegalAddress
                fromAddr = JoinAddressParts(dtManager.a_region, String.Empty, dtManager.a_city, dtManager.a_address)
                fromIndex = dtManager.a_index
            Case AddressKind.HomeAddress
                fromAddr = JoinAddressParts(dtManager.h_region, String.Empty, dtManager.h_city, dtManager.h_address)
                fromIndex = dtManager.h_index
            Case AddressKind.ReporterAddress
                ' Even when ReporterAddress is requested explicitly, the structured JSON is used
                ' only if HasCorrespAddressModel accepts it. Otherwise the plain c_address text is
                ' used.
                If HasCorrespAddressModel(dtManager) Then
                    Dim _addressModel As New GALRIRIX.GARTARO.Model.Base.AddressModel(dtManager.corresp_address_json)
                    fromAddr = JoinAddressParts(_addressModel.субъект.text, _addressModel.район.text, _addressModel.город.text, _addressModel.GetAAddress())
                    fromIndex = _addressModel.индекс
                Else
                    fromAddr = dtManager.c_address.Trim()

                    ' ProbiliAddressRequest decides whether the plain text needs rewriting for the
                    ' selected address form. If the service gives back an empty envelope address,
                    ' the original text is kept.
                    Dim _needRequest As Boolean = ProbiliAddressRequest.CheckNeedRequest(fromAddr, Settings.Instance.ANewPostAddressForm)
                    If _needRequest Then
                        Dim _probiliRequest As ProbiliAddressRequest = New ProbiliAddressRequest(Settings.Instance.ALinkAnalytics, LicenseService.License.license_id, Nothing)
                        Dim _probiliAddress As ProbiliAddress = _probiliRequest.RequestAddressModel(fromAddr)
                        Dim _fromAddress As String = _probiliRequest.GetInverseAddressForEnvelope(_probiliAddress)
                        If Not String.IsNullOrEmpty(_fromAddress) Then
                            fromAddr = _fromAddress
                        End If
                    End If

                    ' The index is read from the end of the text in the new address form and from
                    ' the start in the old one. It counts only when Util.CIntX of those six
                    ' characters is above 99999. Example: in the old form, "123456, Town" gives
                    ' "123456".
                    If Settings.Instance.ANewPostAddressForm AndAlso Util.CIntX(Right(fromAddr, 6), 0) > 99999 Then
                        fromIndex = Right(fromAddr, 6)
                    ElseIf Not Settings.Instance.ANewPostAddressForm AndAlso Util.CIntX(Left(fromAddr, 6), 0) > 99999 Then
                        fromIndex = Left(fromAddr, 6)
                    Else
                        fromIndex = String.Empty
                    End If
                End If

        End Select

        ' ExtractPostIndex reduces the chosen index to its first six-digit run, or to an empty
        ' string when there is none.
        data.FromIndex = ExtractPostIndex(fromIndex)
        data.FromAddr = fromAddr
    End Sub
    ''' <summary>
    ''' Accepts the JSON address only when it is non-empty and its full address, trimmed, equals the
    ''' trimmed c_address (a null c_address counts as empty). The full address must also differ from
    ''' the street text alone.
    ''' </summary>
    Private Function HasCorrespAddressModel(dr As ManagerDS.ManagerRow) As Boolean
        If Not dr.Iscorresp_address_jsonNull() AndAlso Not String.IsNullOrEmpty(dr.corresp_address_json) Then
            Dim addressModel As New GALRIRIX.GARTARO.Model.Base.AddressModel(dr.corresp_address_json)
            Dim a_address As String = String.Empty
            If Not dr.Isc_addressNull() Then
                a_address = dr.c_address
            End If
            If a_address.Trim() = addressModel.полныйАдрес.Trim() AndAlso addressModel.полныйАдрес.Trim() <> addressModel.улица.text.Trim() Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Has two layouts. The old form gives region, area, city, then a line break before the street
    ''' address. The new form gives the street, a line break, then city, area and region. Empty
    ''' parts are skipped. Example (old form, region "R", city "T", address "S 1"): "R, T, " +
    ''' newline + "S 1". In the new form the same parts give "S 1" + newline + "T, R".
    ''' </summary>
    Public Function JoinAddressParts(_region As String, _area As String, _city As String, _address As String) As String
        Dim _builder As New System.Text.StringBuilder()

        If Not Settings.Instance.ANewPostAddressForm Then
            ' In VB, comparing Nothing with String.Empty gives True, so null region, city and
            ' address parts are skipped like empty ones.
            If _region <> String.Empty Then
                If Not _region.ToLower().StartsWith("город ") Then
                    If _builder.Length > 0 Then
                        _builder.Append(", ")
                    End If
                    _builder.Append(_region)
                Else
                    ' A region beginning with "город " (checked case-insensitively) is kept only
                    ' when the city is empty or does not already contain the region text. This
                    ' stops the same place from appearing twice.
                    If String.IsNullOrEmpty(_city) OrElse Not _city.ToLower().Contains(_region.ToLower().Trim()) Then
                        If _builder.Length > 0 Then
                            _builder.Append(", ")
                        End If
                        _builder.Append(_region)
                    End If
                End If
            End If
            If Not String.IsNullOrEmpty(_area) Then
                If _builder.Length > 0 Then
                    _builder.Append(", ")
                End If
                _builder.Append(_area)
            End If
            If _city <> String.Empty Then
                If _builder.Length > 0 Then
                    _builder.Append(", ")
                End If
                _builder.Append(_city)
            End If
            If _address <> String.Empty Then
                If _builder.Length > 0 Then
                    _builder.Append(", ")
                End If
                ' Whenever any part precedes it, the street address ends up on its own line after
                ' the comma.
                If _builder.Length > 0 Then
                    _builder.Append(vbNewLine)
                End If
                _builder.Append(_address)
            End If
        Else
            If _address <> String.Empty Then
                If _builder.Length > 0 Then
                    _builder.Append(", ")
                End If
                _builder.Append(_address)
            End If
            If _city <> String.Empty Then
                If _builder.Length > 0 Then
                    _builder.Append(vbNewLine)
                End If
                _builder.Append(_city)
            End If
            If Not String.IsNullOrEmpty(_area) Then
                If _builder.Length > 0 Then
                    _builder.Append(", ")
                End If
                _builder.Append(_area)
            End If
            If _region <> String.Empty Then
                If Not _region.ToLower().StartsWith("город ") Then
                    If _builder.Length > 0 Then
                        _builder.Append(", ")
                    End If
                    _builder.Append(_region)
                Else
                    If String.IsNullOrEmpty(_city) OrElse Not _city.ToLower().Contains(_region.ToLower().Trim()) Then
                        If _builder.Length > 0 Then
                            _builder.Append(", ")
                        End If
                        _builder.Append(_region)
                    End If
                End If
            End If
        End If
        Return _builder.ToString()
    End Function
    ''' <summary>
    ''' Individuals get their full name in the dative. Other contacts use shortname, or lastname
    ''' when shortname is missing. _prepared_person_id must resolve to a debtor row, and that row's
    ''' sex is passed on to the sender name.
    ''' </summary>
    Public Function CreateContactEnvelope(manager_id As Guid, procedure_id As Guid, _
        deptorName As String, contact As ContactDS.ContactRow, address_type As AddressKind,
        _prepared_person_id As Guid) As PrintEnvelope.Data
        Dim result As New PrintEnvelope.Data()

        Dim lingvoTest As New Slepov.Russian.Morpher.Склонятель
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Физическое_лицо) Then
            Dim fio = contact.lastname & " " & contact.firstname & " " & contact.middlename
            result.ToName = ToDativeName(fio)
        Else
            If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
                result.ToName = contact.lastname
            Else
                result.ToName = contact.shortname
            End If
        End If

        result.ToAddr = JoinAddressParts(contact.region1, String.Empty, contact.city, contact.a_address)
        result.ToIndex = contact.post_index

        ' The second address set (post_index2, region2, city2, a_address2) replaces the first as
        ' soon as any of its four fields is non-empty.
        If String.IsNullOrEmpty(contact.post_index2) AndAlso String.IsNullOrEmpty(contact.region2) AndAlso String.IsNullOrEmpty(contact.city2) AndAlso String.IsNullOrEmpty(contact.a_address2) Then
            result.ToAddr = JoinAddressParts(contact.region1, String.Empty, contact.city, contact.a_address)
            result.ToIndex = contact.post_index
        Else
            result.ToAddr = JoinAddressParts(contact.region2, String.Empty, contact.city2, contact.a_address2)
            result.ToIndex = contact.post_index2
        End If

        Dim _dr As DeptorDS.DeptorRow = BO.DeptorBO.GetById(_prepared_person_id).Deptor(0)
        FillEnvelopeAddress(result, manager_id, procedure_id, address_type, deptorName, _dr.sex)

        Return result
    End Function
    Public Function CreateRepresentativeEnvelope(manager_id As Guid, procedure_id As Guid, _
                                           deptorName As String, assemblyrerepresentative As AssemblyRepresentativeDS.AssemblyRepresentativeRow, _
                                           address_type As AddressKind, _prepared_person_id As Guid) As PrintEnvelope.Data

        ' The address is used as stored, and ToIndex is not set here.
        Dim result As New PrintEnvelope.Data() With {.ToName = ToDativeName(assemblyrerepresentative.name), .ToAddr = assemblyrerepresentative.address}

        Dim _dr As DeptorDS.DeptorRow = BO.DeptorBO.GetById(_prepared_person_id).Deptor(0)
        FillEnvelopeAddress(result, manager_id, procedure_id, address_type, deptorName, _dr.sex)
        Return result
    End Function

    Public Function CreateTextEnvelope(manager_id As Guid, procedure_id As Guid, _
                                    deptorName As String, name As String,
                                    address As String, address_type As AddressKind, _prepared_person_id As Guid) As PrintEnvelope.Data

        ' A leading six-digit index, with an optional comma and spaces, is cut from the address
        ' and kept separately. Example: "123456, Town, St 1" gives ToIndex "123456" and ToAddr
        ' "Town, St 1".
        Dim result As New PrintEnvelope.Data() With {.ToName = ToDativeName(name), .ToAddr = RemovePostIndex(address), .ToIndex = ExtractPostIndex(address)}
        Dim _dr As DeptorDS.DeptorRow = DeptorBO.GetById(_prepared_person_id).Deptor(0)
        FillEnvelopeAddress(result, manager_id, procedure_id, address_type, deptorName, _dr.sex)
        Return result
    End Function
    Public Function CreateMailOutEnvelope(manager_id As Guid, procedure_id As Guid, _
        deptorName As String, mailout As MailOutDS.MailOutRow, address_type As AddressKind, Optional deptorSex As Boolean = False) As PrintEnvelope.Data
        Dim result As New PrintEnvelope.Data()
        ' A mail-out whose type_request is "13" and whose document is "Запрос должнику" keeps the
        ' sender name uninflected. Every other sender goes through ToDativeName.
        If Not mailout.Istype_requestNull AndAlso mailout.type_request = CStr(13) AndAlso mailout.document_name.Equals("Запрос должнику") Then
            result.ToName = mailout.sender
        Else
            result.ToName = ToDativeName(mailout.sender)
        End If

        result.ToAddr = mailout.sender_address


        ' The service's envelope form replaces the stored text only when it returns a non-empty
        ' full address. The index is still extracted from the original stored text.
        If ProbiliAddressRequest.CheckNeedRequest(mailout.sender_address, Settings.Instance.ANewPostAddressForm) Then
            Dim _probiliRequest As ProbiliAddressRequest = New ProbiliAddressRequest(Settings.Instance.ALinkAnalytics, LicenseService.License.license_id, Nothing)
            Dim _address As ProbiliAddress = _probiliRequest.RequestAddressModel(mailout.sender_address)
            If Not String.IsNullOrEmpty(_address.FullAddress) Then
                result.ToAddr = _probiliRequest.GetInverseAddressForEnvelope(_address)
            End If
        End If

        result.ToIndex = ExtractPostIndex(mailout.sender_address)

        ' Number and Note carry the outgoing mail number and the document name onto the envelope.
        result.Number = "исх. №" & mailout.mail_number
        result.Note = mailout.document_name

        FillEnvelopeAddress(result, manager_id, procedure_id, address_type, deptorName, deptorSex)

        Return result
    End Function

    Public Function CreateDebtEnvelope(manager_id As Guid, procedure_id As Guid, _
                                        deptorName As String, deptorsdebtrow As DeptorsDebtDS.DeptorsDebtRow, address_type As AddressKind) As PrintEnvelope.Data

        ' The debtor's address is kept as stored, and its index is only extracted. The sender side
        ' is built with False as deptorSex.
        Dim result As New PrintEnvelope.Data() With {.ToName = ToDativeName(deptorsdebtrow.DebitorName), .ToAddr = deptorsdebtrow.DebitorAddress, .ToIndex = ExtractPostIndex(deptorsdebtrow.DebitorAddress)}
        FillEnvelopeAddress(result, manager_id, procedure_id, address_type, deptorName, False)
        Return result
    End Function

    ''' <summary>
    ''' Returns the first run of six consecutive digits, with no word boundary required. For
    ''' example, "Town 1234567" gives "123456". When no run exists, the result is an empty string.
    ''' </summary>
    Private Function ExtractPostIndex(value As String) As String
        Return Text.RegularExpressions.Regex.Match(value, "\d{6}").Value
    End Function

    ''' <summary>
    ''' Strips a six-digit index only at the very start of the text, together with any comma and
    ''' whitespace that follow it.
    ''' </summary>
    Private Function RemovePostIndex(value As String) As String
        Dim regex As New Text.RegularExpressions.Regex("^\d{6}\,?\s*")
        Return regex.Replace(value, "")
    End Function

    ''' <summary>
    ''' Returns the name unchanged when the analyser gives Nothing. Otherwise the first exclusion
    ''' entry whose Nominative begins the name is swapped for its Dative form. If no entry matches,
    ''' names recognised as personal names are put into Дательный with РодЧисло &lt;&gt; 0 as the
    ''' gender flag, and all other names are kept as they are.
    ''' </summary>
    Private Function ToDativeName(name As String) As String
        Dim _fio As String = name
        Dim proper As Slepov.Russian.Morpher.IСклоняемое = New Slepov.Russian.Morpher.Склонятель().Проанализировать(name)
        If proper IsNot Nothing Then
            Dim _isFIO As Boolean = proper.ЯвляетсяФИО
            Dim _gender As Boolean = proper.РодЧисло <> 0
            Dim _isReplaced As Boolean = False
            For Each ae In ExclusionWordsName.ExclusionKONames
                If Not String.IsNullOrEmpty(name) Then
                    If name.Equals(ae.Nominative) OrElse name.StartsWith(ae.Nominative) Then
                        ' String.Replace swaps every occurrence of the Nominative text, not only
                        ' the leading one.
                        _fio = name.Replace(ae.Nominative, ae.Dative)
                        _isReplaced = True
                        Exit For
                    End If
                End If
            Next
            ' Names starting with any of these five prefixes are never inflected as personal
            ' names, even if the analyser marks them as such.
            If name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ") OrElse name.StartsWith("ОСП ") OrElse name.StartsWith("АО ") Then
                _isFIO = False
            End If
            If Not _isReplaced Then
                _fio = IIf(_isFIO, ExclusionWordsName.GetFIOToPadezh(name, Padezh.Дательный, _gender), name)
            End If
        End If

        Return _fio
    End Function

#End Region

End Module
End Namespace
