' Runs the procedure-level commands of the manager procedure form: moving a procedure to another
' procedure type, closing or reopening it, and deleting it. It also accrues monthly manager-fee
' claims, keeps the procedure folders on disk in step, and sorts the team grid from its context
' menu. AccrueMonthlyClaims picks a start and an end date from the tab models and calls
' AddCreditorClaim once per month, and each call commits its own transaction. MoveProcedureClick
' sets _formMode to 3, a mode EnsureProcedureFolders treats like 1. These methods share the
' identifiers _managerId, _procedureId, _deptorId2 and _manProcId and the in-memory
' _currentProcedureRow.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GARTARO.Domain
Imports GARTARO.UserPermission


Namespace CreditorClaims

Partial Public Class ManagerProcedureForm
  Inherits System.Windows.Forms.Form
  Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Private Fields"

#End Region

#Region "Fields"

#End Region

#Region "Controls"

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Creates the manager's fee claims month by month between a start and an end date. Inner months
  ''' get the full fee, while the first and last months are prorated by days.
  ''' </summary>
  Private Sub AccrueMonthlyClaims(procedureRow As ManagerProcedureDS.ManagerProcedureRow)
    ' Absent-debtor procedures and "other" procedures get no fee accruals at all.
    If procedureRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ОтсутствующийДолжник) _
      OrElse procedureRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПрочаяПроцедура) Then
      Return
    End If

    'Получаем Контакт АУ
    Dim managerDs As ManagerDS = ManagerBO.GetById(_managerId)
    Dim contacts As ContactDS.ContactDataTable
      ' Looks up the contact whose INN matches the manager's. Single quotes are doubled so that an
      ' apostrophe cannot break the filter string. When several contacts match, the first one is
      ' used.
      contacts = ContactBO.GetAll(String.Format("inn = '{0}'", CStr(managerDs.Manager(0).inn).Replace("'", "''"))).Contact
    Dim drContact As ContactDS.ContactRow
    ' When no contact exists yet, one is created from the manager row and read back inside the
    ' same ReadCommitted transaction. The transaction is committed before the new contact is
    ' logged.
    If contacts.Rows.Count = 0 Then
      Dim trans As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

      Dim newID As Guid = ContactBO.CreateContactOnBasisManager(managerDs.Manager(0), trans)
      Dim managerContactDs As ContactDS = ContactBO.GetById(newID, trans)
      trans.Commit()
      ContactLogger.LogContact(managerContactDs, "", _manProcId)
      drContact = managerContactDs.Contact(0)
    Else
      drContact = contacts.Item(0)
    End If
    'Перебираем даты на вкладках - Дата внесения платы, назначения, начала процедуры и тд. выбираем первую непустую
    'чтобы потом посчитать количество месяцев между ней и датой окончания.

    Dim feeDate As String = _additionalTab.ManagerFeeDate
    Dim assignResoluteDate As String = _generalTab.ManagerAssingFoundation.ResoluteDate
    Dim assignDocDate As String = _generalTab.ManagerAssingFoundation.DocDate
    Dim beginResoluteDate As String = _generalTab.BeginFoundation.ResoluteDate
    Dim beginDocDate As String = _generalTab.BeginFoundation.DocDate
    Dim continueDate As String = _generalTab.ContinueDate
    Dim finishDate As String = _generalTab.FinishDate

    ' The start is the first non-empty value among the fee date, the assignment resolution date,
    ' the assignment document date, the begin resolution date and the begin document date. The end
    ' is the continuation date, else the finish date. Both stay Date.MinValue when none is filled.
    Dim dateBegin As Date
    Dim dateEnd As Date

    If Not String.IsNullOrEmpty(feeDate) Then
      dateBegin = Util.ParseDate(feeDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(assignResoluteDate) Then
      dateBegin = Util.ParseDate(assignResoluteDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(assignDocDate) Then
      dateBegin = Util.ParseDate(assignDocDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(beginResoluteDate) Then
      dateBegin = Util.ParseDate(beginResoluteDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(beginDocDate) Then
      dateBegin = Util.ParseDate(beginDocDate, Util.DateFormat.Default)
    End If
    'тоже самое с датами

    If Not String.IsNullOrEmpty(continueDate) Then
      dateEnd = Util.ParseDate(continueDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(finishDate) Then
      dateEnd = Util.ParseDate(finishDate, Util.DateFormat.Default)
    End If
    'Вывести окно с предложением создать записи о вознаграждении, только если процедура была продлена
    If Not String.IsNullOrEmpty(continueDate) Then
      ' This chain applies only when a continuation date is set. With no recorded _extensionDate
      ' the user is asked, and "No" stops the accrual. A recorded extension later than the new
      ' continuation date only shows a notice. An earlier one asks the user and, on "Yes", starts
      ' from _extensionDate so that only the added months are accrued. An equal one keeps the
      ' start chosen above.
      If _extensionDate = Date.MinValue AndAlso Not Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?") Then
        Return
      ElseIf _extensionDate <> Date.MinValue Then
        If _extensionDate > Util.ParseDate(continueDate, Util.DateFormat.Default) Then
          Alert.Info(Me, "Дата продления процедуры изменилась, но записи о вознаграждениях АУ не были созданы. Проверьте корректность данных в разделе Текущие требования")
          Return
        ElseIf _extensionDate < Util.ParseDate(continueDate, Util.DateFormat.Default) Then
          If Not Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?") Then
            Return
          Else
            dateBegin = _extensionDate
          End If
        End If
      ElseIf Not String.IsNullOrEmpty(feeDate) AndAlso Util.ParseDate(feeDate, Util.DateFormat.Default) > Util.ParseDate(finishDate, Util.DateFormat.Default) Then
        ' These branches run only when no extension was recorded and the user agreed. The start
        ' moves to the fee date or the assignment document date when that lies after the finish
        ' date. Otherwise it moves to the finish date, unless _isDateFixed is set, in which case
        ' the earlier pick stays.
        dateBegin = Util.ParseDate(feeDate, Util.DateFormat.Default)
      ElseIf Not String.IsNullOrEmpty(assignDocDate) AndAlso Util.ParseDate(assignDocDate, Util.DateFormat.Default) > Util.ParseDate(finishDate, Util.DateFormat.Default) Then
        dateBegin = Util.ParseDate(assignDocDate, Util.DateFormat.Default)
      ElseIf Not _isDateFixed Then
        dateBegin = Util.ParseDate(finishDate, Util.DateFormat.Default)
      End If
      ' When a continuation date exists, it is always the end of the accrual period.
      dateEnd = Util.ParseDate(continueDate, Util.DateFormat.Default)
    ElseIf Not String.IsNullOrEmpty(finishDate) Then
      dateEnd = Util.ParseDate(finishDate, Util.DateFormat.Default)
    End If

    ' Claims are created only when a start was found and the start and end fall in different
    ' calendar months. A period inside a single month accrues nothing.
    If dateBegin <> Date.MinValue AndAlso (dateBegin.Year <> dateEnd.Year OrElse dateBegin.Month <> dateEnd.Month) Then
      Try
        'Получем сумму вознаграждения по процедуре
        Dim managerFee As Decimal = CDec(IIf(Not String.IsNullOrEmpty(_additionalTab.ManagerFee), _additionalTab.ManagerFee, 0))
        For Each claimMonth As Date In Util.GetMonthsBetweenTwoDate(dateBegin, dateEnd)
          ' A month that is neither the start month nor the end month gets the whole fee.
          If (claimMonth.Year <> dateBegin.Year OrElse claimMonth.Month <> dateBegin.Month) _
            AndAlso (claimMonth.Year <> dateEnd.Year OrElse claimMonth.Month <> dateEnd.Month) Then
            Dim t As Decimal = managerFee
            Me.AddCreditorClaim(drContact, 0, 11, procedureRow, claimMonth, t, dateEnd)
          Else
            'Рассчитываем стоимость пропорционально количеству дней, за которые АУ начислено вознаграждение
            Dim partialFee As Decimal
            If claimMonth.Year = dateBegin.Year AndAlso claimMonth.Month = dateBegin.Month Then
              ' In the start month, the fee is split by days from the start day through the
              ' month's end, inclusive. For example, a fee of 30000 in a 30-day month starting on
              ' day 21 gives 30000 / 30 * 10 = 10000.
              partialFee = (managerFee / Date.DaysInMonth(claimMonth.Year, claimMonth.Month)) * (Date.DaysInMonth(dateBegin.Year, dateBegin.Month) - dateBegin.Day + 1)
            Else
              ' In the end month, only the days before the end day count. For example, a fee of
              ' 31000 in a 31-day month ending on day 11 gives 1000 * 10 = 10000.
              partialFee = (managerFee / Date.DaysInMonth(claimMonth.Year, claimMonth.Month)) * (dateEnd.Day - 1)
            End If
            ' An end on day 1 of the end month gives a zero share, so no claim row is created for
            ' that month.
            If claimMonth.Year <> dateEnd.Year OrElse claimMonth.Month <> dateEnd.Month OrElse dateEnd.Day <> 1 Then
              Me.AddCreditorClaim(drContact, 0, 11, procedureRow, claimMonth, partialFee, dateEnd)
            End If
          End If
        Next
      Catch ex As Exception
        ' An error stops the remaining months. Claims from earlier months stay saved, because each
        ' AddCreditorClaim call commits on its own.
        Alert.Error("Ошибка при создании текущего требования", ex)
      End Try
      ' The refresh is sent even after an error, but only when the date condition above held.
      GARTAROBaseController.Instance.DoCommand("Refresh")
    End If
  End Sub

  ''' <summary>
  ''' Builds one claim row in a new CreditorRegistryDS and saves it in a single transaction. When
  ''' the creditor has no registry entry for this queue and part yet, a registry row is added and
  ''' saved with it. Any failure rolls back and rethrows to the caller.
  ''' </summary>
  Private Sub AddCreditorClaim(contactRow As ContactDS.ContactRow, part As Byte, queue As Byte, procedureRow As ManagerProcedureDS.ManagerProcedureRow, claimMonth As Date, claimSum As Double, lastDate As Date)
    Dim trans As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
    Try
      Dim rs As New CreditorRegistryDS

      Dim newCreditorRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(rs)

      newCreditorRow._contact_id = contactRow.contact_id
      ' In the month of lastDate the claim carries lastDate itself. Any other month carries its
      ' last day, so a 30-day month gives day 30.
      If lastDate.Year = claimMonth.Year AndAlso lastDate.Month = claimMonth.Month Then

        newCreditorRow.claim_date = lastDate
      Else
        newCreditorRow.claim_date = New DateTime(claimMonth.Year, claimMonth.Month, Date.DaysInMonth(claimMonth.Year, claimMonth.Month))
      End If

      newCreditorRow.include = True

      newCreditorRow.manproc_id = Me._manProcId
      newCreditorRow.claim_sum = Math.Round(claimSum, 2)
      newCreditorRow._part = part
      newCreditorRow._name = contactRow.ContactFullName
      ' The line and claim numbers are read through the open transaction, so they are taken in the
      ' same unit of work as the insert.
      newCreditorRow.number_line = CreditorClaimBO.GetNextNumberLine(Me._manProcId, queue, part, Guid.Empty, trans)
      newCreditorRow.claim_no = CreditorClaimBO.GetNextNumber(Me._manProcId, Guid.Empty, queue, trans)

      Dim prd As ProcedureDS = ProcedureBO.GetById(_procedureId, trans)
      Dim drProcedure As ProcedureDS.ProcedureRow = prd.Procedure(0)
      ' The commitment text follows the parent procedure type. A procedure with no parent, or with
      ' a parent not listed here, leaves the commitment unset.
      If Not drProcedure.Isparent_idNull Then
        If drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.КонкурсноеПроизводство) _
          OrElse drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ОтсутствующийДолжник) Then
          newCreditorRow.commitment = "Вознаграждение конкурсного управляющего"
        ElseIf drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Наблюдение) Then
          newCreditorRow.commitment = "Вознаграждение временного управляющего"
        ElseIf drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеструктуризацияДолгов) _
          OrElse drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмущества) Then
          newCreditorRow.commitment = "Вознаграждение финансового управляющего"
        ElseIf drProcedure.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ВнешнееУправление) Then
          newCreditorRow.commitment = "Вознаграждение внешнего управляющего"
        End If
      End If
      Dim courtDs As ContactDS = ContactBO.GetById(procedureRow.contact_id, trans)
        Dim courtName As String = String.Empty
        ' The court's last name is put into the genitive case. When that gives an empty string,
        ' the full contact name is used instead.
        courtName = StringUtils.GetTextToPadezh(courtDs.Contact.Item(0).lastname, Padezh.Родительный)
      If courtName = String.Empty Then _
        courtName = courtDs.Contact.Item(0).ContactFullName

      ' The reason starts with "Определение" when the begin foundation is not a definition or the
      ' assignment foundation serves as the begin foundation, and with "Решение" otherwise. The
      ' claim date is joined by VB's default date-to-string conversion.
      If Not _generalTab.BeginFoundation.IsDefinition OrElse _generalTab.ManagerAssingFoundation.AsBeginFoundation Then
        newCreditorRow.reason = "Определение " & courtName & " по делу № " & procedureRow.verdict_id & " от " & newCreditorRow.claim_date
      ElseIf _generalTab.ManagerAssingFoundation.AsBeginFoundation = False Then
        newCreditorRow.reason = "Решение " & courtName & " по делу № " & procedureRow.verdict_id & " от " & newCreditorRow.claim_date
      End If

      ' Fills rs with any existing registry rows for this creditor, queue and part. When none
      ' exist, the new registry row goes into the same dataset, so Create saves both rows
      ' together.
      CreditorRegistryBO.GetByCreditor(Me._manProcId, queue, part, newCreditorRow._contact_id, rs, False, trans)
      If rs.CreditorRegistry.Count = 0 Then
        Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(rs)
        newCreditorRow.registry_id = rowRegistry.registry_id
        rowRegistry.manproc_id = Me._manProcId
        rowRegistry.queue = queue
        rowRegistry.part = part
        rowRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(Me._manProcId, contactRow.contact_id, trans)
        rowRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(Me._manProcId, queue, part, Guid.Empty, trans)
        rowRegistry.contact_id = contactRow.contact_id
        rowRegistry.date_in = newCreditorRow.claim_date
        rs.CreditorRegistry.AddCreditorRegistryRow(rowRegistry)
      Else
        newCreditorRow.registry_id = rs.CreditorRegistry(0).registry_id
      End If
      newCreditorRow.Setclaim_ref_idNull()
      ' Index 0 is either the existing registry row or the one just added, so the claim takes its
      ' queue from there.
      newCreditorRow._queue = rs.CreditorRegistry(0).queue
      rs.CreditorClaim.AddCreditorClaimRow(newCreditorRow)
      CreditorClaimBO.Create(rs, String.Empty, trans)
      trans.Commit()
    Catch
      trans.Rollback()
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' In modes 1 and 3, builds the procedure folder and its fixed subfolders from the procedure type
  ''' currently shown on the general tab. In other modes it moves the folder only when the manager
  ''' changed.
  ''' </summary>
  Private Sub EnsureProcedureFolders(procedureRow As ManagerProcedureDS.ManagerProcedureRow, isManagerChanged As Boolean, oldManagerId As Guid)


    If _formMode = 1 OrElse _formMode = 3 Then
      Dim ManProcInfo As New ManProcGeneralTab
      Try
#Disable Warning BC42016
        ' When the script call or the JSON parse fails, the error is only logged and the default
        ' ManProcGeneralTab instance is kept.
        ManProcInfo = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(wbMainInfo.InvokeScript("return window.getContentFromTab();"))
#Enable Warning BC42016
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")
      End Try
      Dim procedureTypeId As Guid = ManProcInfo.ProcedureType.TypeId

      ' The type id comes from the tab, not from procedureRow, so after a move (mode 3) the folder
      ' follows the new type.
      Dim pfPath As String = FileStorageBO.GetProcedureFolderPath(_managerId, _deptorId2, procedureTypeId, Nothing)

      If Not IO.Directory.Exists(pfPath) Then
        IO.Directory.CreateDirectory(pfPath)
      End If

      ' Directories are created only when missing, so repeated calls leave existing folders
      ' unchanged.
      For Each folder As String In _subfolderNames
        Dim subPath As String = IO.Path.Combine(pfPath, folder)
        If Not IO.Directory.Exists(subPath) Then
          IO.Directory.CreateDirectory(subPath)
        End If
      Next
      FileStorageBO.CreateCorespondenceFolder(procedureRow.manproc_id, Nothing)
    Else
      If isManagerChanged Then
        'Делаем замену папки процедуры
        Dim sourcePath As String = FileStorageBO.GetProcedureFolderPath(oldManagerId, procedureRow.deptor_id, procedureRow.procedure_id, Nothing)
        Dim targetPath As String = FileStorageBO.GetProcedureFolderPath(_managerId, procedureRow.deptor_id, procedureRow.procedure_id, Nothing)
        Dim managerPath As String = FileStorageBO.GetManagerFolderPath(_managerId, Nothing)
        Try
          If Not IO.Directory.Exists(managerPath) Then
            IO.Directory.CreateDirectory(managerPath)
          End If
          If IO.Directory.Exists(sourcePath) Then
            IO.Directory.Move(sourcePath, targetPath)
          End If
          CourtDocumentsBO.ChangeManagerFolderOfFileStorageDocuments(procedureRow.manproc_id, sourcePath, targetPath)
        Catch ex As Exception
          ' Move failures are not rethrown. The user is shown both paths so the folder can be
          ' copied by hand.
          _log.Error("Ошибка при переносе папки процедуры в папку нового управляющего", ex)
          Alert.Warning(Me, "При переносе директории процедуры в папку нового управляющего произошла ошибка." & Environment.NewLine &
                        "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & Environment.NewLine &
                        """" & sourcePath & """" & Environment.NewLine &
                        "в директорию " & Environment.NewLine &
                        """" & targetPath & """" & Environment.NewLine &
                        "с помощью средств операционной системы вашего компьютера.")
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Moves the procedure to another procedure type. The steps are: block local-database mode, check
  ''' permission, fetch move targets, pick a dialog, check disk space for photos, then either switch
  ''' in memory (list dialog) or call ManagerProcedureBO.Move.
  ''' </summary>
  Private Sub MoveProcedureClick(sender As Object, e As EventArgs) Handles btnMove.Click
    If Settings.Instance.IsLocalDB Then
      Alert.Warning(Me, "Перевод процедуры недоступен в автономном режиме. Для перевода процедуры перейдите в основной режим.")
      Return
    End If
    Try
      If Common.g_IsEnterprise Then
        ' In enterprise mode, the user needs update rights at the employer level on the project
        ' group. An exception during the check is treated as a denial.
        If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
          Exit Sub
        End If
      End If
    Catch ex As Exception
      _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
      Exit Sub
    End Try

    Dim moveProc As List(Of ItemList) = Nothing
    ' When fetching the targets throws, the error is logged, moveProc stays Nothing, and the flow
    ' still goes on to the dialog.
    Try
      Dim mpDataRow = ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure(0)
      moveProc = ManagerProcedureBO.GetProceduresForMove(mpDataRow.manager_id, mpDataRow.deptor_id, mpDataRow.procedure_id)
      If moveProc.Count = 0 Then
        Alert.Info(Me, "Не найдена процедура для перевода. Перевод невозможен.")
        Exit Sub
      End If
    Catch ex As Exception
      _log.ErrorFormat("Ошибка при получении списка доступных для перевода процедур: {0}", ex)
    End Try

    Dim mpf As ManProcMoveProcedure = Nothing
    Dim dlgr As DialogResult = Nothing
    Dim listProcedureMove As Boolean = False
    ' When measures are loaded, the target-list dialog is used, otherwise the plain move dialog.
    ' MoveProcedureData is read inside Using, before the dialog is disposed.
    If _isMeasuresLoaded Then
      listProcedureMove = True
      Using mpfMoveProcedureList As New ProcedureMoveToRdForm(Me._manProcId, moveProc)
        dlgr = mpfMoveProcedureList.ShowDialog(Me)
        mpf = mpfMoveProcedureList.MoveProcedureData
      End Using
    Else
      Using mpfMoveProcedure As New ManagerProcedureMoveForm(Me._manProcId)
        dlgr = mpfMoveProcedure.ShowDialog(Me)
        mpf = mpfMoveProcedure.MoveProcedureData
      End Using
    End If
    ' LastCommand is set even when the dialog is cancelled.
    Me.LastCommand = ProcedureEvent.MoveProcedure

    If dlgr = DialogResult.OK Then
      Me._deptorId = mpf.NewProcedureType.TypeId

      Dim leftSpace As Long
      Try
        ' A negative result is the shortfall in bytes and is shown in KB. For example, -2048 is
        ' shown as 2 KB.
        leftSpace = PhotoBO.IsDiskFreeSpaceEnougth(Me._managerId, Me._procedureId, Me._deptorId2)
        If leftSpace < 0 Then
          MessageBox.Show(Me, "Недостаточно места на диске для копирования фотографий. Освободите " & CLng(leftSpace * -1 / 1024) & " КБ ", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub
        End If
      Catch ex As BOException
        ' Only the "Folder in recycle" BOException lets the user choose to go on. Answering "Yes"
        ' clears _cancelMoveOnMissingPhotos and continues, and any other BOException is rethrown.
        If ex.Message = "Folder in recycle" Then
          _cancelMoveOnMissingPhotos = (Not Alert.YesNo(Me, "Папка с фотографиями объектов КМ не найдена, возможно она была удаленна. Продолжить перевод процедуры?"))
          If _cancelMoveOnMissingPhotos Then Exit Sub
        Else
          Throw
        End If
      End Try

      ' The old procedure id is kept in _managerProcedureId before it is replaced. Mode 3 makes
      ' EnsureProcedureFolders build folders for the new type.
      Me._managerProcedureId = Me._procedureId
      Me._formMode = 3

      ' The list-dialog path calls no Move. It rewrites _currentProcedureRow in memory from the
      ' new procedure type, clears the registry close date, and prepares the tabs through
      ' PrepareMoveTabs.
      If listProcedureMove Then
        Me._procedureId = mpf.NewProcedureType.TypeId
        Me._currentProcedureRow.procedure_id = mpf.NewProcedureType.TypeId

        Dim procedureDs As ProcedureDS = ProcedureBO.GetById(mpf.NewProcedureType.TypeId, Nothing)
        If procedureDs.Procedure.Count > 0 Then
          Dim pr As ProcedureDS.ProcedureRow = procedureDs.Procedure(0)
          Me._currentProcedureRow.p_name = pr.shortname
          If Not pr.Isparent_idNull Then
            Me._currentProcedureRow.p_parent_id = pr.parent_id
          Else
            Me._currentProcedureRow.Setp_parent_idNull()
          End If
          Me._currentProcedureRow.p_readablename = pr.name
        End If
        Me._currentProcedureRow.manproc_id = _manProcId
        Me._currentProcedureRow.Setregistryclose_dateNull()
        'Обновить имя должника
        Dim dbtrDs As DeptorDS = DeptorBO.GetById(_deptorId2)
        Dim dbtr As DeptorDS.DeptorRow = dbtrDs.Deptor(0)
        ' For property-realization and debt-restructuring procedures, when any part of the
        ' debtor's name is empty, the name is split on whitespace into at most three parts. For
        ' example, "A B C D" gives "A", "B" and "C D".
        If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмущества) _
           OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеструктуризацияДолгов) Then
          If ((String.IsNullOrEmpty(dbtr.last_name)) OrElse (String.IsNullOrEmpty(dbtr.first_name)) OrElse (String.IsNullOrEmpty(dbtr.middle_name))) Then
            Dim spaceRegex As New Regex("\s")
            Dim FIO() As String = spaceRegex.Split(dbtr.name, 3)
            If (FIO.Length > 0) Then dbtr.last_name = FIO(0)
            If (FIO.Length > 1) Then dbtr.first_name = FIO(1)
            If (FIO.Length > 2) Then dbtr.middle_name = FIO(2)
            DeptorBO.Update(dbtrDs)
          End If
        End If

        Me.PrepareMoveTabs(mpf)
        tabProps.SelectedIndex = 0
      Else
        ' Move returns the new row. _procedureId is taken from it and the cached measures are
        ' cleared before ResetProcedureForMove rebuilds the form.
        Me._currentProcedureRow = ManagerProcedureBO.Move(Me._managerId, Me._procedureId, Me._deptorId2, Me._deptorId)
        Me._procedureId = Me._currentProcedureRow.procedure_id

        Me.LastCommand = ProcedureEvent.MoveProcedure
        Me._measures.Clear()

        'Обновить имя должника
        Dim dbtrDs As DeptorDS = DeptorBO.GetById(_deptorId2)
        Dim dbtr As DeptorDS.DeptorRow = dbtrDs.Deptor(0)
        If _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмущества) _
           OrElse _procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеструктуризацияДолгов) Then
          If ((String.IsNullOrEmpty(dbtr.last_name)) OrElse (String.IsNullOrEmpty(dbtr.first_name)) OrElse (String.IsNullOrEmpty(dbtr.middle_name))) Then
            Dim spaceRegex As New Regex("\s")
            Dim FIO() As String = spaceRegex.Split(dbtr.name, 3)
            If (FIO.Length > 0) Then dbtr.last_name = FIO(0)
            If (FIO.Length > 1) Then dbtr.first_name = FIO(1)
            If (FIO.Length > 2) Then dbtr.middle_name = FIO(2)
            DeptorBO.Update(dbtrDs)
          End If
        End If

        Me.ResetProcedureForMove(mpf)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Toggles the closed state by passing the negation of the current flag. This needs leader-level
  ''' update rights in enterprise mode.
  ''' </summary>
  Private Sub CloseProcedureClick(sender As Object, e As EventArgs) Handles btnClose.Click 'Закрыть / открыть процедуру
    Try
      If Common.g_IsEnterprise Then
        If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonLeader.Update) Then
          Alert.Warning(Me, PermissionChecker.NotEnoughLeaderAccessLevel())
          Exit Sub
        End If
      End If
    Catch ex As Exception
      _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      Alert.Warning(Me, PermissionChecker.NotEnoughLeaderAccessLevel())
      Exit Sub
    End Try

    Try
      ' An ArgumentException from creating the archive folder only warns the user, and closing
      ' still goes ahead.
      FileStorageBO.InitArchFolder(Me._managerId)
    Catch ex As ArgumentException
      _log.Error(ex)
      Alert.Warning(Me, "Не удалось создать архив: " & ex.Message)
    End Try
    ManagerProcedureBO.CloseProcedure(Me._managerId, Me._procedureId, Me._deptorId2, Not Me._currentProcedureRow.closed)
    ' While these lines run, _currentProcedureRow still holds the state from before the toggle. An
    ' open procedure being closed gets the current time, and one being reopened gets Nothing.
    Dim closeDate As Date? = New Date?()
    If Not Me._currentProcedureRow.closed Then
      closeDate = New Date?(Date.Now)
    End If
    ManagerProcedureBO.UpdateGARTAROProcedureCloseDate(Me._manProcId, closeDate)
    ' For КП and ОД procedures being closed, the debtor is closed as well when CheckDeptorClosed
    ' returns True. Because Or is used, both comparisons are always evaluated.
    If Me._currentProcedureRow.p_shortname = "КП" Or Me._currentProcedureRow.p_shortname = "ОД" Then
      If Not Me._currentProcedureRow.closed Then
        If ManagerProcedureBO.CheckDeptorClosed(Me._deptorId2) Then
          DeptorBO.Close(Me._deptorId2, Not Me._currentProcedureRow.closed)
        End If
      End If
    End If
    ' When a procedure is reopened, the debtor is reopened too if CheckDeptorClosed returns False.
    If Me._currentProcedureRow.closed Then
      If Not ManagerProcedureBO.CheckDeptorClosed(Me._deptorId2) Then
        DeptorBO.Close(Me._deptorId2, False)
      End If
    End If
    ' Reloading brings _currentProcedureRow and the tabs up to the new closed state.
    Me.LoadExistingProcedure()
  End Sub

  ''' <summary>
  ''' Deletes the procedure and everything linked to it after a permission check and a confirmation.
  ''' On denial, DialogResult is set to None so that a modal form stays open.
  ''' </summary>
  Public Sub DeleteProcedure() Implements IManagerProcedureForm.DeleteProcedure
    Try
      If Common.g_IsEnterprise Then
        If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.ManagerProcedure.Delete) Then
          Alert.Warning(Me, "Доступ запрещен. Удалить процедуру может только суперпользователь или руководитель данной процедуры.")
          Me.DialogResult = DialogResult.None
          Exit Sub
        End If
      End If
    Catch ex As Exception
      _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      Alert.Warning(Me, "Доступ запрещен. Удалить процедуру может только суперпользователь или руководитель данной процедуры.")
      Me.DialogResult = DialogResult.None
      Exit Sub
    End Try

    If Alert.YesNo(Me, "ПОСЛЕ УДАЛЕНИЯ ПРОЦЕДУРЫ ВЕРНУТЬ ДАННЫЕ НЕВОЗМОЖНО" & vbCrLf &
                   "ЕСЛИ ВЫ СОМНЕВАЕТЕСЬ, ТО НЕ УДАЛЯЙТЕ ПРОЦЕДУРУ" & vbCrLf &
                   "При удалении процедуры будут удалены ВСЕ связанные с ней записи, такие как реестр кредиторов, архив документов, делопроизводство, конкурсная масса и так далее…" & vbCrLf & vbCrLf &
                   "Вы уверены, что желаете удалить процедуру?") Then
      Try
        ' Only an IOException is caught and shown. On success, LastCommand records the deletion
        ' before the form closes.
        ManagerProcedureBO.CascadeDelete(Me._managerId, Me._procedureId, Me._deptorId2, Nothing)

        Me.LastCommand = ProcedureEvent.ProcedureDelete
        Me._continueDateChanged = False

        Me.Close()
      Catch ex As IO.IOException
        _log.Error(ex)
        Alert.Warning(Me, ex.Message)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' When the sort menu pops up, the item for the team grid's current sort column is marked. Errors
  ''' are only logged.
  ''' </summary>
  Private Sub SortTeamGridClick(sender As Object, e As EventArgs) Handles mnuSortPopup.Popup
    Try
      Me.CheckSortMenuItem(mnuSortPopup, ctlTeamGrid)
    Catch ex As Exception
      _log.Error("Error", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Sorts the team grid by the clicked menu item's caption, used as the column header. This method
  ''' has no Handles clause here, so it runs only when something attaches it.
  ''' </summary>
  Private Sub ApplyTeamGridMenuItemClick(sender As Object, e As EventArgs)
    Try
      Me.SortByColumnHeader(ctlTeamGrid, CType(sender, MenuItem).Text)
    Catch ex As Exception
      _log.Error("Error", ex)
    End Try
  End Sub

#End Region

End Class

End Namespace
