' Imports registry rows from the clipboard. It prompts the user, reads the clipboard text, and
' lets a dialog choose the import kind and the claim reason. It then splits the text into rows and
' parses each one through ClipboardImportInfo.Parse. Co-owner rows get shared claim group ids, and
' the whole list goes to Cases.RegistryImporter.ImportRegistryItems. For the building ids that
' call returns, UpdateBuildingSums recomputes the stored building totals and the grid is
' refreshed. The procedure id and main form are read from the shared application state on each
' access. OpenSampleFile separately opens a sample spreadsheet from the Docs folder.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.RegistryBuilding
Imports App.ClipboardParsing
Imports log4net

Namespace CreditorClaims
''' <summary>
''' Import real estate from clipboard
''' </summary>
Public Class RegistryClipboardImporter


    ''' <summary>
    ''' Logger named after this class; import progress is written at Info level.
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryClipboardImporter))

#Region "Properties"

    Private ReadOnly Property AppState As GartaroState
        Get
            ' Reads state through the controller singleton, which must be a MainMenuController or
            ' DirectCast throws an InvalidCastException.
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Import real estate from clipboard
    ''' </summary>
    Public Sub ImportFromClipboard()
        ' The prompt is modal, so the clipboard is read only after the user confirms it.
        GALRIRIX.GARTARO.Common.Alert.Info(AppState.MainForm, "Скопируйте в буфер обмена данные для импорта РЖП, после этого нажмите ОК")

        Dim bShortFormat As Boolean
        ' Default claim reason built from the procedure data; the dialog's SelectedClaimReason
        ' replaces it if the user confirms.
        Dim caption As String = GetPodsudLiveBuildingCaption()

        Dim clipboardtext As String = My.Computer.Clipboard.GetText()

        ' With no text there is nothing to import, so the method ends with a message before the
        ' dialog opens.
        If String.IsNullOrEmpty(clipboardtext) Then
            GALRIRIX.GARTARO.Common.Alert.Info(AppState.MainForm, "Не найдено данных для импорта в РЖП")
            Return
        End If

        Dim frm As New FormBuildingImportFromClipboard(caption)

        ' Any result other than OK leaves the method without importing.
        If frm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
            bShortFormat = frm.IsResidentialImport
            caption = frm.SelectedClaimReason

            AppState.MainForm.Cursor = Cursors.WaitCursor

            Try
                log.Info("Начат импорт РЖП из буфера обмена")
                Dim buildingRows As New List(Of RegistryBuildingImportInfo)
                ' errors counts rows that Parse rejects; totalerrors counts parsed rows that carry
                ' HasError.
                Dim errors As Integer = 0
                Dim totalerrors As Integer = 0
                log.Info("Разбиение данных")
                ' Splits on carriage returns only; Parse strips the line feeds left at the start
                ' of each row.
                Dim rowsarray() As String = clipboardtext.Split(Chr(13))

                log.Info("Обработка данных")
                For Each rowtext As String In rowsarray
                    Dim buildingrow As ClipboardImportInfo
                    ' Rows holding only line feeds, tabs and spaces are skipped without being
                    ' counted as errors.
                    If (rowtext.Replace(vbLf, "").Replace(vbTab, "").Trim() <> String.Empty) Then
                        buildingrow = ClipboardImportInfo.Parse(rowtext, bShortFormat)
                        If buildingrow Is Nothing Then
                            errors += 1
                        Else
                            ' Co-owners of the same premises share one ClaimGroupId and, when they
                            ' report damage, one DamageClaimGroupId; other rows get no group id
                            ' here.
                            If buildingrow.IsCoOwner Then
                                Dim bHasDamage As Boolean = buildingrow.AmountOfDamage > 0
                                If buildingRows.Count > 0 Then
                                    ' A match needs an earlier co-owner row with the same building
                                    ' number, paid and unpaid sums, area, project and house. For
                                    ' example, two rows for flat 12 in project A, house 3, each
                                    ' with 1 000 000 paid, share a group, while a different unpaid
                                    ' sum starts a new group.
                                    Dim existingbuilding = buildingRows _
                                        .FirstOrDefault(Function(b)
                                                            Return b.IsCoOwner _
                                                                AndAlso b.BuildingNumber = buildingrow.BuildingNumber _
                                                                AndAlso b.ClaimSumPaid = buildingrow.ClaimSumPaid _
                                                                AndAlso b.ClaimSumUnpaid = buildingrow.ClaimSumUnpaid _
                                                                AndAlso b.BuildingSquare = buildingrow.BuildingSquare _
                                                                AndAlso b.ProjectName = buildingrow.ProjectName _
                                                                AndAlso b.HouseNumber = buildingrow.HouseNumber
                                                        End Function)
                                    If existingbuilding IsNot Nothing Then
                                        buildingrow.ClaimGroupId = existingbuilding.ClaimGroupId
                                        ' The damage group is copied from the matched row only
                                        ' when this row's AmountOfDamage is positive.
                                        If bHasDamage Then
                                            buildingrow.DamageClaimGroupId = existingbuilding.DamageClaimGroupId
                                        End If
                                    Else
                                        buildingrow.ClaimGroupId = Guid.NewGuid()
                                        If bHasDamage Then
                                            buildingrow.DamageClaimGroupId = Guid.NewGuid()
                                        End If
                                    End If
                                Else
                                    ' While the list is still empty, a co-owner row always starts
                                    ' a new group.
                                    buildingrow.ClaimGroupId = Guid.NewGuid()
                                    If bHasDamage Then
                                        buildingrow.DamageClaimGroupId = Guid.NewGuid()
                                    End If
                                End If
                            End If
                            ' Rows with HasError are still imported; they are only counted.
                            buildingRows.Add(buildingrow)
                            If buildingrow.HasError Then
                                totalerrors += 1
                            End If
                        End If
                    End If
                Next
                ' The caption becomes the claim reason for the whole batch; the returned ids
                ' decide which buildings get their totals recomputed.
                Dim buildingIds = Cases.RegistryImporter.ImportRegistryItems(buildingRows, AppState.ManProcId, caption, bShortFormat)
                log.Info("Импорт РЖП из буфера обмена закончен. Обновление грида")

                ' When no ids come back, the totals and the grid are left as they are.
                If buildingIds.Count > 0 Then
                    UpdateBuildingSums(buildingIds)
                    log.Info("Обновлены суммы по объектам строительства")
                    GARTAROBaseController.Instance.DoCommand("Refresh")
                    log.Info("Грид обновлён")
                End If

                AppState.MainForm.Cursor = Cursors.Default
            Catch ex As Exception
                ' The cursor is reset on failure as well, then the error is wrapped in a
                ' user-facing message and rethrown to the caller.
                AppState.MainForm.Cursor = Cursors.Default
                Throw New System.Exception("Ошибка при импорте РЖП из буфера обмена", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Update sums by building
    ''' </summary>
    Private Sub UpdateBuildingSums(ByVal buildingIds As List(Of Guid))
        ' Recomputes building_sum and building_rest for each building in buildingIds. Ungrouped root
        ' claims are summed in full. Each claim group adds only one row, because co-owners in a
        ' group carry the same sum. Example: group G with two rows of 3 000 000 each, plus one
        ' single claim of 2 000 000, gives 5 000 000, not 8 000 000.
        Try
            ' Loads every building of the current procedure but edits only those in buildingIds,
            ' so a single save writes all the changes.
            Dim bds As GALRIRIX.GARTARO.Data.BuildingDS = BuildingBO.GetByManProc(AppState.ManProcId)
            For Each brow As BuildingDS.BuildingRow In bds.Building
                If buildingIds.Contains(brow.building_id) Then
                    Dim Creditor As New CreditorRegistryDS()
                    CreditorClaimBO.GetByBuildingIncluded(brow.building_id, DateTime.MaxValue, Creditor, Nothing)

                    ' Filter not included claim info rows
                    Dim not_included_rows = Creditor.CreditorClaim.Where(Function(row) _
                                                                           Not row._have_group_id _
                                                                           AndAlso Not row.Isroot_idNull() _
                                                                           AndAlso row.root_id = row.claim_id _
                                                                           AndAlso row.Isexclude_dateNull() _
                                                                           AndAlso row.status <> 1) _
                                                                       .ToList()
                    ' Filter claim info rows
                    Dim rows = Creditor.CreditorClaim.Where(Function(row) _
                                                                row._have_group_id _
                                                                AndAlso row.include _
                                                                AndAlso row.Isexclude_dateNull() _
                                                                AndAlso Not (row.Isroot_idNull()) _
                                                                AndAlso row.root_id = row.claim_id _
                                                                AndAlso row.status <> 1 _
                                                                AndAlso row.is_archive = False) _
                                                    .ToList()

                    ' Each group id is taken once; First then picks one representative row per
                    ' group for the sums.
                    Dim work_groups = rows.Select(Function(row) row.claim_group_id).Distinct().ToList()

                    ' Ungrouped root rows are summed first; unlike grouped rows, they need not be
                    ' marked include or be unarchived, only not excluded and not status 1.
                    Dim brsum As Decimal = not_included_rows.Sum(Function(row) row.building_sum)
                    Dim rrsum As Decimal = not_included_rows.Sum(Function(row) row.building_rest)
                    For Each gid In work_groups
                        Dim row_dr = rows.First(Function(row) row.claim_group_id = gid)
                        brsum += row_dr.building_sum
                        rrsum += row_dr.building_rest
                    Next
                    ' A building with no matching claims gets 0 in both totals.
                    brow.building_sum = brsum
                    brow.building_rest = rrsum
                End If
            Next

            ' Saves once, and only when the data set reports changes.
            If bds.Building.Count() > 0 AndAlso bds.HasChanges() Then
                BuildingBO.Update(bds)
            End If
        Catch ex As Exception
            Throw New System.Exception("Ошибка при обновлении сумм по объектам строительства", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Get caption for pod sud live building
    ''' </summary>
    Private Function GetPodsudLiveBuildingCaption() As String
        ' Uses the first procedure row and its contact's first row; an empty result makes the
        ' index access throw.
        Dim mandata As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AppState.ManProcId)
        Dim contactrow As ContactDS.ContactRow = ContactBO.GetById(mandata.ManagerProcedure(0).contact_id, Nothing).Contact(0)
        Dim mprow As ManagerProcedureDS.ManagerProcedureRow = mandata.ManagerProcedure(0)

        ' The last name is converted by GetTextToPadezh with Padezh.Tvor; if that yields empty
        ' text, the full contact name is used instead.
        Dim fio = StringUtils.GetTextToPadezh(contactrow.lastname, Padezh.Tvor)
        If fio = String.Empty Then
            fio = contactrow.ContactFullName
        End If

        Dim shortfio = fio
        Dim court As String = String.Empty
        ' court is filled from fio here and then placed in the caption.
        StringUtils.GetFullAndShortCourt(fio, shortfio, court)

        ' beginFoundation picks the leading word; e.g. court text X and case 123 give "Решение X
        ' по делу № 123" when beginFoundation is False.
        Return IIf(mprow.beginFoundation, "Определение ", "Решение ") + court + " по делу № " + mprow.verdict_id
    End Function


    ''' <summary>
    ''' Show user example file
    ''' </summary>
    Public Sub OpenSampleFile()
        Try
            ' The sample is expected in a Docs folder under the application base directory.
            Dim pathtofile = IO.Path.Combine(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs"), "BuildingImportFromClipboard.xls")
            If Not IO.File.Exists(pathtofile) Then
                Alert.Warning(AppState.MainForm, "Отсутствует файл с примером импорта реестра жилых помещений из буфера обмена.")
            Else
                ' Opens the file with its associated program; any exception becomes a warning and
                ' is not rethrown.
                WinAPIWrapper.ShellExecute(pathtofile)
            End If
        Catch ex As System.Exception
            Alert.Warning(Nothing, "Ошибка при открытии документа BuildingImportFromClipboard.xls. " & vbCrLf & vbCrLf & "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
        End Try
    End Sub

#End Region

End Class

End Namespace
