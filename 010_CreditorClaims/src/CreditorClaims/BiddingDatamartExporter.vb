' Sends a user's chosen estate items to the data mart for bidding preparation.
' ExportSelectedObjects drives the flow: it checks the selection, loads the group-parent map and
' drops items whose group resolves to the cash or VAT system group. It then makes sure consent is
' recorded, signs in the data mart client to fetch trade organisers, and shows the settings dialog
' and a confirmation. On a yes it merges the chosen recipients into the stored item and debt
' records, opens the data transfer form set up only for the bidding send, and turns on the
' send-for-bidding flags for the user and the procedure. groupParents is instance state:
' LoadGroupParents fills it and IsPicturesGroup reads it, so it must be loaded before any
' filtering.
Imports System.Text
Imports log4net
Imports GALRIRIX.GARTARO.Data.ItemListDS
Imports GALRIRIX.GARTARO.CaseBook
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.DataExchange
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Domain
Imports gartaro.datamart
Imports Interop.Datamart
Imports Newtonsoft.Json

Namespace CreditorClaims
Public Class BiddingDatamartExporter

    ''' <summary>
    ''' Shared logger; in this class it only records failures while fetching the organiser list.
    ''' </summary>
    Private Shared log As ILog = LogManager.GetLogger(GetType(BiddingDatamartExporter))

    ''' <summary>
    ''' Ids of the cash and VAT system groups, resolved once per process. IsPicturesGroup compares a
    ''' row's resolved group against them.
    ''' </summary>
    Private Shared ReadOnly cashGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.Cash)
    Private Shared ReadOnly vatGroupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.VAT)

    ''' <summary>
    ''' The method ends early in three cases: nothing is selected, the settings dialog is cancelled,
    ''' or the confirmation is declined. In local DB mode it also returns after the recipients are
    ''' saved. Because UpdateObjectsRecipients runs before that local-DB check, recipient choices
    ''' are stored even when the transfer form is never shown.
    ''' </summary>
    Public Sub ExportSelectedObjects(state As GartaroState)
        If Not IsRowCheck(state) Then
            Alert.Warning(state.MainForm, "Чтобы начать подготовку конкурсной массы к торгам необходимо выбрать объекты в списке.")
            Return
        End If

        ' Загружаем соответствие групп объектов их родительским группам
        LoadGroupParents(state.ManProcId)

        Dim selectedRows As IEnumerable(Of ItemListRow) = Nothing

        ' OfType drops any selected rows that are not ItemListRow. The result is a lazy query, so
        ' it is evaluated again each time it is enumerated.
        selectedRows = state.SelectedRows.OfType(Of ItemListRow)()

        ' Remembers that the exclusion warning was already shown for the original selection, so
        ' the all-objects branch below does not show it a second time.
        Dim isSelectedAlertAboutZalogedObjects As Boolean = False

        If (selectedRows.Any(Function(row) IsPicturesGroup(row))) Then
            ' Если выбраны объекты групп "Денежные средства" или "НДС",
            ' показываем сообщение о том, что такие объекты не передаются на ПСМ
            AlertAboutExcludeGroupObjects(state.MainForm)
            isSelectedAlertAboutZalogedObjects = True
        End If

        ' Where is lazy, so IsPicturesGroup runs each time selectedRows is enumerated. It reads
        ' groupParents then, so the map must still hold this procedure's groups.
        selectedRows = selectedRows.Where(Function(row) Not IsPicturesGroup(row))
        ' If consent is missing or refused, the export ends here with no further message.
        If EnsureDataMartAccepted() Then
            Dim client As New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
            Dim recipients As New ExposureRecipients
            ' If authorisation fails, recipients.SelectedPro stays unset and the export goes on
            ' with an empty organiser list.
            If IsAccessDatamart(client) Then
                ' GetDatamartSelectedPro returns Nothing on error; ShowDatamartSettings treats
                ' that the same as an empty list.
                recipients.SelectedPro = GetDatamartSelectedPro(client)
            Else
                Alert.Warning(state.MainForm, "Ошибка авторизации на витрине данных. Список профессиональных организаторов торгов не будет загружен.")
            End If

            Dim exposure = ShowDatamartSettings(state, recipients, selectedRows)
            ' Nothing means the user cancelled the settings dialog.
            If exposure Is Nothing Then Return

            Dim controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)
            ' One statistic is sent for each chosen recipient kind, so both can be sent. The
            ' preparation statistic below is sent whenever the dialog was confirmed.
            If Not exposure.Recepients.Empty Then
                If exposure.Recepients.ToAll Then
                    controller.SendDatamartStatistic(DMStatisticSections.cTransferAllRecipients)
                End If

                If exposure.Recepients.ToSelectedPro AndAlso exposure.Recepients.SelectedPro IsNot Nothing AndAlso exposure.Recepients.SelectedPro.Count > 0 Then
                    controller.SendDatamartStatistic(DMStatisticSections.cTransferSelectedRecipients)
                End If
            End If

            controller.SendDatamartStatistic(DMStatisticSections.cSelloutPreparation)

            ' If the user chose all objects, the selection is replaced by every row in the grid's
            ' data source and filtered again. The warning appears only if the original selection
            ' did not already trigger it. The dialog's object count was based on the original
            ' selection.
            If exposure.IsSelectedAllObjects Then
                selectedRows = state.GridContentView.DataSource.Rows.OfType(Of ItemListRow)()
                If (selectedRows.Any(Function(row) IsPicturesGroup(row)) AndAlso Not isSelectedAlertAboutZalogedObjects) Then
                    ' Если выбраны объекты групп "Денежные средства" или "НДС",
                    ' показываем сообщение о том, что такие объекты не передаются на ПСМ
                    AlertAboutExcludeGroupObjects(state.MainForm)
                End If
                selectedRows = selectedRows.Where(Function(row) Not IsPicturesGroup(row))
            End If

            ' Declining the confirmation saves nothing. The yes statistic is sent only on
            ' acceptance.
            If ShowAcceptDataFormDateMart(state.MainForm, exposure.Recepients, selectedRows) Then
                controller.SendDatamartStatistic(DMStatisticSections.cSelloutYes)
                UpdateObjectsRecipients(selectedRows, exposure.Recepients, state.ManProcId)

                ' In local DB mode the transfer form is skipped, and the user and procedure
                ' send-for-bidding flags are left unchanged.
                If Settings.Instance.IsLocalDB Then
                    Alert.Warning(state.MainForm, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
                    Return
                End If
                PassToPSM(state)

                ' Включаем передачу конкурсной массы для торгов в настройках обмена пользователя
                SendFinStateDebtor(GartaroState.CurrentUser.Id)
                ' обновление "контрольной точки" после отправки пользователем в PSM с помощью "передача данных в ПСМ для подготовки к торгам"
                UpdatePSMCheckpoint(state.ManProcId)
                ' Refresh reloads the view so it shows the updated recipient data.
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If
        End If
    End Sub

    ' Проверяет, выбраны ли объекты для перевода на ПСМ
    Private Function IsRowCheck(state As GartaroState) As Boolean
        ' Only the first selected row is checked. If that row is not an ItemListRow, or has an
        ' empty item_id, the result is "no selection" even when later rows are real items.
        If (state.SelectedRows Is Nothing) Then Return False
        If (state.SelectedRows.Count = 0) Then Return False
        Dim row As ItemListRow = TryCast(state.SelectedRows(0), ItemListRow)
        If (row Is Nothing) Then Return False
        Return row.item_id <> Guid.Empty
    End Function

    ' Проверяет, дано ли согласие на передачу данных на Витрину данных
    Public Function EnsureDataMartAccepted() As Boolean
        Dim result As Boolean = False
        ' Reads the first ManagerDataExchange record for the current manager. If there is no
        ' record, the result is False and the user is never asked. Only an acceptance is saved, so
        ' a refusal brings the prompt back on the next export.
        Dim dt As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(GartaroState.Manager_ID)
        If dt.ManagerDataExchange.Count > 0 Then
            result = dt.ManagerDataExchange(0).is_accept_data_mart
            If Not result Then
                result = AcceptDatamart()
                If result Then
                    ManagerDataExchangeBO.UpdateIsAcceptDatamart(GartaroState.Manager_ID, result)
                End If
            End If
        End If
        Return result
    End Function

    ' Запрашивает у пользователя согласие на использование Витрины данных
    Private Function AcceptDatamart() As Boolean
        Dim result As Boolean = False
        ' The dialog is disposed by Using. The result is True only when the dialog closes with OK
        ' and its acceptance flag is set; any other close gives False.
        Using dataMart As New DataMartAcceptanceDialog
            If dataMart.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                result = dataMart.IsAcceptDatamart
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Password sign-in is used when the helper reports it is possible; otherwise token sign-in
    ''' uses the license id and contract number. A failed password attempt does not fall back to the
    ''' token path.
    ''' </summary>
    Private Function IsAccessDatamart(ByVal client As gartaro.datamart.Client) As Boolean
        Dim datamartAuthHelper As New DatamartAuthHelper(DB.g_Connection)
        Dim managerId = GartaroState.Manager_ID
        If datamartAuthHelper.CanAuthByPassword(managerId) Then
            If datamartAuthHelper.TryAuthByPassword(client, managerId) Then
                Return True
            End If
        Else
            Dim license = LicenseService.License.license_id
            Dim contractNumber = LicenseService.ContractNumber
            If datamartAuthHelper.TryAuthByTokenWithManagerData(client, managerId, license, contractNumber) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Any exception is logged and swallowed, and the method returns Nothing. A network or API
    ''' failure therefore leaves the organiser list empty instead of stopping the export.
    ''' </summary>
    Private Function GetDatamartSelectedPro(client As gartaro.datamart.Client) As List(Of ExposureRecipientPro)
        Try
            Return client.GetExposureRecipientProList()
        Catch ex As Exception
            log.Error("Ошибка при получении списка организаторов торгов", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pairs the recipients entered in the settings dialog with whether the user asked to export
    ''' every grid object rather than only the selection.
    ''' </summary>
    Private Class ExposureResult
        Public Property Recepients As ExposureRecipients
        Public Property IsSelectedAllObjects As Boolean
    End Class
    ' Показывает настройки для передачи на Витрину Данных
    Private Function ShowDatamartSettings(ByVal state As GartaroState, ByVal recipients As ExposureRecipients, rows As IEnumerable(Of ItemListRow)) As ExposureResult
        ' The settings are seeded with the fetched organisers, or with an empty list so the form
        ' never receives Nothing. for_start is always True on this path.
        Dim exposureSettings As New Exposure_settings

        If recipients.SelectedPro IsNot Nothing AndAlso recipients.SelectedPro.Count > 0 Then
            exposureSettings.recipients = recipients.SelectedPro
        Else
            exposureSettings.recipients = New List(Of ExposureRecipientPro)
        End If

        exposureSettings.for_start = True
        Dim manSettings As ExposureResult = Nothing
        Dim saveRecepirnts As New ExposureRecipients
        Using f As New FormExposureSettings
            f.Settings = exposureSettings
            f.ProcedureName = state.DebtorName
            ' rows.Count enumerates the lazy filter, so the form shows the count after cash and
            ' VAT items were removed.
            f.CountOfSelectedObjects = rows.Count
            If f.ShowDialog(state.MainForm) = DialogResult.OK Then

                ' DataSave fills saveRecepirnts with the form's choices. A result object is built
                ' only on OK; otherwise the function returns Nothing.
                f.DataSave(saveRecepirnts)
                manSettings = New ExposureResult
                manSettings.Recepients = saveRecepirnts
                manSettings.IsSelectedAllObjects = f.IsSelectedAllObjects
            Else
                saveRecepirnts = Nothing
            End If
        End Using

        Return manSettings
    End Function

    ' Запрашивает подтверждение передачи данных
    Private Function ShowAcceptDataFormDateMart(ByVal owner As Form, ByVal recipients As ExposureRecipients, ByVal rows As IEnumerable(Of ItemListRow)) As Boolean
        Dim str As String = String.Empty
        Const MaxCountObject As Integer = 5
        Dim CountSelectedObject = rows.Count
        ' Above five objects the text is a short summary with counts; otherwise every object is
        ' listed. For example, seven rows of which two have a non-empty claim_id give
        ' CountSelectedObject 7 and CtbCount 2.
        If CountSelectedObject > MaxCountObject Then
            ' Pledged items are counted here by claim_id, not by the SelectedGroupExist group test
            ' that UpdateObjectsRecipients uses.
            Dim CtbCount = rows.Where(Function(row) Not row.Isclaim_idNull AndAlso row.claim_id <> Guid.Empty).Count
            str = GetConfirmTextPlural(recipients, CountSelectedObject, CtbCount)
        Else
            str = GetConfirmText(recipients, rows)
        End If

        Dim title As String = "Подтверждение передачи данных об объектах конкурсной массы"
        Return Alert.YesNo(owner, str, title)
    End Function

    ' Если общее количество выбранных объектов превышает 5, то формируем сокращенный текст подтверждения передачи
    Private Function GetConfirmTextPlural(recipients As ExposureRecipients, CountObject As Integer, CtbCount As Integer) As String
        ' Builds the recipient phrase, then the object count, then an optional pledged count in
        ' parentheses, then a blank line and the question. GetWordEnding chooses one of the three
        ' supplied word forms according to the count.
        Dim str As StringBuilder = New StringBuilder
        FromDatamartToStringBuilder(str, recipients)
        Dim TitleNumberWord As String = StringUtils.GetWordEnding(CountObject, "", "о", "о")
        Dim TitleObjectWord As String = StringUtils.GetWordEnding(CountObject, "объект", "объекта", "объектов")
        str.AppendFormat("выбран{0} {1} {2}", TitleNumberWord, CountObject, TitleObjectWord)
        If CtbCount > 0 Then
            Dim TitleCtbObjectWord As String = StringUtils.GetWordEnding(CtbCount, "залоговый объект", "залоговых объекта", "залоговых объектов")
            str.Append(" ")
            str.AppendFormat("(в том числе {0} {1}). ", CtbCount, TitleCtbObjectWord)
        Else
            str.Append(". ")
        End If
        str.AppendLine()
        str.AppendLine()
        str.Append("Продолжить передачу данных?")
        Return str.ToString

    End Function

    ' Формирует текст подтверждения со списком передаваемых объектов
    Private Function GetConfirmText(recipients As ExposureRecipients, rows As IEnumerable(Of ItemListRow)) As String
        ' Builds a numbered list. Each entry shows the name, the quantity with its unit unless the
        ' row is in the SelectedGroupExist group, the formatted estimate, and a pledge marker when
        ' claim_id is set. Entries end with ";" except the last, which ends with ".".
        Dim str As StringBuilder = New StringBuilder
        FromDatamartToStringBuilder(str, recipients)
        str.AppendLine()
        str.AppendLine()
        Dim guidSelectedGroupExist As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.SelectedGroupExist)
        Dim n As Integer = 0
        Dim total As Integer = rows.Count
        For Each objectThing As ItemListRow In rows
            n = n + 1
            str.AppendFormat("{0}. ", n)

            If Not String.IsNullOrEmpty(objectThing.name) Then
                ' A 60-character name is cut to its first 50 characters followed by "..".
                If objectThing.name.Length > 50 Then
                    str.AppendFormat("{0}..", objectThing.name.Substring(0, 50))
                Else
                    str.AppendFormat("{0}", objectThing.name)
                End If
            Else
                str.Append("без названия")
            End If
            If Not objectThing.IsquantityNull() AndAlso objectThing.quantity > 0 _
            AndAlso Not objectThing.group_id = guidSelectedGroupExist Then
                str.AppendFormat(" в кол. {0}", objectThing.quantity)
                If Not String.IsNullOrEmpty(objectThing.valuta) Then
                    ' Trailing dots are trimmed before one dot is appended, so a unit that already
                    ' ends in a dot still gets exactly one.
                    str.AppendFormat(" {0}.", objectThing.valuta.TrimEnd("."c))
                End If
            End If
            str.Append(", ")
            ' A null estimate is shown as zero.
            Dim priceEstimation As Double = 0
            If Not objectThing.Isprice_estimationNull Then
                priceEstimation = objectThing.price_estimation
            End If
            str.AppendFormat("оценочная стоимость {0} руб", StringUtils.FormatCurrency(priceEstimation))

            If Not objectThing.Isclaim_idNull() AndAlso objectThing.claim_id <> Guid.Empty Then
                str.Append(" (объект в залоге)")
            End If

            ' total comes from a separate rows.Count. The last entry gets "." only if both
            ' enumerations of rows return the same items.
            If n < total Then
                str.AppendLine(";")
            Else
                str.AppendLine(".")
            End If
        Next

        str.AppendLine()
        str.Append("Продолжить передачу данных?")
        Return str.ToString
    End Function

    ''' <summary>
    ''' ToAll takes precedence. With ToSelectedPro and a non-empty list, the organiser names are
    ''' quoted and comma-separated. Every branch ends with a space, so the caller's text continues
    ''' on the same line.
    ''' </summary>
    Private Sub FromDatamartToStringBuilder(ByRef str As StringBuilder, recipients As ExposureRecipients)
        str.Append("Для передачи на Витрину данных ПАУ")
        If recipients.ToAll Then
            str.Append(", всем заинтересованным лицам, ")
        ElseIf (recipients.ToSelectedPro AndAlso recipients.SelectedPro.Count > 0) Then
            str.Append(", лицам, оказывающим услуги по подготовке ")
            str.Append("и проведению торгов на платной основе: ")
            For i As Integer = 0 To recipients.SelectedPro.Count - 1
                Dim pro As ExposureRecipientPro = recipients.SelectedPro(i)
                str.AppendFormat("""{0}""", pro.name)
                If i < recipients.SelectedPro.Count - 1 Then str.Append(", ")
            Next

            str.Append(" ")
        Else
            str.Append(" ")
        End If
    End Sub

    ' Новая логика определения получателей
    Private Sub UpdateObjectsRecipients(rows As IEnumerable(Of ItemListRow), recepient As ExposureRecipients, manprocId As Guid)
        ' Rows are split by group: rows in the SelectedGroupExist group update debt records, and
        ' all other rows update item records. Both results are lazy filters over rows.
        Dim itemListPicksZaloged As IEnumerable(Of ItemListRow) = GetItemListRowPicksZaloged(rows)
        Dim itemListPicksNonZaloged As IEnumerable(Of ItemListRow) = GetItemListRowPicksNonZaloged(rows)

        If itemListPicksZaloged.Any Then
            UpdateDebtRecepients(itemListPicksZaloged, recepient, manprocId)
        End If

        If itemListPicksNonZaloged.Any Then
            UpdateItemRecepients(itemListPicksNonZaloged, recepient, manprocId)
        End If
    End Sub

    ''' <summary>
    ''' Loads every debt recipient row for the procedure and handles the rows whose ID matches an
    ''' item_id in the given rows. It merges the stored recipients with the new ones and saves the
    ''' whole table in one call. The merge only widens flags and never clears them. JSON is
    ''' rewritten only when the merged list is non-empty; otherwise the stored JSON is kept.
    ''' </summary>
    Private Sub UpdateDebtRecepients(rows As IEnumerable(Of ItemListRow), recepient As ExposureRecipients, manprocId As Guid)
        Dim debtors As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable = Nothing
        debtors = DeptorDebtsBO.GetRecepientsInfoByManprocId(manprocId)

        If debtors.Count = 0 Then Return

        For Each debtor As ItemsForBiddingDS.DebtorsDebtRecepientsRow In debtors
            If rows.FirstOrDefault(Function(row) row.item_id = debtor.ID) IsNot Nothing Then
                Dim recepientDebtor As New ExposureRecipients
                recepientDebtor.ToAll = debtor.recepients_to_all
                recepientDebtor.ToSelectedPro = debtor.recepients_to_pro
                If Not String.IsNullOrEmpty(debtor.recepient_pro_json) Then
                    recepientDebtor.SelectedPro = JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(debtor.recepient_pro_json)
                End If
                SumRecepients(recepientDebtor, recepient)
                debtor.recepients_to_all = recepientDebtor.ToAll
                debtor.recepients_to_pro = recepientDebtor.ToSelectedPro
                If recepientDebtor.SelectedPro IsNot Nothing AndAlso recepientDebtor.SelectedPro.Count > 0 Then
                    debtor.recepient_pro_json = JsonConvert.SerializeObject(recepientDebtor.SelectedPro)
                End If
            End If
        Next

        DeptorDebtsBO.UpdateRecepientsInfo(debtors)
    End Sub

    ''' <summary>
    ''' A Nothing input gives an empty list, so the caller's .Any call is safe.
    ''' </summary>
    Private Function GetItemListRowPicksZaloged(rows As IEnumerable(Of ItemListRow)) As IEnumerable(Of ItemListRow)
        Dim result As IEnumerable(Of ItemListRow)
        If rows IsNot Nothing Then
            Dim groupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.SelectedGroupExist)
            result = rows.Where(Function(row) row.group_id = groupId)
        Else
            result = New List(Of ItemListRow)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Works like UpdateDebtRecepients, but on item recipient rows matched by item_id. Each stored
    ''' row is matched with a linear FirstOrDefault scan over the lazy rows query.
    ''' </summary>
    Private Sub UpdateItemRecepients(rows As IEnumerable(Of ItemListRow), recepient As ExposureRecipients, manprocId As Guid)
        Dim items As ItemsForBiddingDS.ItemsRecepientsDataTable = Nothing
        items = ItemListBO.GetRecepientsInfoByManprocId(manprocId)

        If items.Count = 0 Then Return

        For Each item In items
            If rows.FirstOrDefault(Function(row) row.item_id = item.item_id) IsNot Nothing Then
                Dim recepientItem As New ExposureRecipients
                recepientItem.ToAll = item.recepient_all
                recepientItem.ToSelectedPro = item.recepient_pro
                If Not String.IsNullOrEmpty(item.recepient_pro_json) Then
                    recepientItem.SelectedPro = JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(item.recepient_pro_json)
                End If
                SumRecepients(recepientItem, recepient)
                item.recepient_all = recepientItem.ToAll
                item.recepient_pro = recepientItem.ToSelectedPro
                If recepientItem.SelectedPro IsNot Nothing AndAlso recepientItem.SelectedPro.Count > 0 Then
                    item.recepient_pro_json = JsonConvert.SerializeObject(recepientItem.SelectedPro)
                End If
            End If
        Next
        ItemListBO.UpdateRecepientsInfo(items)
    End Sub

    ''' <summary>
    ''' The complement of GetItemListRowPicksZaloged: every row outside the SelectedGroupExist
    ''' group, or an empty list for Nothing.
    ''' </summary>
    Private Function GetItemListRowPicksNonZaloged(rows As IEnumerable(Of ItemListRow)) As IEnumerable(Of ItemListRow)
        Dim result As IEnumerable(Of ItemListRow)
        If rows IsNot Nothing Then
            Dim groupId As Guid = DBCommon.GetGuid(DBCommon.SystemItemGroups.SelectedGroupExist)
            result = rows.Where(Function(row) row.group_id <> groupId)
        Else
            result = New List(Of ItemListRow)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Merges current into max by ORing the flags and adding organisers. For example, stored ToAll
    ''' False, ToSelectedPro True with [A], merged with new ToAll True, ToSelectedPro False with
    ''' [B], gives ToAll True, ToSelectedPro True and the list [A, B]. Organisers are added only
    ''' when the merged ToSelectedPro is True.
    ''' </summary>
    Private Sub SumRecepients(max As ExposureRecipients, current As ExposureRecipients)
        max.ToAll = max.ToAll Or current.ToAll
        max.ToSelectedPro = max.ToSelectedPro Or current.ToSelectedPro
        If max.ToSelectedPro AndAlso current.SelectedPro IsNot Nothing Then
            If max.SelectedPro Is Nothing Then max.SelectedPro = New List(Of ExposureRecipientPro)
            For Each pro In current.SelectedPro
                SumTradeOrganizer(max.SelectedPro, pro)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the organiser unless the list already has one with the same id and url. The same id
    ''' with a different url is added as a separate entry.
    ''' </summary>
    Private Sub SumTradeOrganizer(max As List(Of ExposureRecipientPro), current As ExposureRecipientPro)
        For Each MaxPro In max
            If MaxPro.id = current.id AndAlso MaxPro.url = current.url Then
                Return
            End If
        Next
        max.Add(current)
    End Sub

    ' Подготавливает обмен на ПСМ
    Private Sub PassToPSM(ByVal state As GartaroState)
        ' licenseId stays empty when no license is loaded, and is then passed on as the token.
        Dim licenseId = String.Empty
        If (LicenseService.License IsNot Nothing) Then
            licenseId = LicenseService.License.license_id
        End If
        ' Every optional sync is turned off and only SendKmForBidding is on, so the transfer form
        ' performs just the bidding send for the current procedure.
        Dim info As New DataTransferSettings
        Dim procList = CreateProcedureList(state.ManProcId)
        info.GARTAROVersion = Settings.Instance.PRODUCT_VERSION_FULL.ToString
        info.ManagerId = GartaroState.Manager_ID
        info.UserId = GartaroState.CurrentUser.Id
        info.SaveCourtDocs = False
        info.GetCourtDates = False
        info.AddEfirOutcomes = False
        info.DownloadEfrsbMessage = False
        info.ShouldSyncWithGoogleCalendar = False
        info.ShouldSaveClaims = False
        info.SkipClaimsWithoutContactData = False
        info.DeleteContentAfterSync = False
        info.ContentSyncPath = Nothing

        info.Procedures = procList

        info.Token = licenseId
        info.ContractNumber = LicenseService.ContractNumber
        info.ProductEdition = GartaroState.ProductEdition
        info.SendKmForBidding = True
        info.IsSendDebtorsDebt = False
        info.LoadControlPersons = False
        ' The form is modal and its result is not checked. The caller's flag updates run however
        ' the form was closed.
        Using frmDateTransfer As New DataTransferForm.DataTransferForm(info)
            ' выводим на экран форму настройки
            frmDateTransfer.ShowDialog(state.MainForm)
        End Using

    End Sub

    ''' <summary>
    ''' Returns a single entry for the current procedure. All data mart sends are off except
    ''' SendKmForBidding.
    ''' </summary>
    Private Function CreateProcedureList(currentManProcId As Guid) As List(Of DataTransferProcedureInfoShort)
        Dim procList As New List(Of DataTransferProcedureInfoShort)
        Dim currentDataTransferIdProc As New DataTransferProcedureInfoShort
        currentDataTransferIdProc.AllowCTB = False
        currentDataTransferIdProc.AllowSendKmToDatamart = False
        currentDataTransferIdProc.AllowSendRegistryToDatamart = False
        currentDataTransferIdProc.AllowSendReportToDatamart = False
        currentDataTransferIdProc.AllowSendRttToDatamart = False
        currentDataTransferIdProc.IsDeptorPayer = False
        currentDataTransferIdProc.ManProcID = currentManProcId
        currentDataTransferIdProc.SendKmForBidding = True
        procList.Add(currentDataTransferIdProc)
        Return procList
    End Function

    ''' <summary>
    ''' Turns on SendKmForBidding in the user's stored exchange settings. This happens only when
    ''' data_exchange_finish is set and a settings string exists. The database is written only when
    ''' the flag actually changes, so users without saved settings are left as they are.
    ''' </summary>
    Private Sub SendFinStateDebtor(userId As Guid)
        Dim dv = UserBO.GetById(userId)
        If dv.User.Count > 0 Then
            Dim dr As UserDS.UserRow = dv.User(0)
            If Not dr.Isdata_exchange_finishNull AndAlso Not String.IsNullOrEmpty(dr.data_exchange_settings) Then
                Dim exchangeSettings As UserDataExchangeSettings = DataExchangeSettingsSerializer.DeserializeSettings(dr.data_exchange_settings)
                If Not exchangeSettings.SendKmForBidding Then
                    exchangeSettings.SendKmForBidding = True
                    Dim serializeSettings As String = DataExchangeSettingsSerializer.SerializeSettings(exchangeSettings)
                    UserBO.UpdateUserDataExchangeOptions(dr.user_id, serializeSettings)
                End If

            End If
        End If
    End Sub

    ' обновление "контрольной точки" после отправки пользователем в PSM с помощью "передача данных в ПСМ для подготовки к торгам"
    Private Sub UpdatePSMCheckpoint(manprocId As Guid)
        ' Uses the first DataExchange record for the procedure and saves only when the flag was
        ' off. If the procedure has no record, nothing changes.
        Dim deSet = DataExchangeBO.GetByManprocId(manprocId)
        If deSet.DataExchange.Count > 0 Then
            Dim drEx = deSet.DataExchange(0)
            If Not drEx.send_km_for_bidding Then
                drEx.send_km_for_bidding = True
                DataExchangeBO.UpdateManagerProcedure(deSet)
            End If
        End If
    End Sub

#Region " Объект, который нельзя передавать на PSM NetReestr"
    'ParentId - дочернего объекта -->  родительский id
    Private groupParents As New Dictionary(Of Guid, Guid)

    ''' <summary>
    ''' Maps each group of the procedure to its parent when it is a custom group with a parent;
    ''' otherwise the group maps to itself. The map is cleared first because Add would throw on the
    ''' duplicate keys left from an earlier export. Only one level is resolved, so a custom group
    ''' nested under another custom group maps to its immediate parent.
    ''' </summary>
    Private Sub LoadGroupParents(ByVal manprocId As Guid)
        groupParents.Clear()
        Dim itDs As ItemGroupDS = ItemGroupBO.GetList(manprocId)
        For Each row As ItemGroupDS.ItemGroupRow In itDs.ItemGroup
            If row.iscustom AndAlso Not row.Isparent_group_idNull Then
                groupParents.Add(row.group_id, row.parent_group_id)
            Else
                groupParents.Add(row.group_id, row.group_id)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves the row's group through groupParents, using ids missing from the map as they are,
    ''' and reports whether it is the cash or VAT group. For example, a custom group whose parent is
    ''' the cash group gives True.
    ''' </summary>
    Private Function IsPicturesGroup(ByVal row As ItemListRow) As Boolean
        Dim gId As Guid = row.group_id
        If groupParents.ContainsKey(gId) Then
            gId = groupParents(gId)
        End If
        Return gId = cashGroupId OrElse gId = vatGroupId
    End Function

    'Сообщаем, что объекты этих групп не передаются
    Private Sub AlertAboutExcludeGroupObjects(ByVal owner As IWin32Window)
        Alert.Warning(owner, "На Витрину данных ПАУ для подготовки к торгам не передаются объекты групп ""Денежные средства"" и ""НДС"" (Налог на добавленную стоимость).")
    End Sub

#End Region
End Class
End Namespace
