' Builds one or more documents for the current action by filling the values of the shared property
' cache _generationContext.paramCache.Props and handing it to the generation routines.
' GenerateDocuments first applies the license gate and then takes exactly one branch: a set of
' action ids for notification lists, then the first non-empty selection list among creditors,
' debtors, workers, arUSIds, agenda items and item groups, then further action-id cases, then a
' default. Single-document branches write values straight into the cache, call GenerateDocument,
' and afterwards overwrite the rows they touched with a summary value. Per-recipient branches fill
' a private copy of the cache for each recipient and pass parallel name and table lists to
' GenerateDocumentsForContacts. Unless chkDone is checked, the action report text is rebuilt at
' the end.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Document
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GARTARO.Data.CS.Documents
Imports Slepov.Russian.Morpher
Imports System.Xml
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

    Private Sub GenerateDocuments()
        ' log is the timestamp handed to each generation call. Branches that create several
        ' documents overwrite it with Date.Now plus a per-item offset in seconds, so the documents
        ' get distinct times.
        Dim log As Date = Date.Now
        ' logOper is the id of the currently selected action item. Every later choice of branch by
        ' action id compares against it.
        Dim logOper As Guid = ActionState.StateT.CurrentItemT.Id
        Dim aas As Guid() = GetAllowedDocumentIds()
        ' The license state matters only when the current item's id is among
        ' GetAllowedDocumentIds. Otherwise generation goes on whatever went holds. A WarningState
        ' shows the warning and then proceeds. Any other non-Valid state shows the read-only form
        ' and leaves the method before anything is generated or the action report is refreshed.
        Dim went As ValidationState = LicenseChecker.A(_procedureId)
        If went <> ValidationState.Valid AndAlso aas.Contains(ActionState.StateT.CurrentItemT.Id) Then
            If went = ValidationState.WarningState Then
                Alert.Warning(Me, Settings.Instance.ProcedureWarningOnlyMessage)
            Else
                ReadOnlyMessageForm.ShowOwned(Me)
                Exit Sub
            End If
        End If
        ' These four action ids take the notification-list path. They are tested before any
        ' selection list, so for them the creditor, debtor and other lists are ignored.
        If logOper = Util.ConvertLongToGuid(110) _
        OrElse logOper = Util.ConvertLongToGuid(111) _
        OrElse logOper = Util.ConvertLongToGuid(112) _
        OrElse logOper = Util.ConvertLongToGuid(495) Then
            ' With no notification entries, one document is produced from the cache as it stands.
            If _generationContext.arAIds.Count = 0 Then
                ' формируем 1 LO
                Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
            Else
                Dim stepCount As Integer = 0
                ' Each entry is an Object() whose element 0 is the recipient name and element 1
                ' the address. The cache rows are edited in place, so each GenerateDocument call
                ' sees the values written for the current entry.
                For Each arAId As Object() In _generationContext.arAIds
                    Dim flag = False
                    stepCount += 1
                    ' The offset grows with stepCount: the first entry gets now plus one second,
                    ' the third now plus three seconds.
                    log = Date.Now.AddSeconds(stepCount)
                    ' Column 2 of a props row holds the property key and column 5 its value. This
                    ' layout is relied on throughout the method.
                    For Each r As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(r.Item(2)) = "notify_list.name" Then
                            r.Item(5) = CStr(arAId(0))
                        End If
                        If CStr(r.Item(2)) = "notify_list.address" Then
                            r.Item(5) = CStr(arAId(1))
                        End If
                    Next
                    If stepCount = 1 OrElse Not flag Then
                        Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
                    End If
                Next
                ' With several entries, the name and address rows end up holding the literal
                ' "список". With exactly one entry they keep that entry's values.
                If _generationContext.arAIds.Count > 1 Then
                    For Each r As DataRow In _generationContext.paramCache.Props.Rows
                        If CStr(r.Item(2)) = "notify_list.name" Then r.Item(5) = "список"
                        If CStr(r.Item(2)) = "notify_list.address" Then r.Item(5) = "список"
                    Next
                End If
            End If
        ElseIf _generationContext.arCIds.Count > 0 OrElse _generationContext.arCCIds.Count > 0 Then
            ' формируем N LO, по 1-му для каждого кредитора(id)
            Dim creditorSuffix As String = GetNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells("dataname").Value))
            ' recipientNames and propDS are parallel lists: entry i of one belongs with table i of the
            ' other. The arCCIds entries are added first, then the arCIds entries.
            Dim recipientNames As New ArrayList
            Dim propDS As New ArrayList
            ' The arCCIds items carry their own FullName and Address, so no lookup is needed. Each
            ' item gets its own copy of the cache, so edits for one creditor never reach the next.
            For Each dd In _generationContext.arCCIds
                Dim creditorName As String = dd.FullName
                ' Copy duplicates the whole cache, so writes to propsDataLocall rows leave
                ' _generationContext.paramCache untouched.
                Dim propsDataLocall As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)
                For Each r As DataRow In propsDataLocall.Props.Rows
                    Dim propKey As String = CStr(r(2)).ToLower
                    ' The prefix is the already lower-cased key text before the first dot. A key
                    ' without a dot is its own prefix.
                    Dim keyPrefix As String = propKey.Split(CChar("."))(0)
                    Dim isCreditor As Boolean = keyPrefix = "creditor"
                    Dim isAllCreditor As Boolean = keyPrefix = "allcreditor"
                    Dim isDeptorCreditor As Boolean = keyPrefix = "deptorcreditor"
                    If isCreditor OrElse isAllCreditor OrElse isDeptorCreditor Then
                        ' The tests are substring matches on the key plus the suffix taken from
                        ' the creditor grid row, and their order matters. With a suffix of 2,
                        ' creditor.rpname2 contains both "rpname2" and "name2", so rpname must be
                        ' tested before name; otherwise it would receive the plain name.
                        If propKey.IndexOf("rpname" & creditorSuffix) > -1 Then
                            r(5) = StringUtils.GetTextToPadezh(dd.FullName, Padezh.Родительный)
                        ElseIf propKey.IndexOf("name" & creditorSuffix) > -1 Then
                            r(5) = dd.FullName
                        ElseIf propKey.IndexOf("address" & creditorSuffix) > -1 Then
                            r(5) = dd.Address
                        End If
                    End If
                Next
                recipientNames.Add(creditorName)

                ' The props table is detached by copying its whole DataSet and taking the table of
                ' the same name from the copy. That table is what GenerateDocumentsForContacts
                ' receives for this creditor.
                Dim propertiesForLOd As DataSet = propsDataLocall.Props.DataSet.Copy()
                Dim tableForLOd As DataTable = propertiesForLOd.Tables(propsDataLocall.Props.TableName)
                propDS.Add(tableForLOd)
            Next
            ' procedureRow is read once here and used below for the assembly id, the rosreestr
            ' contact and the court contact. Indexing row 0 requires that GetByManProcId returns
            ' at least one row.
            Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure(0)
            Dim unregisteredParticipants As New List(Of AssemblyParticipant)
            Dim noQuestion As Boolean = False

            ' Only these two documents load the unregistered participants and the pledge-question
            ' flag. For all others unregisteredParticipants stays empty.
            If DocumentId.Equals(ConvertLongToGuid(477)) OrElse DocumentId.Equals(ConvertLongToGuid(427)) Then
                ' Without an assembly id, or with Guid.Empty as the id, the participant list stays
                ' empty and noQuestion stays False, which turns off the participant filter below.
                If Not procedureRow.Isassembly_idNull() AndAlso Not procedureRow.assembly_id.Equals(Guid.Empty) Then
                    Dim assemblyData As New AssemblyAdapter(procedureRow.assembly_id)
                    unregisteredParticipants = assemblyData.AssemblyParticipantNotRegisteredList
                    ' noQuestion is OR-ed into the vote flag outside the УбыткиСверхКапитала case.
                    ' When it is True, every participant matched there gets a vote.
                    noQuestion = assemblyData.ЕстьВопросыДляЗалоговыхКредиторов
                End If
            End If

            ' Each arCIds id is looked up first as an assembly representative and, if none is
            ' found, as a contact. Either way a fresh copy of the cache is filled.
            For Each aCId As Guid In _generationContext.arCIds
                Dim recipientName As String = String.Empty
                ' The offset is the id's position in arCIds, so the third id gets now plus two
                ' seconds. IndexOf returns the first match, so a repeated id reuses the earlier
                ' offset.
                log = Date.Now.AddSeconds(CType(_generationContext.arCIds.IndexOf(aCId), Double))
                ' Committing pending edits on the shared cache before copying gives each copy
                ' unchanged row states to start from.
                _generationContext.paramCache.Props.DataSet.AcceptChanges()
                Dim propsDataLocal As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)
                Dim rep As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(aCId)
                ' A representative found for this id replaces the contact lookup entirely, and
                ' only its first row is used.
                If rep.AssemblyRepresentative.Count > 0 Then
                    ' В случае наличия представителей используем их как кредитора
                    Dim representativeRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow = rep.AssemblyRepresentative(0)
                    For Each r As DataRow In propsDataLocal.Props.Rows
                        Dim propKey As String = CStr(r(2)).ToLower
                        Dim keyPrefix As String = propKey.Split(CChar("."))(0)
                        ' Unlike the contact branch, this branch leaves allcreditor keys alone.
                        ' Only creditor and deptorcreditor name and address keys are replaced.
                        If keyPrefix = "creditor" OrElse keyPrefix = "deptorcreditor" Then
                            If propKey.IndexOf("name" & creditorSuffix) > -1 Then
                                ' A missing name or address is shown as "—". recipientName stays empty, so
                                ' this recipient's entry in recipientNames is empty.
                                If representativeRow IsNot Nothing AndAlso Not representativeRow.IsnameNull Then
                                    recipientName = representativeRow.name
                                    r(5) = recipientName
                                Else
                                    r(5) = "—"
                                End If
                                Continue For
                            End If
                        End If
                        If keyPrefix = "creditor" OrElse keyPrefix = "deptorcreditor" Then
                            If propKey.IndexOf("address" & creditorSuffix) > -1 Then
                                If representativeRow IsNot Nothing AndAlso Not representativeRow.IsaddressNull Then
                                    r(5) = representativeRow.address
                                Else
                                    r(5) = "—"
                                End If
                                Continue For
                            End If
                        End If
                        ' A representative gets a demanded sum of "0" on creditor keys. The
                        ' is_vote test has no prefix guard, so any key containing is_vote plus the
                        ' suffix is set to False for a representative.
                        If keyPrefix = "creditor" AndAlso propKey.IndexOf("demandedsum" & creditorSuffix) > -1 Then
                            r(5) = "0"
                        ElseIf propKey.IndexOf("is_vote" & creditorSuffix) > -1 Then
                            r(5) = False
                        End If
                    Next
                Else
                    ' В случае отсутствия представителей берём данные контакта кредитора.
                    Dim contactData As ContactDS = ContactBO.GetById(aCId)
                    ' matcher starts as Nothing and is rebuilt from the previous instance on every
                    ' row, then pointed at the first contact row. The participant lookups below
                    ' use its methods as predicates.
                    Dim matcher As ContactMatcher = Nothing
                    For Each r As DataRow In propsDataLocal.Props.Rows
                        matcher = New ContactMatcher(matcher)
                        Dim propKey As String = CStr(r(2)).ToLower
                        Dim keyPrefix As String = propKey.Split(CChar("."))(0)
                        Dim isCreditor As Boolean = keyPrefix = "creditor"
                        Dim isAllCreditor As Boolean = keyPrefix = "allcreditor"
                        Dim isDeptorCreditor As Boolean = keyPrefix = "deptorcreditor"
                        ' The debtor row is reloaded for every property row. It is needed to tell
                        ' whether this contact is the debtor itself.
                        Dim deptorRow = DeptorBO.GetById(ContextId).Deptor(0)
                        matcher.Contact = contactData.Contact(0)
                        If isCreditor OrElse isAllCreditor OrElse isDeptorCreditor Then
                            ' Order is significant again. name_or_director.dpname and rpname keys
                            ' both contain "name", so they are tested before the plain name key,
                            ' which would otherwise catch them.
                            If propKey.IndexOf("name_or_director.dpname" & creditorSuffix) > -1 Then
                                recipientName = ContactBO.GetFullName(matcher.Contact)
                                ' A ФизЛицо contact gets its full name in the Padezh.Дательный
                                ' form. Any other contact gets "Руководителю " followed by the
                                ' name in the Padezh.Родительный form.
                                If matcher.Contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.ФизЛицо) Then
                                    r(5) = StringUtils.GetTextToPadezh(recipientName, Padezh.Дательный)
                                Else
                                    r(5) = "Руководителю " & StringUtils.GetTextToPadezh(recipientName, Padezh.Родительный)
                                End If
                            ElseIf propKey.IndexOf("rpname" & creditorSuffix) > -1 Then
                                recipientName = ContactBO.GetFullName(matcher.Contact)
                                r(5) = StringUtils.GetTextToPadezh(recipientName, Padezh.Родительный)
                            ElseIf propKey.IndexOf("name" & creditorSuffix) > -1 Then
                                ' A ФизЛицо contact uses its full name. Other contacts use
                                ' shortname, or lastname when shortname is empty.
                                If matcher.Contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.ФизЛицо) Then
                                    recipientName = ContactBO.GetFullName(matcher.Contact)
                                Else
                                    recipientName = If(String.IsNullOrEmpty(matcher.Contact.shortname), matcher.Contact.lastname, matcher.Contact.shortname)
                                End If
                                r(5) = recipientName
                            ElseIf propKey.IndexOf("address" & creditorSuffix) > -1 Then
                                ' The contact counts as the debtor itself when it is a physical
                                ' person, the debtor is physical, its full name with double spaces
                                ' collapsed equals the debtor's full name, and the INNs are equal.
                                ' For the debtor, GetContactAddress is tried first with
                                ' GetContactPostAddress as fallback. For everyone else the order
                                ' is reversed.
                                If matcher.Contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptorRow) AndAlso matcher.Contact.ContactFullName.Replace("  ", " ") = deptorRow.fullname AndAlso matcher.Contact.inn = deptorRow.inn Then
                                    r(5) = ContactBO.GetContactAddress(aCId)
                                    If r(5).ToString = String.Empty Then
                                        r(5) = ContactBO.GetContactPostAddress(aCId)
                                    End If
                                Else
                                    r(5) = ContactBO.GetContactPostAddress(aCId)
                                    If r(5).ToString = String.Empty Then
                                        r(5) = ContactBO.GetContactAddress(aCId)
                                    End If
                                End If
                            ElseIf propKey.IndexOf("is_vote" & creditorSuffix) > -1 Then
                                ' For a physical-person contact of a physical debtor, the debtor
                                ' itself gets no vote. Every other such contact starts with a vote
                                ' before the participant filter.
                                If matcher.Contact.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(deptorRow) Then
                                    Dim a_name As String = DeptorBO.GetDeptorName(ContextId)
                                    Dim a_inn As String = deptorRow.inn
                                    If matcher.Contact.ContactFullName.Replace("  ", " ") = a_name AndAlso matcher.Contact.inn = a_inn Then
                                        r(5) = False
                                    Else
                                        r(5) = True
                                    End If
                                    ' The participant filter only runs when unregisteredParticipants was loaded for
                                    ' the two documents above. Otherwise the vote flag stays as
                                    ' computed. A creditor not found in unregisteredParticipants loses the vote.
                                    If CType(r(5), Boolean) AndAlso unregisteredParticipants.Count > 0 Then
                                        Dim foundParticipant As AssemblyParticipant = unregisteredParticipants.FirstOrDefault(AddressOf matcher.MatchesParticipant)
                                        If foundParticipant Is Nothing Then
                                            r(5) = False
                                        Else
                                            ' When DefineParentId returns Guid.Empty, the
                                            ' procedure id itself is compared with the
                                            ' УбыткиСверхКапитала type.
                                            Dim parentProcedureId As Guid = ManagerProcedureBO.DefineParentId(_procedureId2)
                                            If parentProcedureId.Equals(Guid.Empty) Then
                                                parentProcedureId = _procedureId2
                                            End If
                                            If parentProcedureId.Equals(GetGuid(ManagerProcedureType.УбыткиСверхКапитала)) Then
                                                ' AndAlso binds tighter than OrElse, so this reads:
                                                ' (ClaimSum 0 and ClaimPawnSum 0 and not
                                                ' VoteNotAllClaims) or CanVote. For example,
                                                ' ClaimSum 0, ClaimPawnSum 0, VoteNotAllClaims True
                                                ' and CanVote False give False. The same values with
                                                ' CanVote True give True.
                                                r(5) = foundParticipant.ClaimSum = 0 AndAlso foundParticipant.ClaimPawnSum = 0 AndAlso Not foundParticipant.VoteNotAllClaims OrElse foundParticipant.CanVote
                                            Else
                                                ' In other procedures, a matched participant votes
                                                ' when it has a positive ClaimSum, CanVote is set,
                                                ' or noQuestion is True. For example, ClaimSum 0,
                                                ' CanVote False and noQuestion True still give True.
                                                r(5) = foundParticipant.ClaimSum > 0 OrElse foundParticipant.CanVote OrElse noQuestion
                                            End If
                                        End If
                                    End If
                                Else
                                    ' This branch is taken when the contact is not a physical
                                    ' person or the debtor is not physical. When the procedure has
                                    ' no rosreestr_id, a contact whose full name contains
                                    ' "росреестр" in any letter case counts as the rosreestr
                                    ' contact. Otherwise only the contact whose id equals
                                    ' rosreestr_id counts.
                                    Dim isRosreestr As Boolean
                                    If procedureRow.Isrosreestr_idNull Then
                                        isRosreestr = matcher.Contact.ContactFullName.ToLower.IndexOf("росреестр") > -1
                                    Else
                                        isRosreestr = matcher.Contact.contact_id.Equals(procedureRow.rosreestr_id)
                                    End If
                                    ' Contacts of type "Саморегулируемая организация" or "Суд" and
                                    ' the rosreestr contact get False. Every other contact in this
                                    ' branch starts with True before the participant filter.
                                    r(5) = IIf(matcher.Contact.ContactTypeName = "Саморегулируемая организация" OrElse matcher.Contact.ContactTypeName = "Суд" _
                                               OrElse isRosreestr, False, True)
                                    If CType(r(5), Boolean) AndAlso unregisteredParticipants.Count > 0 Then
                                        ' The same filter and vote rules as in the physical-person
                                        ' branch above apply here, but the lookup uses
                                        ' MatchesParticipantCopy as the predicate.
                                        Dim foundParticipant As AssemblyParticipant = unregisteredParticipants.FirstOrDefault(AddressOf matcher.MatchesParticipantCopy)
                                        If foundParticipant Is Nothing Then
                                            r(5) = False
                                        Else
                                            Dim parentProcedureId As Guid = ManagerProcedureBO.DefineParentId(_procedureId2)
                                            If parentProcedureId.Equals(Guid.Empty) Then
                                                parentProcedureId = _procedureId2
                                            End If
                                            If parentProcedureId.Equals(GetGuid(ManagerProcedureType.УбыткиСверхКапитала)) Then
                                                r(5) = foundParticipant.ClaimSum = 0 AndAlso foundParticipant.ClaimPawnSum = 0 AndAlso Not foundParticipant.VoteNotAllClaims OrElse foundParticipant.CanVote
                                            Else
                                                r(5) = foundParticipant.ClaimSum > 0 OrElse foundParticipant.CanVote OrElse noQuestion
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' The demanded sum is read only for creditor and allcreditor keys.
                                ' Continue For stops further tests on that row.
                                If isCreditor OrElse isAllCreditor Then
                                    If propKey.IndexOf("demandedsum" & creditorSuffix) > -1 Then
                                        r(5) = _generator.GetCreditorDemand(aCId)
                                        Continue For
                                    End If
                                End If
                                ' is_court is True only for a court contact whose full name equals
                                ' the full name of the contact referenced by the procedure's
                                ' contact_id.
                                If propKey.IndexOf("is_court" & creditorSuffix) > -1 Then
                                    If matcher.Contact.ContactTypeName = "Суд" Then
                                        Dim innC As String = ContactBO.GetById(procedureRow.contact_id).Contact(0).ContactFullName
                                        r(5) = IIf(matcher.Contact.ContactFullName.Equals(innC), True, False)
                                    Else
                                        r(5) = False
                                    End If
                                ElseIf isCreditor AndAlso propKey.IndexOf("claims" & creditorSuffix) > -1 Then
                                    ' claims is filled only for the creditor prefix.
                                    r(5) = _generator.GetCreditorClaims(aCId)
                                End If
                            End If
                        End If
                    Next
                End If
                ' recipientName holds whatever name the last matching key produced. It stays empty if the
                ' template has no name key.
                recipientNames.Add(recipientName)

                ' As for arCCIds, the filled table is detached by copying its DataSet, so later
                ' edits to propsDataLocal cannot reach it.
                Dim propertiesForLO As DataSet = propsDataLocal.Props.DataSet.Copy()
                Dim tableForLO As DataTable = propertiesForLO.Tables(propsDataLocal.Props.TableName)
                propDS.Add(tableForLO)

            Next aCId
            ' Both lists hold the arCCIds entries first and then the arCIds entries. The log
            ' passed is the one set for the last arCIds id, or the starting time if arCIds is
            ' empty.
            GenerateDocumentsForContacts(logOper, log, recipientNames, propDS, False, False, False, HasRecipientRows())

        ElseIf _generationContext.arDIds.Count > 0 Then
            ' формируем N LO, по 1-му для каждого должника(id)
            Dim deptorSuffix As String = GetNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.deptorRowNumber).Cells("dataname").Value))
            ' nameList and propList are parallel: entry i of each belongs to the i-th debtor id.
            Dim nameList As New ArrayList
            Dim propList As New ArrayList
            For Each aDId As Guid In _generationContext.arDIds
                ' Each debtor gets a distinct timestamp. The second id in arDIds gets now plus one
                ' second.
                log = Date.Now.AddSeconds(CType(_generationContext.arDIds.IndexOf(aDId), Double))
                ' Only the first DeptorsDebt row of each lookup is read, once for every debitor
                ' key.
                Dim DeptorsDebt As DeptorsDebtDS = DeptorDebtsBO.GetByID(aDId)
                ' Each debtor starts from its own copy of the cache, as in the creditor branch. A
                ' field whose source column is null for this debtor is not written, so it keeps
                ' the cache value, not the previous debtor's.
                Dim propsDataLocal As InternalDS = CType(_generationContext.paramCache.Copy, InternalDS)
                Dim debitorName As String = String.Empty
                For Each r As DataRow In propsDataLocal.Props.Rows
                    Dim propKey As String = CStr(r(2)).ToLower
                    Dim keyPrefix As String = propKey.Split(CChar("."))(0)
                    ' Only keys with the debitor prefix are filled. The suffix they are matched
                    ' with comes from the debtor grid row.
                    Dim isQ As Boolean = keyPrefix = "debitor"
                    If isQ Then
                        Dim RdeptorD As DeptorsDebtDS.DeptorsDebtRow = DeptorsDebt.DeptorsDebt(0)
                        ' Every declined key also contains "name", so the declension variants are
                        ' chosen inside this branch. A name key with no declension marker gets the
                        ' name unchanged.
                        If propKey.IndexOf("name" & deptorSuffix) > -1 Then
                            Try
                                debitorName = RdeptorD.DebitorName
                                ' The analyser decides whether the name is a personal name. Names
                                ' recognised as ФИО are declined by
                                ' ExclusionWordsName.GetFIOToPadezh, with isMez set from a
                                ' non-zero РодЧисло. Other names go through
                                ' StringUtils.GetTextToPadezh.
                                Dim parsedName As IСклоняемое = New Склонятель().Проанализировать(debitorName)
                                Dim isFIO As Boolean = False
                                Dim isMez As Boolean = False
                                If parsedName IsNot Nothing Then
                                    isFIO = parsedName.ЯвляетсяФИО
                                    isMez = parsedName.РодЧисло <> 0
                                End If
                                If propKey.IndexOf("name_tv_p" & deptorSuffix) > -1 Then
                                    r(5) = CStr(IIf(isFIO,
                                            ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Предложный, isMez),
                                            StringUtils.GetTextToPadezh(debitorName, Padezh.Предложный)))
                                ElseIf propKey.IndexOf("name_r_p" & deptorSuffix) > -1 Then
                                    r(5) = CStr(IIf(isFIO,
                                            ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Родительный, isMez),
                                            StringUtils.GetTextToPadezh(debitorName, Padezh.Родительный)))
                                ElseIf propKey.IndexOf("name_dat_p" & deptorSuffix) > -1 Then
                                    r(5) = CStr(IIf(isFIO,
                                            ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Дательный, isMez),
                                            StringUtils.GetTextToPadezh(debitorName, Padezh.Дательный)))
                                ElseIf propKey.IndexOf("name_v_p" & deptorSuffix) > -1 Then
                                    r(5) = CStr(IIf(isFIO,
                                            ExclusionWordsName.GetFIOToPadezh(debitorName, Padezh.Винительный, isMez),
                                            StringUtils.GetTextToPadezh(debitorName, Padezh.Винительный)))
                                Else
                                    r(5) = debitorName
                                End If
                            Catch ex As Exception
                                Alert.ShowErrorBox(ex)
                                Cursor = Cursors.Default
                                Exit Sub
                            End Try
                        ElseIf propKey.IndexOf("inn" & deptorSuffix) > -1 Then
                            If Not RdeptorD.IsinnNull Then r(5) = CStr(RdeptorD.inn)
                        ElseIf propKey.IndexOf("ogrn" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebitor_ogrnNull Then r(5) = CStr(RdeptorD.debitor_ogrn)
                        ElseIf propKey.IndexOf("address" & deptorSuffix) > -1 Then
                            r(5) = CStr(RdeptorD.DebitorAddress)
                        ElseIf propKey.IndexOf("sum" & deptorSuffix) > -1 Then
                            ' Every key containing "sum" first gets the full Summ. A current_sum
                            ' key then replaces it with Summ minus each of ExactSumm,
                            ' sum_repaid_debtor and sum_debited that is not null. For example,
                            ' Summ 1000, ExactSumm 200, sum_repaid_debtor 100 and a null
                            ' sum_debited give 700.
                            r(5) = RdeptorD.Summ
                            If propKey.IndexOf("current_sum" & deptorSuffix) > -1 Then
                                Dim currentSum As Double = RdeptorD.Summ
                                If Not RdeptorD.IsExactSummNull Then
                                    currentSum -= RdeptorD.ExactSumm
                                End If
                                If Not RdeptorD.Issum_repaid_debtorNull Then
                                    currentSum -= RdeptorD.sum_repaid_debtor
                                End If
                                If Not RdeptorD.Issum_debitedNull Then
                                    currentSum -= RdeptorD.sum_debited
                                End If
                                r(5) = currentSum
                            End If
                        ElseIf propKey.IndexOf("document_reason" & deptorSuffix) > -1 Then
                            ' With a null reason the cached value stays. Otherwise the raw text is
                            ' written first and then replaced by a declined form when the key
                            ' names one.
                            If Not RdeptorD.Isdebt_document_reasonNull Then
                                r(5) = CStr(RdeptorD.debt_document_reason)
                                If propKey.IndexOf("document_reason_r_p" & deptorSuffix) > -1 Then
                                    r(5) = StringUtils.GetTextToPadezh(RdeptorD.debt_document_reason, Padezh.Родительный)
                                ElseIf propKey.IndexOf("document_reason_dat_p" & deptorSuffix) > -1 Then
                                    r(5) = StringUtils.GetTextToPadezh(RdeptorD.debt_document_reason, Padezh.Дательный)
                                ElseIf propKey.IndexOf("document_reason_tv_p" & deptorSuffix) > -1 Then
                                    r(5) = StringUtils.GetTextToPadezh(RdeptorD.debt_document_reason, Padezh.Предложный)
                                End If
                            End If
                        ElseIf propKey.IndexOf("number_reason" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_number_reasonNull Then r(5) = CStr(RdeptorD.debt_number_reason)
                        ElseIf propKey.IndexOf("date_reason" & deptorSuffix) > -1 Then
                            ' The date is written in the current culture's short date format,
                            ' followed by " г.".
                            If Not RdeptorD.Isdebt_date_reasonNull Then r(5) = RdeptorD.debt_date_reason.ToShortDateString & " г."
                        ElseIf propKey.IndexOf("pretenzion_date" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_pretenzionNull Then
                                ' debt_pretenzion and the other debt_* columns hold JSON that
                                ' JavaScriptSerializer maps onto the matching DebtorDebt data
                                ' type. An empty field in it leaves the cached value in place.
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData)(RdeptorD.debt_pretenzion)
                                If Not debtInfo.SendDate.Equals(String.Empty) Then r(5) = debtInfo.SendDate & " г."
                            End If
                        ElseIf propKey.IndexOf("series_and_number_executive_doc" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_executive_documentsNull Then
                                Dim sn As String = String.Empty
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(RdeptorD.debt_executive_documents)
                                ' Series and number are joined with a space. With an empty series,
                                ' the result starts with that space followed by the number.
                                If Not debtInfo.DocSeries.Equals(String.Empty) Then sn = sn & debtInfo.DocSeries
                                If Not debtInfo.DocNumber.Equals(String.Empty) Then sn = sn & " " & debtInfo.DocNumber
                                r(5) = sn
                            End If
                        ElseIf propKey.IndexOf("dateexecutive_doc" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_executive_documentsNull Then
                                Dim ddd3 As String = String.Empty
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(RdeptorD.debt_executive_documents)
                                If Not debtInfo.DocDate.Equals(String.Empty) Then r(5) = debtInfo.DocDate & " г."
                            End If
                        ElseIf propKey.IndexOf("case_number" & deptorSuffix) > -1 Then
                            ' collection_case_number keys read the debt_court JSON. Any other
                            ' case_number key reads the debtor_bankruptcy JSON.
                            If propKey.IndexOf("collection_case_number" & deptorSuffix) > -1 Then
                                If Not RdeptorD.Isdebt_courtNull Then
                                    Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                    Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(RdeptorD.debt_court)
                                    If Not debtInfo.CaseNumber.Equals(String.Empty) Then r(5) = debtInfo.CaseNumber
                                End If
                            ElseIf Not RdeptorD.Isdebtor_bankruptcyNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebitorBankruptcyData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebitorBankruptcyData)(RdeptorD.debtor_bankruptcy)
                                If Not debtInfo.CaseNumber.Equals(String.Empty) Then r(5) = debtInfo.CaseNumber
                            End If
                        ElseIf propKey.IndexOf("collection_case_court" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_courtNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(RdeptorD.debt_court)
                                If Not debtInfo.CourtTitle.Equals(String.Empty) Then r(5) = debtInfo.CourtTitle
                                ' The court title is written first and then replaced by its
                                ' Padezh.Предложный form for _tvor keys or its Padezh.Родительный
                                ' form for _rod keys.
                                If propKey.IndexOf("collection_case_court_tvor" & deptorSuffix) > -1 Then
                                    If Not debtInfo.CourtTitle.Equals(String.Empty) Then
                                        r(5) = StringUtils.GetTextToPadezh(debtInfo.CourtTitle, Padezh.Предложный)
                                    End If
                                ElseIf propKey.IndexOf("collection_case_court_rod" & deptorSuffix) > -1 Then
                                    If Not debtInfo.CourtTitle.Equals(String.Empty) Then
                                        r(5) = StringUtils.GetTextToPadezh(debtInfo.CourtTitle, Padezh.Родительный)
                                    End If
                                End If
                            End If
                        ElseIf propKey.IndexOf("date_of_action" & deptorSuffix) > -1 Then
                            If Not RdeptorD.Isdebt_courtNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtCourtData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtCourtData)(RdeptorD.debt_court)
                                If Not debtInfo.SendDate.Equals(String.Empty) Then r(5) = debtInfo.SendDate & " г."
                            End If
                        ElseIf propKey.IndexOf("fio_of_bailiff") > -1 Then
                            If Not RdeptorD.Isdebt_executive_documentsNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(RdeptorD.debt_executive_documents)
                                Dim fromR_P As Boolean = propKey.IndexOf("fio_of_bailiff_r_p") > -1
                                Dim fromD_P As Boolean = propKey.IndexOf("fio_of_bailiff_d_p") > -1
                                ' The raw bailiff name is written first. The _r_p and _d_p
                                ' variants then replace it with the declined form from
                                ' ExclusionWordsName.GetFIOToPadezh.
                                If Not String.IsNullOrEmpty(debtInfo.NameOfTheBailiff) Then r(5) = CStr(debtInfo.NameOfTheBailiff)
                                If fromR_P OrElse fromD_P Then
                                    Dim parsedName As IСклоняемое = New Склонятель().Проанализировать(debtInfo.NameOfTheBailiff)
                                    Dim isFIO As Boolean = False
                                    Dim isMez As Boolean = False
                                    If parsedName IsNot Nothing Then
                                        isFIO = parsedName.ЯвляетсяФИО
                                        isMez = parsedName.РодЧисло <> 0
                                    End If
                                    If fromR_P Then
                                        If Not String.IsNullOrEmpty(debtInfo.NameOfTheBailiff) Then r(5) = ExclusionWordsName.GetFIOToPadezh(debtInfo.NameOfTheBailiff, Padezh.Родительный, isMez)
                                    ElseIf fromD_P Then
                                        If Not String.IsNullOrEmpty(debtInfo.NameOfTheBailiff) Then r(5) = ExclusionWordsName.GetFIOToPadezh(debtInfo.NameOfTheBailiff, Padezh.Дательный, isMez)
                                    End If
                                End If
                            End If
                        ElseIf propKey.IndexOf("enforcement_proceedings_number") > -1 Then
                            If Not RdeptorD.Isdebt_executive_documentsNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(RdeptorD.debt_executive_documents)
                                If Not String.IsNullOrEmpty(debtInfo.NumberOfEnforcementProceedings) Then r(5) = CStr(debtInfo.NumberOfEnforcementProceedings)
                            End If
                        ElseIf propKey.IndexOf("date_of_enforcement_proceedings") > -1 Then
                            If Not RdeptorD.Isdebt_executive_documentsNull Then
                                Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
                                Dim debtInfo As GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serializer.Deserialize(Of GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(RdeptorD.debt_executive_documents)
                                If Not String.IsNullOrEmpty(debtInfo.DateOfInitiationOfEnforcementProceedings) Then _
                                    r(5) = CStr(debtInfo.DateOfInitiationOfEnforcementProceedings) & " г."
                            End If
                        End If
                    End If
                Next
                ' debitorName stays empty when the template has no debitor name key.
                nameList.Add(debitorName)
                Dim propertiesForLO As DataSet = propsDataLocal.Props.DataSet.Copy()
                Dim tableForLO As DataTable = propertiesForLO.Tables(propsDataLocal.Props.TableName)
                propList.Add(tableForLO)
            Next aDId
            ' As in the creditor branch, the log passed is the one set for the last debtor.
            GenerateDocumentsForContacts(logOper, log, nameList, propList, True, False, False, False)
        ElseIf _generationContext.arWIds.Count > 0 Then
            Dim ndcontr As XmlNode
            Dim xdoccontr As New XmlDocument
            ' All selected workers go into one XML tree under a workers root. When
            ' PrepareWorkerNode returns Nothing, that worker is left out of the tree.
            Dim nodasas As XmlNode = xdoccontr.CreateElement("workers")
            xdoccontr.AppendChild(nodasas)
            Dim workerName = ""
            For Each arWId As Guid In _generationContext.arWIds
                Dim worker As WorkerDS.WorkerRow = WorkerBO.GetById(arWId).Worker(0)
                ' workerName keeps only the last worker's full name, which is the value restored
                ' afterwards for a single selection.
                workerName = StringUtils.FullName(worker.firstname, worker.middlename, worker.lastname)
                ndcontr = WorkerBO.PrepareWorkerNode(worker, xdoccontr, ManagerProcedureBO.GetById(_managerId,
                                                                                                  _procedureId2,
                                                                                                  ContextId).ManagerProcedure(0))
                If ndcontr IsNot Nothing Then nodasas.AppendChild(ndcontr)
            Next
            ' Every property with the workers prefix receives the whole XML for the single
            ' generation call and is overwritten again once the document is generated.
            For Each r As DataRow In _generationContext.paramCache.Props.Rows
                Dim propKey As String = CStr(r(2))
                Dim keyPrefix As String = propKey.Split(CChar("."))(0).ToLower
                If keyPrefix = "workers" Then
                    r(5) = CStr(xdoccontr.InnerXml)
                End If
            Next
            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
            For Each r As DataRow In _generationContext.paramCache.Props.Rows
                Dim propKey As String = CStr(r(2))
                Dim keyPrefix As String = propKey.Split(CChar("."))(0).ToLower
                If keyPrefix = "workers" Then
                    ' With several workers the rows get the literal "список". With one worker they
                    ' get that worker's name.
                    If _generationContext.arWIds.Count > 1 Then
                        r(5) = "список"
                    Else
                        r(5) = workerName
                    End If
                End If
            Next
        ElseIf _generationContext.arUSIds.Count > 0 Then
            ' SetParamsForCreditor fills the cache for the first arUSIds entry. Its return value
            ' is written to the file-name row later when only one entry is selected.
            Dim fileFor1Props = GenerationBO.SetParamsForCreditor(CType(_generationContext.arUSIds(0), Guid), _generationContext.paramCache.Props)

            ' The file-name row is looked up under one property id and, if absent, under a second.
            ' With neither present, the final file-name step is skipped.
            Dim ИмяФайла As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, ConvertLongToGuid(316))
            If ИмяФайла Is Nothing Then
                ИмяФайла = PropsBO.FindPropsRow(_generationContext.paramCache.Props, ConvertLongToGuid(509))
            End If

            ' With ASomeContactInPackage, all contacts are handled in one call and the archive is
            ' reloaded afterwards. Without it, each contact is generated separately in the loop
            ' below.
            If Settings.Instance.ASomeContactInPackage Then
                ' Actions 209 and 416 use GenerateForContacts. Other actions use the agenda
                ' selection when agenda items are selected. Otherwise they fill per-contact tables
                ' with SetParamsForAgendaAndRepr and generate them together.
                If logOper = ConvertLongToGuid(209) OrElse logOper = ConvertLongToGuid(416) Then
                    Call GenerateForContacts(_generationContext.arUSIds, logOper, log)
                Else
                    If _generationContext.arAIIds.Count > 0 Then
                        GenerateForAgendaSelection(_generationContext.arUSIds, logOper, log)
                    Else
                        Dim propsDS As New ArrayList
                        Dim nameList2 As New ArrayList
                        GenerationBO.SetParamsForAgendaAndRepr(_procedureId, _generationContext.arUSIds, _generationContext.paramCache, Nothing, logOper, propsDS, nameList2)
                        GenerateDocumentsForContacts(logOper, log, nameList2, propsDS, False, True, False, False)
                    End If
                End If

                LoadArchive()
            Else
                ' Each contact refills the shared cache in place before its own generation call,
                ' so afterwards the cache holds the last contact's values.
                For Each arUSId As Guid In _generationContext.arUSIds

                    fileFor1Props = GenerationBO.SetParamsForCreditor(arUSId, _generationContext.paramCache.Props)
                    If logOper = ConvertLongToGuid(209) OrElse logOper = ConvertLongToGuid(416) Then
                        Call GenerateForAgenda(arUSId, logOper, log, fileFor1Props)
                    Else
                        If _generationContext.arAIIds.Count > 0 Then
                            ' Here GenerateForAgendaSelection gets a one-element list holding the
                            ' value SetParamsForCreditor returned for this contact.
                            Dim ProxyReps = New ArrayList()
                            ProxyReps.Add(fileFor1Props)
                            GenerateForAgendaSelection(ProxyReps, logOper, log)
                        Else
                            GenerationBO.SetParamsForAgendaAndRepr(_procedureId, arUSId, _generationContext.paramCache.Props, Nothing, logOper)
                            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False) ' формируем 1 LO
                        End If
                    End If
                Next
            End If

            ' Afterwards the file-name row holds "список" for several contacts, or the value from
            ' the last SetParamsForCreditor call for one contact.
            If ИмяФайла IsNot Nothing Then
                If _generationContext.arUSIds.Count > 1 Then
                    ИмяФайла.value = "список"
                Else
                    ИмяФайла.value = fileFor1Props
                End If
            End If
        ElseIf _generationContext.arAIIds.Count > 0 Then
            Dim contacts As New ArrayList
            ' Agenda items without contacts are generated for a one-element list holding
            ' Guid.Empty.
            contacts.Add(Guid.Empty)
            GenerateForAgendaSelection(contacts, logOper, log)
        ElseIf _generationContext.arIGIds.Count > 0 Then
            ' Item groups are rendered into one XML tree: an itemgroup root with a groupname child
            ' listing every group name joined by ", ", then one group element per id with its
            ' available items, then the totals.
            Dim xdoccontr As New XmlDocument
            Dim itemgroupnode As XmlNode = xdoccontr.CreateElement("itemgroup")
            Dim groupnamenode As XmlNode = xdoccontr.CreateElement("groupname")
            Dim groupTTT As String = String.Empty
            ' Each group is loaded twice: here for the combined name, and again below for its
            ' items.
            For Each arIGId As Guid In _generationContext.arIGIds
                Dim itemgroup As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(arIGId).ItemGroup(0)
                If groupTTT <> String.Empty Then
                    groupTTT &= ", "
                End If
                groupTTT &= itemgroup.name
            Next
            groupnamenode.InnerText = groupTTT
            itemgroupnode.AppendChild(groupnamenode)
            xdoccontr.AppendChild(itemgroupnode)


            Dim itemlistnode As XmlNode
            Dim manycallsrvtablenode As XmlNode
            Dim manycallsgrouptablenode As XmlNode
            Dim countitems As Integer = 0
            Dim summ_permanent As Double = 0.0
            Dim summ_avail As Double = 0.0
            Dim all_count As Double = 0.0
            Dim count_avail As Double = 0.0
            Dim emptytable As Boolean = True

            Dim perAllKreditors As New List(Of ItemListDS.ItemListRow)

            For Each arIGId As Guid In _generationContext.arIGIds
                Dim groupnode As XmlNode = xdoccontr.CreateElement("group")
                Dim itemgroup As ItemGroupDS.ItemGroupRow = ItemGroupBO.GetById(arIGId).ItemGroup(0)
                Dim namenode As XmlNode = xdoccontr.CreateElement("name")
                namenode.InnerText = itemgroup.name
                groupnode.AppendChild(namenode)

                Dim ds As ItemListDS = ItemListBO.GetByGroup(_procedureId, arIGId)

                ' Only items accepted by PredicateCache.Instance.IsAvailableItem are listed and
                ' counted.
                For Each itme As ItemListDS.ItemListRow In ds.ItemList.Where(AddressOf PredicateCache.Instance.IsAvailableItem)

                    Dim isAva As Double = 0
                    Dim curAvailableCred As Double = 0
                    Dim sumper As Double = 0
                    Dim sumAva As Double = 0

                    ' countitems is not reset per group, so items are numbered across all groups.
                    ' A first group with two items makes the next group's first item number 3.
                    countitems += 1
                    ' The four locals are passed to PrepareItemListNode and then added to the
                    ' running totals: isAva into summ_permanent, curAvailableCred into summ_avail,
                    ' sumper into all_count and sumAva into count_avail.
                    itemlistnode = ItemListBO.PrepareItemListNode(itme, xdoccontr, isAva, curAvailableCred, sumper, sumAva)
                    summ_permanent += isAva
                    summ_avail += curAvailableCred
                    all_count += sumper
                    count_avail += sumAva

                    Dim numbernode As XmlNode = xdoccontr.CreateElement("number")
                    numbernode.InnerText = countitems.ToString
                    itemlistnode.AppendChild(numbernode)

                    groupnode.AppendChild(itemlistnode)
                    emptytable = False
                Next
                itemgroupnode.AppendChild(groupnode)
            Next

            Dim countpermanentnode As XmlNode = xdoccontr.CreateElement("count_permanent")
            countpermanentnode.InnerText = all_count.ToString
            itemgroupnode.AppendChild(countpermanentnode)
            Dim summpermanentnode As XmlNode = xdoccontr.CreateElement("summ_permanent")
            summpermanentnode.InnerText = Util.FormatCurrency(summ_permanent)
            itemgroupnode.AppendChild(summpermanentnode)
            Dim countavailnode As XmlNode = xdoccontr.CreateElement("count_avail")
            countavailnode.InnerText = count_avail.ToString
            itemgroupnode.AppendChild(countavailnode)
            Dim summavailnode As XmlNode = xdoccontr.CreateElement("summ_avail")
            summavailnode.InnerText = Util.FormatCurrency(summ_avail)
            itemgroupnode.AppendChild(summavailnode)
            Dim totalNumbernode As XmlNode = xdoccontr.CreateElement("total_number_text")
            ' The text totals come from RusNumber.NumberToString applied to the item count, the
            ' all_count total and the summ_permanent total.
            totalNumbernode.InnerText = RusNumber.NumberToString(countitems)
            itemgroupnode.AppendChild(totalNumbernode)
            Dim totalQuantitynode As XmlNode = xdoccontr.CreateElement("total_quantity_text")
            totalQuantitynode.InnerText = RusNumber.NumberToString(all_count)
            itemgroupnode.AppendChild(totalQuantitynode)
            Dim totalSumnode As XmlNode = xdoccontr.CreateElement("total_sum_text")
            totalSumnode.InnerText = RusNumber.NumberToString(summ_permanent)
            itemgroupnode.AppendChild(totalSumnode)
            Dim pennyNode As XmlNode = xdoccontr.CreateElement("total_penny")
            ' total_penny is the two-digit fractional part of summ_permanent, computed in Decimal.
            ' For example, 1234.56 gives 0.56 times 100 = 56, written "56", and 12.05 gives "05".
            pennyNode.InnerText = String.Format("{0:00}", Math.Truncate((CDec(summ_permanent) - Math.Truncate(CDec(summ_permanent))) * 100))
            itemgroupnode.AppendChild(pennyNode)
            ' emptyTable is added when no group had an available item. multiTable is added only
            ' when items exist and more than one group is selected.
            If emptytable Then
                manycallsrvtablenode = xdoccontr.CreateElement("emptyTable")
                itemgroupnode.AppendChild(manycallsrvtablenode)
            Else
                If _generationContext.arIGIds.Count > 1 Then
                    manycallsgrouptablenode = xdoccontr.CreateElement("multiTable")
                    itemgroupnode.AppendChild(manycallsgrouptablenode)
                End If
            End If
            Dim itemGroupRow As DataRow = Nothing
            For Each r As DataRow In _generationContext.paramCache.Props.Rows
                Dim propKey As String = CStr(r(2))
                Dim keyPrefix As String = propKey.Split(CChar("."))(0).ToLower
                ' Rows with the itemgroup prefix get the XML for the generation call. itemGroupRow
                ' keeps the last matching row, and that row is set back afterwards to "список" for
                ' several groups or to the single group's name.
                If keyPrefix = "itemgroup" Then
                    itemGroupRow = r
                    itemGroupRow(5) = xdoccontr.InnerXml
                End If
            Next
            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
            If itemGroupRow IsNot Nothing Then
                If _generationContext.arIGIds.Count > 1 Then
                    itemGroupRow(5) = "список"
                Else
                    itemGroupRow(5) = groupTTT
                End If
            End If
        ElseIf logOper = ConvertLongToGuid(209) OrElse logOper = ConvertLongToGuid(416) Then
            ' With no selection list, actions 209 and 416 run the agenda generation with
            ' Guid.Empty and an empty string.
            Call GenerateForAgenda(Guid.Empty, logOper, log, "")
        ElseIf logOper = ConvertLongToGuid(10360) OrElse logOper = ConvertLongToGuid(10399) OrElse logOper = ConvertLongToGuid(486) OrElse logOper = ConvertLongToGuid(487) OrElse logOper = ConvertLongToGuid(488) OrElse logOper = ConvertLongToGuid(489) OrElse logOper = ConvertLongToGuid(490) _
            OrElse logOper = ConvertLongToGuid(491) OrElse logOper = ConvertLongToGuid(492) OrElse logOper = ConvertLongToGuid(493) OrElse logOper = ConvertLongToGuid(494) Then
            ' For these deal action ids, the deal_info property receives a string of tagged
            ' fragments built from DealJson. Without DealJson, every fragment is filled with
            ' underscore blanks. The deal_info row is not checked for Nothing, so the template
            ' must define it.
            Dim tmpPropertiesStr As Text.StringBuilder = New Text.StringBuilder()
            Dim partyInfoProp As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_info")
            If (Not String.IsNullOrEmpty(DealJson)) Then
                ' DealJson is deserialized with Newtonsoft.Json into Deals.Сделки. The
                ' counterparty name is passed through SecurityElement.Escape before it is placed
                ' between tags.
                Dim deal As Deals.Сделки = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Deals.Сделки)(DealJson)
                tmpPropertiesStr.Append("<name>" & System.Security.SecurityElement.Escape(deal.Контрагент.Наименование) & "</name>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<inn>" & deal.Контрагент.Инн & "</inn>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<address>" & deal.Контрагент.Адрес & "</address>" & "\r\n")
                Dim morph As Склонятель = New Склонятель()
                Dim tmpStr As String = deal.Контрагент.Наименование
                Dim parsedName As IСклоняемое = morph.Проанализировать(tmpStr)
                Dim isFIO As Boolean = False
                Dim isMez As Boolean = False
                If parsedName IsNot Nothing Then
                    isFIO = parsedName.ЯвляетсяФИО
                    isMez = parsedName.РодЧисло <> 0
                End If

                ' Declined forms are produced only when the analyser recognises the counterparty
                ' name as ФИО. Otherwise name_tp, name_rp and name_dp all repeat the name
                ' unchanged.
                tmpStr = CStr(IIf(isFIO,
                                  ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Предложный, isMez),
                                  deal.Контрагент.Наименование))
                tmpPropertiesStr.Append("<name_tp>" & System.Security.SecurityElement.Escape(tmpStr) & "</name_tp>" & "\r\n")
                tmpStr = CStr(IIf(isFIO,
                                  ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Родительный, isMez),
                                  deal.Контрагент.Наименование))
                tmpPropertiesStr.Append("<name_rp>" & System.Security.SecurityElement.Escape(tmpStr) & "</name_rp>" & "\r\n")
                tmpStr = CStr(IIf(isFIO,
                                  ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Дательный, isMez),
                                  deal.Контрагент.Наименование))
                tmpPropertiesStr.Append("<name_dp>" & System.Security.SecurityElement.Escape(tmpStr) & "</name_dp>" & "\r\n")
                ' A missing contract name, number or date is written as underscore blanks, so the
                ' form shows a field to fill in by hand. The date gets " г." either way.
                If (Not String.IsNullOrEmpty(deal.Договор.Название)) Then
                    tmpPropertiesStr.AppendFormat("<name_dogovor>" & deal.Договор.Название & "</name_dogovor>" & "\r\n")
                Else
                    tmpPropertiesStr.AppendFormat("<name_dogovor>________________________</name_dogovor>" & "\r\n")
                End If

                If (Not String.IsNullOrEmpty(deal.Договор.Номер)) Then
                    tmpPropertiesStr.AppendFormat("<number_dogovor>" & deal.Договор.Номер & "</number_dogovor>" & "\r\n")
                Else
                    tmpPropertiesStr.AppendFormat("<number_dogovor>____________</number_dogovor>" & "\r\n")
                End If

                If (Not String.IsNullOrEmpty(deal.Договор.Дата)) Then
                    tmpPropertiesStr.AppendFormat("<date_dogovor>" & deal.Договор.Дата & " г." & "</date_dogovor>" & "\r\n")
                Else
                    tmpPropertiesStr.AppendFormat("<date_dogovor>__.__.____ г.</date_dogovor>" & "\r\n")
                End If
                ' Исполнение entries are counted by their Приходящие flag. When either count
                ' exceeds one, BuildDealDescription is called with True, otherwise with False. For
                ' example, two incoming entries and one other entry give True.
                If deal.Исполнение.Count = 0 Then
                    tmpPropertiesStr.AppendFormat("<transfer_info>________________________</transfer_info>" & "\r\n")
                Else
                    Dim str_PriToDeb As String = String.Empty
                    Dim countPri As Integer = 0
                    Dim countToDeb As Integer = 0
                    For Each it In deal.Исполнение
                        If it.Приходящие = True Then
                            countPri += 1
                        Else
                            countToDeb += 1

                        End If
                    Next

                    If (countToDeb <= 1) AndAlso (countPri <= 1) Then
                        str_PriToDeb = BuildDealDescription(deal, False)
                    ElseIf (countToDeb > 1) OrElse (countPri > 1) Then
                        str_PriToDeb = BuildDealDescription(deal, True)
                    End If
                    tmpPropertiesStr.Append("<transfer_info>" & str_PriToDeb & "</transfer_info>" & "\r\n")
                End If
                partyInfoProp.value = tmpPropertiesStr.ToString
            Else
                tmpPropertiesStr.AppendFormat("<name>________________</name>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<inn>________________</inn>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<address>________________</address>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<name_tp>____________</name_tp>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<name_rp>____________</name_rp>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<name_dp>____________</name_dp>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<name_dogovor>____________</name_dogovor>" & "\r\n")
                tmpPropertiesStr.AppendFormat("<number_dogovor>________________</number_dogovor>" & "\r\n")
                Dim tmpDate As String = "__.__.____ г."
                tmpPropertiesStr.AppendFormat("<date_dogovor>" & tmpDate & "</date_dogovor>" & "\r\n")

                tmpPropertiesStr.AppendFormat("<transfer_info>________________</transfer_info>" & "\r\n")
                partyInfoProp.value = tmpPropertiesStr.ToString
            End If
            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
        ElseIf logOper = ConvertLongToGuid(215) Then

            ' The fee formula inputs come from four cached properties. A missing row or a value
            ' that fails to parse falls back to 0 for balance price, employer count and security
            ' level, and to 1.0 for the territory factor.
            Dim balancePrice As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorbalanceprice")
            Dim deptorbalanceprice As Double = 0.0
            If balancePrice IsNot Nothing Then
                Try
                    deptorbalanceprice = Convert.ToDouble(StringUtil.ParseCurrency(balancePrice.value))
                Catch
                    deptorbalanceprice = 0.0
                End Try
            End If

            Dim empl As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptoremployer")
            Dim deptoremployer As Integer = 0
            If empl IsNot Nothing Then
                Try
                    deptoremployer = StringUtil.ParseInt(empl.value)
                Catch
                    deptoremployer = 0
                End Try
            End If


            Dim SecurityLevelKoeff As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorterritoryfactor")
            Dim deptorterritoryfactor As Double = 1.0
            If SecurityLevelKoeff IsNot Nothing Then
                Try
                    ' Double.Parse uses the current culture, so a value such as "1,5" parses only
                    ' where the comma is the decimal separator. A failure yields 1.0.
                    deptorterritoryfactor = Double.Parse(SecurityLevelKoeff.value)
                Catch
                    deptorterritoryfactor = 1.0
                End Try
            End If

            Dim securLevelStr As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deptorsecuritylevel")
            Dim secldc As DBCommon.SecurityLevels = 0
            If securLevelStr IsNot Nothing Then
                Try
                    secldc = SecurityLevelByName(securLevelStr.value)
                Catch
                    secldc = 0
                End Try
            End If

            ' feeformula is not checked for Nothing, so the template must define it. Its value
            ' becomes the XML returned by GetManagerFeeFormulaXml for the four inputs.
            Dim feeProp As InternalDS.PropsRow = PropsBO.FindPropsRow(_generationContext.paramCache.Props, "feeformula")
            feeProp.value = ManagerFee.Instance.GetManagerFeeFormulaXml(New ManagerFee.Input(deptorbalanceprice, deptoremployer,
                                                                                             deptorterritoryfactor, secldc))
            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, False)
        Else
            ' All other actions generate one document from the cache. This is the only call that
            ' passes the cbAddManagerSign state to GenerateDocument; every other call passes
            ' False.
            Call GenerateDocument(logOper, log, "", "", False, Nothing, False, cbAddManagerSign.Checked)
        End If

        ' The action report is rebuilt from the procedure and action ids after generation unless
        ' chkDone is checked. Paths that leave the method early skip this step.
        If Not chkDone.Checked Then
            txtActionReport.Text = OMGenerator.GenerateActionReport(_procedureId, ActionId)
        End If
    End Sub

End Class
End Namespace
