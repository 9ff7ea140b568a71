' Walks a manager through registering a court procedure and returns a TempRecordsContainer whose
' IsRegisterFinished is True only after a procedure has been saved. RunRegistration may first ask
' for missing manager data. It then loops through the selection dialog, an optional data-exchange
' settings dialog with temporary database records and a data transfer, and the procedure save
' dialog, restarting whenever the save dialog asks to go back. Temporary records made by
' CreateTempProcedure are tracked through tempRecordsCreated and ManProcId and removed by
' DeleteTempProcedure on cancel, return, empty or failed exchange, or exception. Dialogs open
' modally over the main form, and each step is logged through TraceRegister.
Imports GARTARO.Data.CS.ProcedureRegister
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Public Class ProcedureRegistrar

        ''' <summary>
        ''' Manager whose procedures are registered. It goes to every dialog and business object,
        ''' and NeedsManagerData skips the manager check when it is Guid.Empty.
        ''' </summary>
        Private ReadOnly _managerId As Guid

        Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureRegistrar))

        ''' <summary>
        ''' Read on every access from the shared controller, so the main form and current user are
        ''' always the current ones; CType throws if the controller is not a MainMenuController.
        ''' </summary>
        Private ReadOnly Property GARTAROState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Private ReadOnly _partitionId As Guid

        ''' <summary>
        ''' Only stores the ids; no dialog or database work happens until RunRegistration.
        ''' </summary>
        Public Sub New(managerId As Guid, partitionId As Guid)
            _managerId = managerId
            _partitionId = partitionId
        End Sub

        ''' <summary>
        ''' Errors inside the loop are caught and shown through Alert.Error rather than thrown, so
        ''' callers tell success from cancellation or failure only by IsRegisterFinished and the
        ''' filled ids.
        ''' </summary>
        Public Function RunRegistration() As GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer

            ' Starting at None makes the loop run at least once; after that it repeats only while
            ' the save dialog answers BackToSelectProcedure.
            Dim procSelectResult As FormStep = FormStep.None
            Dim newProcInfo As CourtProcedureInfo = Nothing
            Dim newProcResult As New GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer() With _
                {.IsRegisterFinished = False}
            ' True only between a successful CreateTempProcedure and the matching delete; the
            ' Cancel, Back and Catch cleanups all check it so they never delete records that were
            ' not created or were already removed.
            Dim tempRecordsCreated = False
            ' Once set, every pass skips the selection dialog and goes straight to the standard
            ' registration form.
            Dim managerInfoEntered = False
            ' Log prefix; it is cleared at the top of each pass so a debtor chosen earlier does
            ' not label later entries.
            Dim debtorShortName As String = Nothing

            ' Если у управляющего не заданы информация, то это нужно устранить
            If NeedsManagerData() Then
                TraceRegister(debtorShortName, "Открылась форма ввода недостающих данных управляющего")

                Dim managerRegistor As New ManagerInnWarningForm(_managerId)
                ' A result of OK without IsAccepted leaves managerInfoEntered False, so the normal
                ' selection dialog follows; any other result aborts below.
                Dim result = managerRegistor.ShowDialog(GARTAROState.MainForm)

                If result = DialogResult.OK Then
                    If managerRegistor.IsAccepted Then
                        ' Пропускаем поиск процедуры и переходим к регистрации процедуры из PDF
                        managerInfoEntered = True
                        TraceRegister(debtorShortName, "Ввод недостающих данных управляющего пропущен, будет открыта форма регистрации процедуры из PDF")
                    End If
                Else
                    TraceRegister(debtorShortName, "Форма ввода недостающих данных управляющего закрыта на крестик - регистрация процедур отменяется.")
                    ' Returned before the Try block because no temporary records can exist yet.
                    Return newProcResult
                End If
            End If
            Try
                While procSelectResult = FormStep.None OrElse procSelectResult = FormStep.BackToSelectProcedure
                    If Not String.IsNullOrEmpty(debtorShortName) Then
                        debtorShortName = Nothing
                    End If

                    ' A fresh object on each pass keeps ids of temporary records deleted on a
                    ' previous pass from leaking into this one.
                    newProcInfo = New CourtProcedureInfo()
                    newProcInfo.ManagerId = _managerId
                    tempRecordsCreated = False

                    ' Defaults used when the procedure is typed in by hand: the save form creates
                    ' a new procedure and shows the exchange options.
                    Dim needCreateNewProcedure = True
                    Dim skipExchange = False

                    Dim searchProcedureResult = RegistrationStep.None

                    If Not managerInfoEntered Then
                        ' Отображение формы поиска процедуры
                        TraceRegister(debtorShortName, "Открывается форма выбора процедуры из списка")
                        ' The ByRef argument may be replaced by the selected procedure's info,
                        ' which is why newProcInfo is read again afterwards.
                        searchProcedureResult = ShowSearchProcedureForm(newProcInfo)
                    Else
                        ' Кнопка создания новой процедуры
                        searchProcedureResult = RegistrationStep.RegisterWithStandartForm
                    End If
                    ' ProcedureSelected, and any value not tested here, falls through to the
                    ' exchange block or the save form with the defaults above.
                    If searchProcedureResult = RegistrationStep.RegisterWithStandartForm Then
                        ' Процедуры не оказалось в списке. Необходимо открыть форму регистрации из PDF
                        TraceRegister(debtorShortName, "Нажали на кнопку ""Зарегистрировать процедуру, " + _
                                                       "которой нет в списке"" - будет открыта форма регистрации процедуры из PDF")
                        ' A debtor typed in is a new debtor: the licence's limit holds here as on the list.
                        If Not ProcedureSelectionForm.IsCheckLicenzeLimit(_managerId) Then
                            Alert.Warning(GARTAROState.MainForm, ProcedureSelectionForm.LicenceLimitWarning)
                            ' Leaving the loop returns the container unfinished; nothing has been
                            ' created yet.
                            Exit While
                        End If
                        needCreateNewProcedure = True
                        skipExchange = False
                    ElseIf searchProcedureResult = RegistrationStep.None OrElse _
                        searchProcedureResult = RegistrationStep.Cancel Then
                        ' пользователь передумал
                        TraceRegister(debtorShortName, "Форма выбора процедуры из списка закрыта на крестик - регистрация процедур отменяется.")
                        Exit While
                    End If

                    ' Обмен данных
                    Dim dataExchangeResult = ProcedureStep.None
                    ' Only a procedure picked from the list goes through data exchange, because
                    ' DataTransfer works on a ManProcId created from it.
                    If searchProcedureResult = RegistrationStep.ProcedureSelected Then
                        debtorShortName = newProcInfo.Debtor.ShortName
                        TraceRegister(debtorShortName, "Выбрана процедура ""{0}""", newProcInfo.Debtor.ShortName)

                        Dim exchangeSettings = New DataExchangeSettingsExtended()
                        ' Trial installs get no settings dialog and behave as if the user had
                        ' chosen to skip the exchange.
                        If Not StartupModule.PendingConfig.IsTrial Then
                            TraceRegister(debtorShortName, "Открывается форма настроек обмена данных по регистрируемой процедуре")
                            dataExchangeResult = ShowDataExchangeSettings(newProcInfo, exchangeSettings)
                        Else
                            TraceRegister(debtorShortName, "Форма настроек обмена данных не будет открыта, т.к. обмен данных недоступен в триальной версии программы")
                            dataExchangeResult = ProcedureStep.SkipExchange
                        End If

                        ' None means the settings dialog was closed without OK.
                        If dataExchangeResult = ProcedureStep.None AndAlso searchProcedureResult = RegistrationStep.ProcedureSelected Then
                            TraceRegister(debtorShortName, "Форма настроек обмена данных закрыта на крестик - регистрация процедур отменяется.")
                            Exit While
                        End If

                        ' Values other than the three cases leave needCreateNewProcedure True and
                        ' skipExchange False and go to the save form.
                        Select Case dataExchangeResult
                            Case ProcedureStep.StartProcedureRegister
                                ' Начало регистрации процедуры
                                needCreateNewProcedure = False
                                skipExchange = False
                                ' Must run first: it fills ManProcId and Debtor.Id, which
                                ' SaveDataExchangeSettings and DataTransfer key on.
                                CreateTempProcedure(newProcInfo)
                                ' Set only after creation returns; if CreateTempProcedure throws
                                ' it has already removed its own records, so the Catch below must
                                ' not delete them again.
                                tempRecordsCreated = True
                                SaveDataExchangeSettings(exchangeSettings, newProcInfo)

                                TraceRegister(debtorShortName, "Начало обмена данных.")
                                Dim exchangeResult = DataTransfer(newProcInfo, exchangeSettings)
                                TraceRegister(debtorShortName, "Завершение обмена данных.")

                                Dim docsCount As Integer = 0
                                If exchangeResult Then
                                    ' A successful exchange is kept only if it actually brought
                                    ' court documents for this ManProcId.
                                    docsCount = BO.CourtDocumentsBO.GetCountByManprocId(newProcInfo.ManProcId)
                                    If docsCount = 0 Then
                                        TraceRegister(debtorShortName, "Обмен данных завершился без ошибок, но судебные акты не были загружены. Временная процедура будет удалена.")
                                    End If
                                Else
                                    TraceRegister(debtorShortName, "Обмен данных завершился ошибкой или был отменён.")
                                End If

                                ' The procedure is kept only when the exchange succeeded and
                                ' loaded documents. For example, success with 3 documents keeps
                                ' the temporary procedure and opens the save form in update mode.
                                ' Success with 0 documents, or failure, deletes it and opens the
                                ' form for a new procedure with the exchange skipped.
                                If (exchangeResult AndAlso docsCount = 0) OrElse Not exchangeResult Then
                                    needCreateNewProcedure = False
                                    skipExchange = True

                                    DeleteTempProcedure(newProcInfo)

                                    tempRecordsCreated = False
                                    ' Clearing the ids makes SaveProcedure register a new
                                    ' procedure instead of updating the deleted one, and keeps the
                                    ' cleanup checks below from firing.
                                    newProcInfo.ManProcId = Guid.Empty
                                    newProcInfo.Debtor.Id = Guid.Empty
                                End If

                                ' Окончание регистрации процедуры
                            Case ProcedureStep.SkipExchange
                                TraceRegister(debtorShortName, "Обмен данных пропущен, будет открыта форма регистрации процедуры из PDF.")
                                needCreateNewProcedure = True
                                skipExchange = True
                            Case ProcedureStep.BackToSelectProcedure
                                TraceRegister(debtorShortName, "Возврат к списку процедур на регистрацию.")
                                ' The loop condition still holds because procSelectResult is None
                                ' or BackToSelectProcedure here, so the selection dialog reopens.
                                Continue While
                        End Select
                    End If

                    ' Отображение формы регистрации процедуры
                    TraceRegister(debtorShortName, "Начало открытия формы сохранения данных по процедуре")
                    ' needCreateNewProcedure is passed as the form's skipChanged argument; on OK
                    ' the form's edited info replaces newProcInfo.
                    procSelectResult = ShowProcedureScheduleForm(newProcInfo, needCreateNewProcedure, skipExchange)

                    ' Besides Cancel, any value other than None or BackToSelectProcedure ends the
                    ' loop; only RegisterProcedure saves anything.
                    Select Case procSelectResult
                        Case FormStep.Cancel
                            TraceRegister(debtorShortName, "Форма сохранения данных по процедуре закрыта - регистрация процедуры отменена.")
                            ' очищаем процедуру
                            If tempRecordsCreated AndAlso newProcInfo.ManProcId <> Guid.Empty Then
                                DeleteTempProcedure(newProcInfo)
                            End If
                            Exit While
                        ' No Exit here, so the loop restarts with a fresh procedure after the
                        ' temporary records are removed.
                        Case FormStep.BackToSelectProcedure
                            TraceRegister(debtorShortName, "Форма сохранения данных по процедуре закрыта - возврат к выбору процедуры из списка.")
                            ' очищаем процедуру
                            If tempRecordsCreated AndAlso newProcInfo.ManProcId <> Guid.Empty Then
                                DeleteTempProcedure(newProcInfo)
                            End If
                        Case FormStep.RegisterProcedure
                            ' A procedure entered through the standard form has no name logged
                            ' yet, so it is taken from the form's result.
                            If String.IsNullOrEmpty(debtorShortName) Then
                                debtorShortName = newProcInfo.Debtor.ShortName
                            End If
                            ' Форма сохранения закрыта OK - регистрируем процедуру
                            TraceRegister(debtorShortName, "Форма сохранения данных по процедуре закрыта - данные по процедуре будут сохранены.")

                            ' SaveProcedure decides between a new registration and an update of
                            ' the temporary records by ManProcId.
                            SaveProcedure(newProcInfo)

                            newProcResult.ManProcId = newProcInfo.ManProcId
                            newProcResult.ManagerId = newProcInfo.ManagerId
                            newProcResult.DebtorId = newProcInfo.Debtor.Id
                            newProcResult.IsRegisterFinished = True
                    End Select
                End While


            Catch ex As Exception
                ' Если в базе теоретически уже создалась процедура, то её необходимо удалить
                If tempRecordsCreated AndAlso newProcInfo.ManProcId <> Guid.Empty Then
                    ' A nested Try keeps a cleanup failure from replacing the original error that
                    ' is reported below.
                    Try
                        DeleteTempProcedure(newProcInfo)
                    Catch
                        ' Ошибка удаления уже записана в журнал в DeleteTempProcedure
                    End Try
                End If

                'При регистрации произошла ошибка, потому делаем логирование
                Alert.Error(String.Format("Произошла ошибка в ходе регистрации процедуры, причина: {0}", ex.Message), ex)
            End Try

            Return newProcResult
        End Function

        ''' <summary>
        ''' Отображение диалога выбора процедуры из списка
        ''' </summary>
        Private Function ShowSearchProcedureForm(ByRef info As CourtProcedureInfo) As RegistrationStep
            ' Nothing is the enum's default value; both branches overwrite it.
            Dim procResult As RegistrationStep = Nothing
            Using procSchedule As New ProcedureSelectionForm(info.ManagerId)
                If procSchedule.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
                    If procSchedule.Result = RegistrationStep.ProcedureSelected Then
                        ' Only a real selection replaces the caller's object; otherwise the caller
                        ' keeps its fresh info with only ManagerId set.
                        info = procSchedule.SelectedProcedureInfo
                    End If
                    procResult = procSchedule.Result
                Else
                    ' Any close other than OK counts as Cancel, which RunRegistration treats as
                    ' abandoning registration.
                    procResult = RegistrationStep.Cancel
                End If
            End Using
            Return procResult
        End Function

        ''' <summary>
        ''' Отображение диалога настройки обмена данных
        ''' </summary>
        ''' <returns>
        ''' Перечисление ProcedureStep со следующими возможными значениями:
        ''' StartProcedureRegister - регистрация процедуры;
        ''' BackToSelectProcedure - возврат к выбору процедуры из списка;
        ''' None - форма настройки обмена данных была закрыта.
        ''' </returns>
        Private Function ShowDataExchangeSettings(info As CourtProcedureInfo, ByRef settings As DataExchangeSettingsExtended) As ProcedureStep
            Dim settingsResult As ProcedureStep = Nothing
            ' The form gets the selected procedure's OrderNumber along with the manager.
            Using procRegister As New ProcedureExchangeForm(info.ManagerId, info.OrderNumber)
                If procRegister.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
                    Dim res = procRegister._action
                    If res = ProcedureStep.StartProcedureRegister Then
                        ' Settings are taken from the form only when registration starts, so the
                        ' other outcomes leave the caller's empty settings untouched.
                        settings = procRegister._exchangeSettings
                    End If
                    settingsResult = res
                Else
                    ' None tells RunRegistration that the dialog was closed without OK and
                    ' registration must stop.
                    settingsResult = ProcedureStep.None
                End If
            End Using
            Return settingsResult
        End Function

        ''' <summary>
        ''' Отображение диалога регистрации процедуры
        ''' </summary>
        Private Function ShowProcedureScheduleForm(ByRef info As CourtProcedureInfo,
                                                   skipChanged As Boolean,
                                                   skipExchange As Boolean) As FormStep
            Dim procResult As FormStep
            ' The form receives the current info, including any temporary ManProcId. On OK its
            ' CourtProcInfo becomes the caller's info; any other close maps to Cancel.
            Using procSchedule As New ProcedureCreateForm(info, info.ManagerId, skipChanged, skipExchange)
                If procSchedule.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
                    info = procSchedule.CourtProcInfo
                    procResult = procSchedule.NextAction
                Else
                    procResult = FormStep.Cancel
                End If
            End Using
            Return procResult
        End Function

        ''' <summary>
        ''' Создание временной процедуры
        ''' </summary>
        Private Sub CreateTempProcedure(ByRef info As CourtProcedureInfo)
            ' Runs in three steps (create records, set the manager and debtor ids, write debtor
            ' data) and leaves the new ManProcId and Debtor.Id in info for the caller.
            Dim procRegistorBO As New GARTARO.Data.CS.ProcedureRegister.ProcedureRegisterBO(DB.g_Connection, info.ManagerId)
            Dim debtorShortName = info.Debtor.ShortName

            TraceRegister(debtorShortName, "Начало создания временной процедуры")

            ' Runs outside the Try, so if creation itself fails there is nothing to delete and the
            ' exception goes straight up.
            Dim tempRecords = procRegistorBO.CreateTempRecords(info.ManagerId)

            TraceRegister(debtorShortName, "Успешно создана временная процедура. Запись о процедуре сохранена в базе данных. ManprocID={0}", tempRecords.ManProcId)

            Try
                TraceRegister(debtorShortName, "Начало редактирования идентификаторов АУ и должника, во временной процедуре.")

                ' The returned container replaces the first one, so its ids are the ones copied
                ' into info and used for any rollback.
                tempRecords = procRegistorBO.UpdateTempRecordsId(info, tempRecords)
                TraceRegister(debtorShortName, "Успешно отредактированы идентификаторы АУ и должника, во временной процедуре.")

                ' Copied before UpdateDebtorProcedure because that call works from info, not from
                ' the container.
                info.Debtor.Id = tempRecords.DebtorId
                info.ManProcId = tempRecords.ManProcId

                TraceRegister(debtorShortName, "Начало редактирования данных должника временной процедуры. ManprocID={0}", tempRecords.ManProcId)

                procRegistorBO.UpdateDebtorProcedure(info)

                TraceRegister(debtorShortName, "Успешно отредактированы данные должника временной процедуры. Должник переименован в ""{0}"". ManprocID={1}", debtorShortName, tempRecords.ManProcId)

            Catch ex As Exception
                ' Any failure after the records exist removes them and then rethrows, so the
                ' caller never sees half-made temporary records.
                TraceRegister(debtorShortName, "Начало удаления записи о временной процедуре из базы данных, из-за ошибки. ManprocID={0}", tempRecords.ManProcId)

                procRegistorBO.DeleteTempRecords(tempRecords)

                TraceRegister(debtorShortName, "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}", tempRecords.ManProcId)

                ' A bare Throw rethrows with the original stack trace, which RunRegistration's
                ' Catch then reports.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Отмена регистации процедуры.
        ''' </summary>
        Private Sub DeleteTempProcedure(ByVal info As CourtProcedureInfo)
            ' Builds a container from info's ids, removes the procedure's storage folder, then
            ' removes the database records; any failure outside the folder step is logged and
            ' rethrown.
            Try
                Dim procRegistorBO As New GARTARO.Data.CS.ProcedureRegister.ProcedureRegisterBO(DB.g_Connection,
                                                                                            _managerId)
                Dim tempRegisterInfo As New GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer()
                tempRegisterInfo.DebtorId = info.Debtor.Id
                tempRegisterInfo.ManagerId = info.ManagerId
                tempRegisterInfo.ManProcId = info.ManProcId

                Dim debtorShortName = info.Debtor.ShortName

                ' A folder that cannot be removed is only logged, so the database records are
                ' still deleted.
                Try
                    TraceRegister(debtorShortName, "Начало удаления папки временной процедуры из файлового хранилища. ManprocID={0}",
                                  tempRegisterInfo.ManProcId)
                    procRegistorBO.DeleteProcedureFolder(tempRegisterInfo.ManProcId)
                    TraceRegister(debtorShortName, "Успешно завершено удаление папки временной процедуры из файлового хранилища. ManprocID={0}",
                                  tempRegisterInfo.ManProcId)
                Catch ex As Exception
                    _log.ErrorFormat(
                            "Произошла ошибка при удалении папки процедуры в файловом хранилище, должник: {0}, тип процедуры: {1}, ошибка: {2}",
                            info.Debtor.FullName, info.ProcedureType, ex.Message)
                End Try

                TraceRegister(debtorShortName, "Начало удаления записи о временной процедуре из базы данных. ManprocID={0}",
                              tempRegisterInfo.ManProcId)
                procRegistorBO.DeleteTempRecords(tempRegisterInfo)

                TraceRegister(debtorShortName, "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}",
                              tempRegisterInfo.ManProcId)
            Catch ex As Exception
                _log.Error("Произошла ошибка при удалении данных о временной процедуре", ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Сохранение настроек обмена данных.
        ''' </summary>
        Private Sub SaveDataExchangeSettings(settings As DataExchangeSettingsExtended, info As CourtProcedureInfo)
            ' Writes the settings against the temporary procedure's ids and the current user, so
            ' it needs CreateTempProcedure to have run first.
            Dim procRegistorBO As New GARTARO.Data.CS.ProcedureRegister.ProcedureRegisterBO(DB.g_Connection, _managerId)
            Dim tempRegisterInfo As New GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer()
            tempRegisterInfo.DebtorId = info.Debtor.Id
            tempRegisterInfo.ManagerId = info.ManagerId
            tempRegisterInfo.ManProcId = info.ManProcId
            procRegistorBO.UpdateDataExchangeSettings(settings, GARTAROState.CurrentUser.Id, tempRegisterInfo)
        End Sub

        ''' <summary>
        ''' Обмен данных
        ''' </summary>
        Private Function DataTransfer(ByRef info As CourtProcedureInfo, settings As DataExchangeSettingsExtended) As Boolean
            ' Copies the user's choices into DataTransferSettings and turns off the automatic-run
            ' options (calendar sync, content sync, debt sending, bidding, outcomes) for this
            ' single manual transfer.
            Dim settingsDb = New GALRIRIX.GARTARO.CaseBook.DataTransferSettings()
            settingsDb.GetCourtDates = settings.GetCourtDates
            settingsDb.DownloadEfrsbMessage = settings.DownloadEfrsbMessage
            settingsDb.ShouldSaveClaims = settings.ShouldSaveClaims
            settingsDb.SkipClaimsWithoutContactData = settings.SkipClaimsWithoutContactData
            settingsDb.SaveCourtDocs = settings.SaveCourtDocs
            settingsDb.ManagerId = info.ManagerId
            settingsDb.UserId = GARTAROState.CurrentUser.Id
            settingsDb.ProductEdition = GARTAROState.ProductEdition
            settingsDb.IsAutomatic = False
            settingsDb.IsSendDebtorsDebt = False
            settingsDb.SendKmForBidding = False
            settingsDb.AddEfirOutcomes = False
            settingsDb.GARTAROVersion = GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION_FULL
            settingsDb.ContentSyncPath = String.Empty
            settingsDb.DeleteContentAfterSync = False
            settingsDb.ShouldSyncWithGoogleCalendar = False
            settingsDb.ContractNumber = StartupModule.PendingConfig.ContractNumber
            settingsDb.Token = LicenseService.License.license_id

            Dim newProcInfo = New GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort()
            ' Needs acceptance and at least one of the three data options. For example,
            ' BankroTechAccept True with only SaveCourtDocs True gives True, while
            ' BankroTechAccept True with all three options False gives False.
            newProcInfo.AllowCTB = settings.BankroTechAccept AndAlso
                                   (settings.GetCourtDates OrElse settings.ShouldSaveClaims OrElse
                                    settings.SaveCourtDocs)
            newProcInfo.AllowSendRegistryToDatamart = settings.DatamartAccept
            newProcInfo.ManProcID = info.ManProcId
            ' The transfer form gets a list holding only the procedure being registered.
            Dim procInfoArray = New List(Of GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort)
            procInfoArray.Add(newProcInfo)

            settingsDb.Procedures = procInfoArray

            Using dataTranserForm As New GALRIRIX.GARTARO.CaseBook.DataTransferForm.DataTransferForm(settingsDb)
                ' The dialog's return value is ignored; only the form's Result decides success, so
                ' a cancelled or failed transfer returns False.
                dataTranserForm.ShowDialog(GARTAROState.MainForm)

                Return dataTranserForm.Result = GALRIRIX.GARTARO.CaseBook.DataTransferResult.Success
            End Using
        End Function

        ''' <summary>
        ''' Сохранение данных по процедуре
        ''' </summary>
        Friend Sub SaveProcedure(ByRef info As CourtProcedureInfo)
            Dim procRegistorBO As New GARTARO.Data.CS.ProcedureRegister.ProcedureRegisterBO(DB.g_Connection, info.ManagerId)
            ' An empty ManProcId means there are no temporary records (typed-in procedure, or
            ' records deleted after an empty exchange), so a new procedure is registered;
            ' otherwise the temporary records are turned into the saved procedure.
            If info.ManProcId = Guid.Empty Then
                procRegistorBO.RegisterNewProcedure(info, GARTAROState.CurrentUser.Id, Common.g_IsEnterprise)
            Else
                procRegistorBO.UpdateDebtorAndSaveProcedure(info, Common.g_IsEnterprise, GARTAROState.CurrentUser.Id)
            End If

            TraceRegister(info.Debtor.ShortName, "Процедура зарегистрирована и сохранена в базе данных.")

            ' Runs after the save so that the licence data and the setup below see the stored
            ' procedure's ids.
            LicenseChecker.SetManprocLastUpdate(info.ManagerId, info.ManProcId)

            ' The registered procedure's action statuses, appointments, folders and the manager's fee claims.
            Call New ManagerProcedureSetup(New GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer() With {
                .ManProcId = info.ManProcId, .ManagerId = info.ManagerId, .DebtorId = info.Debtor.Id}).Execute()
        End Sub

        ''' <summary>
        ''' True only when the manager row exists and its inn is neither null nor empty; only the
        ''' first returned row is checked.
        ''' </summary>
        Private Function IsManagerHaveProcedureResponsibilitiesInn() As Boolean
            Dim result As Boolean
            Dim managerDS As ManagerDS = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetById(_managerId)
            If managerDS.Manager.Count > 0 Then
                Dim manager As ManagerDS.ManagerRow = managerDS.Manager.Item(0)
                ' IsinnNull is tested first because a typed DataSet column accessor throws on a
                ' database null.
                result = Not manager.IsinnNull AndAlso Not String.IsNullOrEmpty(manager.inn)
            Else
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Public so callers can check before starting. Trial installs, an empty manager id and
        ''' enterprise mode never ask for data; otherwise data is needed when the manager's INN is
        ''' missing.
        ''' </summary>
        Public Function NeedsManagerData() As Boolean
            Dim result As Boolean
            If LicenseChecker.IsTrial() Then
                result = False
            ElseIf Me._managerId = Guid.Empty _
                OrElse Common.g_IsEnterprise Then
                result = False
            Else
                Try
                    result = Not IsManagerHaveProcedureResponsibilitiesInn()
                Catch ex As Exception
                    _log.Error("Произошла ошибка при загрузке ИНН управляющего", ex)
                    ' A failed load counts as missing data, so the manager form is shown instead
                    ' of registration failing.
                    result = True
                End Try
            End If
            Return result
        End Function

        ''' <summary>
        ''' The debtor name is added to the log line only once it is known.
        ''' </summary>
        Private Sub TraceRegister(debtorShortName As String, message As String)
            If Not String.IsNullOrEmpty(debtorShortName) Then
                _log.InfoFormat("Регистрация процедуры ""{0}""  -  {1}", debtorShortName, message)
            Else
                _log.InfoFormat("Регистрация процедуры  -  {0}", message)
            End If
        End Sub

        ''' <summary>
        ''' Calls with no arguments bind to the two-parameter overload, so messages without
        ''' arguments never go through String.Format and may contain braces.
        ''' </summary>
        Private Sub TraceRegister(debtorShortName As String, message As String, ByVal ParamArray args() As Object)
            Dim mess = String.Format(message, args)
            TraceRegister(debtorShortName, mess)
        End Sub

    End Class

End Namespace
