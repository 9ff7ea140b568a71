' Implements the bridge interface through which subsidiary code reaches the host application. It
' opens modal dialogs for documents, subsidiary details, packet requests, declaration dates and
' data transfer, and it answers license and support queries. Most members first load the manager
' procedure by its id through ManagerProcedureBO, work on its first row, and then show a dialog
' owned by the caller's window. License answers come from LicenseService and GartaroState, and the
' support methods refresh license data around their reads. Modal forms are disposed once
' ShowDialog returns.
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.Subsidiary.Models

Namespace CreditorClaims
Public Class SubsidiaryBridge
    Implements ISubsidiaryBridge
    Private ReadOnly _minDateTime As New Date(1900, 1, 1)

    ''' <summary>
    ''' Picks a document template by procedure type, then opens the document generation dialog with
    ''' it and the fixed claim template id, recording an analytics action just before the dialog is
    ''' shown.
    ''' </summary>
    Public Sub OpenDocumentForm(ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.Form) Implements ISubsidiaryBridge.OpenDocumentForm
        Dim selectedDocTempId As Guid
        Dim category_name As String = "Исковое заявление КДЛ"
        Dim action_name As String = "Click"
        Dim label As String = "Исковое заявление КДЛ"
        Dim ga As GALRIRIX.GARTARO.Analytics.GoogleAnalytics = New GALRIRIX.GARTARO.Analytics.GoogleAnalytics()
        Dim iskDocTemplateId As Guid = New Guid("{00002961-0000-0000-0000-000000000000}")
        '' определение процедуры
        Dim mp_ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
        ' Each type is tested against both the procedure's own type id and its parent's, so a
        ' child procedure gets its parent's template, and the first matching branch wins.
        Dim procedure_id As Guid = mp_ds.ManagerProcedure(0).procedure_id
        ' Stays Guid.Empty when the row has no parent, so only the procedure's own type can match.
        Dim parent_procedure_id As Guid = Guid.Empty
        If Not mp_ds.ManagerProcedure(0).Isp_parent_idNull Then
            parent_procedure_id = mp_ds.ManagerProcedure(0).p_parent_id
        End If
        If procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Zayavitel)) OrElse parent_procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Zayavitel)) Then
            selectedDocTempId = New Guid("{00000537-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Kreditor)) OrElse parent_procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Kreditor)) Then
            selectedDocTempId = New Guid("{000003F2-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Neplatezhespos)) OrElse parent_procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Neplatezhespos)) Then
            selectedDocTempId = New Guid("{00000520-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankrotBankPredzayavitel)) OrElse parent_procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankrotBankPredzayavitel)) Then
            selectedDocTempId = New Guid("{000004C0-0000-0000-0000-000000000000}")
        End If
        ' When no branch matched, selectedDocTempId keeps its default value of Guid.Empty and is
        ' passed on as such.
        Dim dialogWindow = New DocumentGenerationForm(manProcId, selectedDocTempId, iskDocTemplateId, owner, True, Guid.Empty, Nothing, "")
        ga.SendAction(category_name, action_name, label)
        dialogWindow.ShowDialog(owner)
        dialogWindow.Dispose()
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty id or a null subsidiary, or when the procedure or its debtor
    ''' row is missing. Otherwise it shows the subsidiary dialog with the manager's full name from
    ''' the debtor row and returns the passed object only if the dialog closes with OK.
    ''' </summary>
    Public Function OpenOldSubsidiaryForm(ByVal manProcId As Guid, ByVal subsidiary As GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo, ByVal owner As System.Windows.Forms.Form) As GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo Implements ISubsidiaryBridge.OpenOldSubsidiaryForm
        If manProcId = Guid.Empty Then Return Nothing
        If subsidiary Is Nothing Then Return Nothing
        Dim updSubs As GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo = Nothing
        Dim mp_ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
        If mp_ds.ManagerProcedure.Count > 0 Then
            Dim deptor_ds As DeptorDS = DeptorBO.GetById(mp_ds.ManagerProcedure(0).deptor_id)
            If deptor_ds.Deptor.Count > 0 Then
                Dim dRow As DeptorDS.DeptorRow = deptor_ds.Deptor(0)
                Dim managerLast As String = String.Empty
                Dim managerFirst As String = String.Empty
                Dim managerMiddle As String = String.Empty

                ' Null name columns stay as empty strings, so FullName always receives non-null
                ' parts.
                If Not dRow.Ismanager_lastnameNull Then managerLast = dRow.manager_lastname
                If Not dRow.Ismanager_firstnameNull Then managerFirst = dRow.manager_firstname
                If Not dRow.Ismanager_middlenameNull Then managerMiddle = dRow.manager_middlename
                Dim mName As String = GALRIRIX.GARTARO.Common.StringUtils.FullName(managerFirst, managerMiddle, managerLast)
                Using frm As New SubsidiaryInfoDialog(False, mName, False, subsidiary)
                    If frm.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                        ' The same instance that came in is returned, and no copy is made here.
                        updSubs = subsidiary
                    End If
                End Using
            End If
        End If

        Return updSubs
    End Function
    Public Function GetLicenseToken() As String Implements ISubsidiaryBridge.GetLicenseToken
        Return LicenseService.License.license_id
    End Function

    Public Function GetSupportIsActive() As Boolean Implements ISubsidiaryBridge.GetSupportIsActive
        ' Refreshing first makes the answer reflect current license data. Only dates are compared,
        ' so a MaxSupportDate of today at 09:00 checked at 18:00 still gives True.
        GartaroState.RefreshLicenseData()
        Return GartaroState.MaxSupportDate.Date >= Date.Now.Date
    End Function

    Public Sub ShowActivateSupportForm() Implements ISubsidiaryBridge.ShowActivateSupportForm
        LicenseChecker.ShowSupportActivation()
        ' Reloads license data after the activation form closes, so later GartaroState reads, such
        ' as GetSupportIsActive, see any change it made.
        GartaroState.RefreshLicenseData()

    End Sub

    Public Function GetIsTrial() As Boolean Implements ISubsidiaryBridge.GetIsTrial
        Return StartupModule.PendingConfig.IsTrial
    End Function

    Public Sub OpenPacketRequest(ByVal manProcId As System.Guid, ByVal owner As System.Windows.Forms.Form) Implements ISubsidiaryBridge.OpenPacketRequest
        ' The shared base controller is cast to MainMenuController to reach SendDatamartStatistic,
        ' and the statistic is sent before the form opens.
        Dim gartaroBase = DirectCast(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController)
        gartaroBase.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.PacketRequest)

        Dim f As New PacketRequestForm(manProcId, PartyRole.Subsidiary, Nothing)
        f.ShowDialog(owner)
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Asks for a declaration date only when the procedure has none yet. The procedure start date
    ''' is prefilled as dd.MM.yyyy, or left empty when unset, and the entered text is saved as a
    ''' date.
    ''' </summary>
    Public Sub SetProcedureDeclarationDateByDialog(ByVal manProcId As System.Guid, ByVal owner As System.Windows.Forms.Form) Implements ISubsidiaryBridge.SetProcedureDeclarationDateByDialog
        Dim mp_ds As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
        If mp_ds.ManagerProcedure.Count > 0 Then
            Dim row As ManagerProcedureDS.ManagerProcedureRow = mp_ds.ManagerProcedure(0)
            If row.Isdeclaration_dateNull Then
                Dim procStartDateStr As String = String.Empty
                If Not row.Isprocedure_startNull Then
                    procStartDateStr = row.procedure_start.ToString("dd.MM.yyyy")
                End If

                Dim verdictDef As String = row.verdict_def_id

                Using wnd = New DeclarationDateDialog(verdictDef, procStartDateStr, String.Empty, True)
                    If wnd.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                        ' In the enterprise edition the user needs Update rights on the
                        ' procedure's project group. An exception while looking up the group or
                        ' checking rights counts as lacking access, and either case warns and
                        ' returns without saving.
                        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                            Try
                                Dim projGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId)

                                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, projGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.[Update]) Then
                                    GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                                    Return
                                End If
                            Catch ex As Exception
                                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                                Return
                            End Try
                        End If

                        ' Writes into the loaded row and then persists the whole dataset, while a
                        ' cancelled dialog saves nothing.
                        DBCommon.SetDbValue(row, "declaration_date", wnd.txtDate.Text, DBCommon.DBTypeEnum.DateType)
                        ManagerProcedureBO.Update(mp_ds, Nothing)

                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only when a license exists and its subscription end-date text parses, under the current
    ''' culture, to today or later. A missing, empty or unparseable date gives False.
    ''' </summary>
    Public Function HasProbiliSubscription() As Boolean Implements ISubsidiaryBridge.HasProbiliSubscription
        If Not LicenseService.License Is Nothing Then
            If Not String.IsNullOrEmpty(LicenseService.License.probili_date_end) Then
                Dim probili_dt_end As DateTime = DateTime.MinValue
                If DateTime.TryParse(LicenseService.License.probili_date_end, probili_dt_end) Then
                    ' An end date of today at any hour has the same Date as now, so it still
                    ' counts as active.
                    Return probili_dt_end.Date >= Date.Now.Date
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs the data transfer dialog for a single procedure with every sync and upload flag set to
    ''' False. Loading control persons is the one option that can be on, and only when
    ''' HasProbiliSubscription returns True.
    ''' </summary>
    Public Sub StartLoadControlPersons(manProcId As Guid, wind As System.Windows.Forms.IWin32Window) Implements ISubsidiaryBridge.StartLoadControlPersons
        ' Stays empty when no license is loaded, rather than failing.
        Dim licenseToken As String = String.Empty
        If Not LicenseService.License Is Nothing Then
            licenseToken = LicenseService.License.license_id
        End If

        Dim procedures As New List(Of GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort)
        Dim procInfoShort As New GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort()

        procInfoShort.AllowCTB = False
        procInfoShort.AllowSendKmToDatamart = False
        procInfoShort.AllowSendRegistryToDatamart = False
        procInfoShort.AllowSendReportToDatamart = False
        procInfoShort.AllowSendRttToDatamart = False
        procInfoShort.IsDeptorPayer = False
        procInfoShort.ManProcID = manProcId
        procInfoShort.SendKmForBidding = False
        procedures.Add(procInfoShort)
        Dim ds = New GALRIRIX.GARTARO.CaseBook.DataTransferSettings()
        ds.Procedures = procedures
        ds.GARTAROVersion = GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION_FULL.ToString()
        ds.ManagerId = GartaroState.Manager_ID
        ds.UserId = GartaroState.CurrentUser.Id
        ds.SaveCourtDocs = False
        ds.GetCourtDates = False
        ds.AddEfirOutcomes = False
        ds.DownloadEfrsbMessage = False
        ds.ShouldSyncWithGoogleCalendar = False
        ds.ShouldSaveClaims = False
        ds.SkipClaimsWithoutContactData = False
        ds.DeleteContentAfterSync = False
        ds.ContentSyncPath = Nothing
        ds.Procedures = procedures
        ds.Token = licenseToken
        ds.ContractNumber = LicenseService.ContractNumber
        ds.ProductEdition = GartaroState.ProductEdition
        ds.SendKmForBidding = False
        ds.IsSendDebtorsDebt = False
        ds.LoadControlPersons = Me.HasProbiliSubscription

        Dim dbgOnly As Boolean = True
        Dim frm = New GALRIRIX.GARTARO.CaseBook.DataTransferForm.DataTransferForm(ds, dbgOnly)
        frm.ShowDialog(wind)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same cast as OpenPacketRequest and lets bridge callers send any statistic section.
    ''' </summary>
    Public Sub SendDatamartStatistic(dm_stat_id As Interop.Datamart.DMStatisticSections) Implements ISubsidiaryBridge.SendDatamartStatistic
        Dim gartaroBase = DirectCast(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController)
        gartaroBase.SendDatamartStatistic(dm_stat_id)
    End Sub

    Public Function GetRegions() As Dictionary(Of String, String) Implements ISubsidiaryBridge.GetRegions
        Return GALRIRIX.GARTARO.Data.RegionAddressDictionary.AllAddressRegionDictionary
    End Function
End Class
End Namespace
