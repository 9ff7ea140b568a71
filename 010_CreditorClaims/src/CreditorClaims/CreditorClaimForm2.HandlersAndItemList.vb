' Event handlers and list builders for the creditor claim form. They cover an owner-drawn
' document-type combo with an overflow tooltip, the co-owner delete button, opening the court
' basis document, requesting an EGRUL extract, and confirming non-voting claims. The
' IExternalCreditor members pass through search-settings JSON from CreditorContactMapper.
' LoadItemList and LoadManagerItems both append rows to _itemInfos and share _itemListData, so
' LoadManagerItems must run after LoadItemList. It continues the numbering from _itemInfos.Count
' and, outside Monitoring and Adjournment procedures, reuses the rows LoadItemList fetched.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common.Dialog
Imports GALRIRIX.GARTARO.Model
Imports System.IO

Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports Interop.Datamart


Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form
    Implements IExternalCreditor


#Region "Public/Private Properties"

#End Region

    ''' <summary>
    ''' Draws each combo entry by hand and, for the selected entry, shows the full text in a tooltip
    ''' when its estimated width exceeds the combo width. The width is estimated as character count
    ''' times the font size in points, not measured. For example, 20 characters at 9 pt give 180,
    ''' which exceeds a combo 150 pixels wide, so the tooltip appears.
    ''' </summary>
    Private Sub DrawClaimDocumentItem(sender As Object, e As DrawItemEventArgs) Handles cmbClaimDocumentType.DrawItem
        e.DrawBackground()
        ' Index is -1 when there is no item to draw; background and focus rectangle are still
        ' painted so the control stays consistent.
        If e.Index >= 0 Then
            Dim provider As String = CStr(cmbClaimDocumentType.Items(e.Index))
            Using textBrush As New SolidBrush(e.ForeColor)
                e.Graphics.DrawString(provider, cmbClaimDocumentType.Font, textBrush, e.Bounds)
            End Using
            ' The tooltip is only shown or hidden for the selected state; non-selected items leave
            ' any visible tooltip alone.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                Dim length As Integer = provider.Length
                Dim textSize As Integer = 0
                If length > 0 Then textSize = length * CInt(cmbClaimDocumentType.Font.SizeInPoints)
                If textSize > cmbClaimDocumentType.Width Then
                    ' The tooltip text comes from GetItemText, which honours the combo's display
                    ' formatting, while the width estimate used the raw CStr value.
                    Dim strProviderName As String = cmbClaimDocumentType.GetItemText(cmbClaimDocumentType.Items(e.Index))
                    ' Places the tooltip 5 pixels below the item being drawn.
                    ToolTip1.Show(strProviderName, cmbClaimDocumentType, e.Bounds.Left, e.Bounds.Bottom + 5)
                Else
                    ToolTip1.Hide(cmbClaimDocumentType)
                End If
            End If
        End If
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Closes any tooltip left open by the DrawItem handler once the mouse leaves the combo.
    ''' </summary>
    Private Sub HideDocumentTypeToolTip(sender As Object, e As EventArgs) Handles cmbClaimDocumentType.MouseLeave
        ToolTip1.Hide(Me.cmbClaimDocumentType)
    End Sub

    ''' <summary>
    ''' Enabled only when the list has items, one is selected and the claim is not archived; reads
    ''' the first CreditorClaim row, so that table needs at least one row here.
    ''' </summary>
    Private Sub UpdateDeleteCoOwnerState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCoOwners.SelectedIndexChanged
        Dim isArchive = _registryData.CreditorClaim(0).is_archive
        btnDelCoOwner.Enabled = (lstCoOwners.Items.Count > 0) AndAlso (lstCoOwners.SelectedIndex > (-1)) AndAlso Not isArchive
    End Sub

    ''' <summary>
    ''' Selecting the whole amount on click lets a typed value replace it instead of being inserted
    ''' into it.
    ''' </summary>
    Private Sub SelectAllClaimSum(sender As Object, e As EventArgs) Handles txtClaimSumKop.Click
        txtClaimSumKop.SelectAll()
    End Sub

    ''' <summary>
    ''' Opens the first court document attached to the case book, trying its stored path as is and
    ''' then prefixed with the AFM root folder. It warns instead when no document, path or file
    ''' exists.
    ''' </summary>
    Private Sub OpenCourtDocument(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOpenReasonDoc.LinkClicked
        Dim courtDocs As CourtDocumentsDS = CourtDocumentsBO.GetCourtDocumentByCaseBookId(_caseBookId)
        If (courtDocs.CourtDocuments.Count = 0) Then
            Alert.Warning(Me, "Невозможно выполнить операцию, так как нет прикреплённого документа основания")
            Return
        End If

        Dim courtDocument As CourtDocumentsDS.CourtDocumentsRow = courtDocs.CourtDocuments(0)
        ' The null test must come first because reading a null column of a typed DataSet row
        ' throws; OrElse keeps the second check from running in that case.
        If courtDocument.Isfile_pathNull OrElse String.IsNullOrEmpty(courtDocument.file_path) Then
            Alert.Warning(Me, "Невозможно выполнить операцию, так как путь до документа основания отсутствует или пуст")
            Return
        End If

        Dim alternativeDocumentPath As String
        ' Plain concatenation with no separator handling. A root of D:\AFM and a stored path of
        ' \docs\a.pdf give D:\AFM\docs\a.pdf, so the stored path must supply the leading separator
        ' if the root lacks a trailing one.
        alternativeDocumentPath = Settings.Instance.AFMRoot & courtDocument.file_path

        If (File.Exists(courtDocument.file_path)) Then
            ' Process.Start on a document path opens it in the application associated with its
            ' file type.
            Process.Start(courtDocument.file_path)
        ElseIf (File.Exists(alternativeDocumentPath)) Then
            Process.Start(alternativeDocumentPath)
        Else
            Alert.Warning(Me, "Невозможно выполнить операцию, так как нет прикреплённого документа основания")
        End If

    End Sub

    ''' <summary>
    ''' When the entry date is not valid on entering the field and the include option is checked,
    ''' the date of the include reason is copied in as a default.
    ''' </summary>
    Private Sub ValidateDateIn(sender As Object, e As EventArgs) Handles mtbDateIn.GotFocus
        If Not ValidationContext.DateIsValid(Me.mtbDateIn, False) Then
            If (Me.cbInclude.Checked) Then Me.mtbDateIn.Text = Me.mtbDateIncludeReason.Text
        End If
    End Sub

    ''' <summary>
    ''' Asks the EGRUL service for an extract on the creditor contact and saves it into the
    ''' procedure's storage folder. Expired support, or a contact that is a person, ends the handler
    ''' before the Datamart statistic is sent. Every other path, including missing identifiers or no
    ''' data found, still records it.
    ''' </summary>
    Private Sub RequestEgrulExtract(sender As Object, e As EventArgs) Handles btnExtractFromEGRUL.Click
        Dim timeSupport As SupportInfo = New SupportInfo()
        If timeSupport.MaxSupportDate < Date.Now Then
            Dim frmTimeIsOutofSupport As SupportRequiredForm = New SupportRequiredForm()
            frmTimeIsOutofSupport.StartPosition = FormStartPosition.CenterParent
            frmTimeIsOutofSupport.ShowDialog(Me)
            Return
        End If

        Dim contactRow As ContactDS.ContactRow

        ' With no contact known yet, the contact is taken from the claim's registry record and
        ' stored in ContactId, so later clicks skip this lookup.
        If ContactId = System.Guid.Empty Then
            Dim registryDS As CreditorRegistryDS = New CreditorRegistryDS
            CreditorRegistryBO.GetById(_registryData.CreditorClaim(0).registry_id, registryDS, Nothing)

            If registryDS.CreditorRegistry.Count > 0 Then
                ContactId = registryDS.CreditorRegistry(0).contact_id
            End If
        End If

        contactRow = ContactBO.GetById(ContactId, Nothing).Contact(0)

        ' Only non-person contacts qualify; a person contact stops here.
        If contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
            Alert.Info(Me, "Выписка из ЕГРЮЛ доступна только для предприятий")
            Return
        End If

        Dim ogrn = String.Empty
        Dim inn = String.Empty
        Dim shortName = String.Empty

        If (Not contactRow.IsogrnNull) Then
            ogrn = contactRow.ogrn
        End If

        If (Not contactRow.IsinnNull) Then
            inn = contactRow.inn
        End If

        If (Not contactRow.IsshortnameNull) Then
            shortName = contactRow.shortname
        End If

        ' A missing or empty short name falls back to the contact's full name, which becomes the
        ' name passed with the extract.
        If String.IsNullOrEmpty(shortName) Then
            shortName = contactRow.ContactFullName
        End If

        ' At least one of INN and OGRN is required. With only INN present the user is warned that
        ' the result may be imprecise, but the request still proceeds.
        If (String.IsNullOrEmpty(ogrn) AndAlso String.IsNullOrEmpty(inn)) Then
            Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ИНН или ОГРН")
        Else
            If (String.IsNullOrEmpty(ogrn)) Then Alert.Info(Me, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            Dim saveFolderPath As String
            saveFolderPath = FileStorageBO.GetProcedureFolderPath(_claimContext.GARTAROState.DebtorID, _claimContext.GARTAROState.ProcedureID)

            ' A False result means the service found nothing for the given identifiers.
            If Not ExtractFromEGRUL.GenerateExtract(inn, ogrn, saveFolderPath, shortName) Then
                Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & vbCrLf &
                           "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End If

        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.ConsolidateClaimEGRUL)

    End Sub

#Region "IExternalCreditor"
    ''' <summary>
    ''' Each IExternalCreditor member returns the matching search-settings JSON from
    ''' CreditorContactMapper unchanged.
    ''' </summary>
    Public Function GetProbiliEgripOptions() As String Implements IExternalCreditor.GetProbiliEgripOptions
        Return CreditorContactMapper.GetEgripSearchSettingsJson()
    End Function

    Public Function GetProbiliCounterpartyOptions() As String Implements IExternalCreditor.GetProbiliCounterpartyOptions
        Return CreditorContactMapper.GetSearchSettingsJson()
    End Function

    Public Function GetRbnkBankOptions() As String Implements IExternalCreditor.GetRbnkBankOptions
        Return CreditorContactMapper.GetBankSearchSettingsJson()
    End Function

    Public Function GetRbnkBranchOptions() As String Implements IExternalCreditor.GetRbnkBranchOptions
        Return CreditorContactMapper.GetFilialSearchSettingsJson()
    End Function
#End Region

    ''' <summary>
    ''' Asks for confirmation only when the box becomes checked and _isClaimNotVote is set;
    ''' cancelling unchecks it. That raises this event again with Checked False, so the prompt does
    ''' not repeat.
    ''' </summary>
    Private Sub WarnNonVotingClaim(sender As Object, e As EventArgs) Handles chbClaimIsNotVote.CheckedChanged
        If chbClaimIsNotVote.Checked AndAlso _isClaimNotVote Then
            If Not Alert.OkCancel(Me, "Размер данного требования не будет учтен при подсчете голосов в собрании кредиторов на основании п. 23 Постановления Пленума Верховного Суда РФ от 13.10.2015 № 45") Then
                chbClaimIsNotVote.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the legal basis for the voting restriction while hovering over the checkbox.
    ''' </summary>
    Private Sub ShowNonVotingTip(sender As Object, e As EventArgs) Handles chbClaimIsNotVote.MouseHover
        ToolTipForChbClaimIsNotVote.Show("Участие в первом собрании кредиторов в " & vbCrLf & "процедуре РД возможно при" & vbCrLf & " своевременном предъявлении требования." & vbCrLf & "Основание п. 2 ст. 213.8 Закона о " & vbCrLf & "банкротстве и п. 23 Постановления " & vbCrLf & "Пленума Верховного Суда РФ от " & vbCrLf & "13.10.2015 № 45", Me.chbClaimIsNotVote)
    End Sub

    ''' <summary>
    ''' Fetches the claim's items into _itemListData and appends one ItemInfo per row to _itemInfos,
    ''' numbered from 1 in row order. The description depends on the item's group. For a
    ''' user-defined group, the group's parent is used to pick the case; system groups are matched
    ''' directly. Groups outside both cases get an empty description. _itemInfos is not cleared, so
    ''' repeated calls add rows again.
    ''' </summary>
    Private Sub LoadItemList()
        Dim num As Integer = 0
        Dim serializerForSetIteminfo As New Web.Script.Serialization.JavaScriptSerializer

        _itemListData = ItemListBO.GetByClaimId(ClaimId)

        For Each item As ItemListDS.ItemListRow In _itemListData.ItemList
            num += 1

            Dim itemId As Guid = item.item_id
            Dim groupName As String = item.g_name
            Dim sum As Double = item.price_permanent
            Dim description As String = String.Empty
            Dim itemName As String = item.name
            Dim groupParentId As Guid = item.group_id
            If Not DBCommon.IsSystemGroup(item.group_id) Then groupParentId = ItemGroupBO.GetById(item.group_id).ItemGroup(0).parent_group_id

            Dim info As ItemInfo.ItemInfo

            ' Descriptions follow one pattern: the first fragment starts with a capital, and each
            ' later fragment is joined with ", " in lower case. An inventory number 12 and
            ' cadastral number 77:01 give "Инв. № 12, кадастровый № 77:01".
            Select Case groupParentId.ToString
                Case DBCommon.GetGuid(DBCommon.SystemItemGroups.RealestateGroup).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.Realestate).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.Plot).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.House).ToString
                    If Not item.Isinventory_numberNull Then description = description + "Инв. № " & item.inventory_number 'Инвентарный номер
                    ' Without JSON only the inventory number, if any, is shown for real estate.
                    If item.IsjsonNull Then Exit Select
                    Dim realEstateInfo As RealEstateInfo = serializerForSetIteminfo.Deserialize(Of RealEstateInfo)(item.json)
                    If Not String.IsNullOrEmpty(realEstateInfo.KadastrNumber) Then description += IIf(description = "", "Кадастровый № " + realEstateInfo.KadastrNumber, ", кадастровый № " + realEstateInfo.KadastrNumber)
                    ' An area equal to Nothing, the default value of its type, is left out.
                    If Not realEstateInfo.SquareObject = Nothing Then
                        Dim sq As String = realEstateInfo.SquareObject.ToString() & " кв. м."
                        description += IIf(description = "", "Площадь " & sq, ", площадь " & sq)
                    End If
                    If Not String.IsNullOrEmpty(realEstateInfo.Address) Then description += IIf(description = "", realEstateInfo.Address.ToString(), ", " + realEstateInfo.Address.ToString())
                ' Vehicle, equipment and furniture groups take their details from row columns
                ' rather than JSON.
                Case DBCommon.GetGuid(DBCommon.SystemItemGroups.GroupVehicle).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.Vehicle).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.shipVehicle).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.aircraftVehicle).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.computers).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.furnitures).ToString, DBCommon.GetGuid(DBCommon.SystemItemGroups.machineTool).ToString
                    'если инвентарного номера нет не выводим
                    If Not item.Isinventory_numberNull Then description = description + "Инв. № " & item.inventory_number 'Инвентарный номер
                    If Not item.Ismade_yearNull Then description += IIf(description = "", "Год выпуска: " + item.made_year.ToString(), ", год выпуска: " + item.made_year.ToString())
                    If Not item.IsquantityNull Then
                        ' The quantity is followed by the row's valuta text as its unit.
                        Dim quantity As String = item.quantity.ToString() + " " + item.valuta
                        description += IIf(description = "", quantity, ", " + quantity)
                    End If
            End Select

            info = New ItemInfo.ItemInfo
            info.Номер = num
            info.Наименование = itemName
            info.Группа = groupName
            ' Uses the permanent price of the row, converted to Decimal.
            info.Сумма = CDec(sum)
            info.Описание = description

            _itemInfos.Add(info)
        Next
    End Sub

    ''' <summary>
    ''' Appends items whose JSON names this claim as mortgagee. Numbering continues from the current
    ''' _itemInfos count: after three claim items, the first one added here is number 4. Only
    ''' Monitoring and Adjournment procedures fetch the manager's personal items by ManprocId.
    ''' Otherwise the rows left in _itemListData by LoadItemList are scanned.
    ''' </summary>
    Private Sub LoadManagerItems()
        Dim num As Integer = _itemInfos.Count
        Dim serializerForSetIteminfo As New Web.Script.Serialization.JavaScriptSerializer

        If _creditorIdentifier = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Monitoring) OrElse _creditorIdentifier = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Adjournment) Then
            _itemListData = ItemListBO.GetByManprocIdAndisPersonal(ManprocId)
        End If

        For Each item As ItemListDS.ItemListRow In _itemListData.ItemList
            ' Rows without JSON cannot carry a mortgagee and are skipped.
            If item.IsjsonNull Then Continue For
            ' JavaScriptSerializer turns nested JSON objects into nested Dictionary(Of String,
            ' Object), which the casts of mortgagee and address below rely on.
            Dim json As Dictionary(Of String, Object) = serializerForSetIteminfo.Deserialize(Of Dictionary(Of String, Object))(item.json)
            If json IsNot Nothing AndAlso json.ContainsKey("mortgagee") Then
                Dim mortgagee As Dictionary(Of String, Object) = CType(json("mortgagee"), Dictionary(Of String, Object))
                ' Compares against ClaimId.ToString(), the lowercase hyphenated Guid form, as an
                ' exact string match, so the JSON must hold the id in that same form.
                If mortgagee.ContainsKey("claimId") AndAlso mortgagee("claimId").Equals(ClaimId.ToString()) Then
                    num += 1

                    Dim itemId As Guid = item.item_id
                    Dim groupName As String = item.g_name
                    ' Unlike LoadItemList, the amount shown here is the manager's price.
                    Dim sum As Double = item.price_manager
                    Dim description As String = String.Empty
                    Dim itemName As String = item.name

                    Dim info As ItemInfo.ItemInfo
                    ' Matches the item's own group id against the personal item groups; no parent
                    ' lookup is done here.
                    Select Case item.group_id.ToString
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupRealEstate).ToString
                            ' Real estate shows the address text first, then cadastral number and
                            ' area, each skipped when missing or an empty string.
                            If json.ContainsKey("address") Then
                                Dim address As Dictionary(Of String, Object) = CType(json("address"), Dictionary(Of String, Object))
                                If address.ContainsKey("text") AndAlso Not (address("text").Equals(String.Empty)) Then
                                    description = description + address("text")
                                End If
                            End If
                            If json.ContainsKey("kadastr_number") AndAlso Not (json("kadastr_number").Equals(String.Empty)) Then description += IIf(description = "", "Кадастровый № " + json("kadastr_number"), ", кадастровый № " + json("kadastr_number"))
                            If json.ContainsKey("area") AndAlso Not (json("area").Equals(String.Empty)) Then description += IIf(description = "", "Площадь " + json("area"), ", площадь " + json("area"))
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupVehicle).ToString
                            If json.ContainsKey("marka") AndAlso Not (json("marka").Equals(String.Empty)) Then description = description + json("marka")
                            If json.ContainsKey("model") AndAlso Not (json("model").Equals(String.Empty)) Then description += IIf(description = "", json("model"), ", " + json("model"))
                            ' Types 4 and 5 show a colour; every other type shows gos_number
                            ' instead. Both depend on "type" being present and numeric. Type 5
                            ' with marka A, model B, colour C and identification number X gives
                            ' "A, B, C, VIN X".
                            If json.ContainsKey("type") AndAlso (CInt(json("type").ToString) = 5 OrElse CInt(json("type").ToString) = 4) Then
                                If json.ContainsKey("color") AndAlso Not (json("color").Equals(String.Empty)) Then
                                    description += IIf(description = "", json("color"), ", " + json("color"))
                                End If
                            End If
                            If json.ContainsKey("identification_number") AndAlso Not (json("identification_number").Equals(String.Empty)) Then description += IIf(description = "", "VIN " + json("identification_number"), ", VIN " + json("identification_number"))
                            If json.ContainsKey("type") AndAlso (CInt(json("type").ToString) <> 5 AndAlso CInt(json("type").ToString) <> 4) Then
                                If json.ContainsKey("gos_number") AndAlso Not (json("gos_number").Equals(String.Empty)) Then
                                    description += IIf(description = "", json("gos_number"), ", " + json("gos_number"))
                                End If
                            End If
                            If json.ContainsKey("year") AndAlso Not (json("year").Equals(String.Empty)) Then description += IIf(description = "", "Год выпуска: " + json("year"), ", год выпуска: " + json("year"))
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupParticipationInLegalEntities).ToString
                            ' The name is appended without a separator because it is always the
                            ' first fragment.
                            If json.ContainsKey("name") Then description += json("name")
                            ' Nominal amount and stock count follow the name, labelled in roubles
                            ' and pieces.
                            If json.ContainsKey("proportion_nominal") AndAlso Not (json("proportion_nominal").Equals(String.Empty)) Then
                                description += IIf(description = "", json("proportion_nominal") + " руб.", ", " + json("proportion_nominal") + " руб.")
                            End If
                            If json.ContainsKey("proportion_stock") AndAlso Not (json("proportion_stock").Equals(String.Empty)) Then
                                description += IIf(description = "", json("proportion_stock") + " шт.", ", " + json("proportion_stock") + " шт.")
                            End If
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupShare).ToString
                            ' Securities show the issuer first, then nominal value and quantity.
                            If json.ContainsKey("person_released_security") AndAlso Not (json("person_released_security").Equals(String.Empty)) Then
                                description += json("person_released_security")
                            End If
                            If json.ContainsKey("nominal") AndAlso Not (json("nominal").Equals(String.Empty)) Then
                                description += IIf(description = "", "Номинал " + json("nominal") + " руб.", ", номинал " + json("nominal") + " руб.")
                            End If
                            If json.ContainsKey("total") AndAlso Not (json("total").Equals(String.Empty)) Then
                                description += IIf(description = "", "Количество " + json("total") + " шт.", ", количество " + json("total") + " шт.")
                            End If
                        ' Buildings show only the address text.
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupBuilding).ToString
                            If json.ContainsKey("address") Then
                                Dim address As Dictionary(Of String, Object) = CType(json("address"), Dictionary(Of String, Object))
                                If address.ContainsKey("text") AndAlso Not (address("text").Equals(String.Empty)) Then
                                    description += address("text")
                                End If
                            End If
                        Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.GroupConstruction).ToString
                            ' Construction shows its name and then its cost in roubles.
                            If json.ContainsKey("name") AndAlso Not (json("name").Equals(String.Empty)) Then description += json("name")
                            If json.ContainsKey("cost") AndAlso Not (json("cost").Equals(String.Empty)) Then description += IIf(description = "", json("cost") + " руб.", ", " + json("cost") + " руб.")
                        ' Any other group falls back to the address text when the JSON has one.
                        Case Else 'Если ни один из справочников item_group_Id не совпадает
                            If json.ContainsKey("address") Then
                                Dim address As Dictionary(Of String, Object) = CType(json("address"), Dictionary(Of String, Object))
                                If address.ContainsKey("text") AndAlso Not (address("text").Equals(String.Empty)) Then
                                    description += address("text")
                                End If
                            End If
                    End Select

                    ' Builds the list row with the running number from above, so manager items
                    ' follow the claim items without gaps.
                    info = New ItemInfo.ItemInfo
                    info.Номер = num
                    info.Наименование = itemName
                    info.Группа = groupName
                    info.Сумма = CDec(sum)
                    info.Описание = description

                    _itemInfos.Add(info)
                End If
            End If
        Next
    End Sub

End Class
End Namespace
