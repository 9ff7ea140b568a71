' Builds and loads the document-generation form for a procedure. The constructors work out the
' manager, procedure and debtor ids from one another, scale the layout for DPI, and store the
' owner form and options. On load the form restores its saved bounds, fills its grids, loads the
' action, binds the action state to the document list and fills the recipients parameter. The
' open-button handler uses the fixed-id group checks to send statistics and show a warning, checks
' the debtor's accounts, and then either opens the registry form or generates documents. Window
' bounds are written to shared settings on closing and read back on load.
Imports System.ComponentModel
Imports GARTARO.Data.CS.UserPermission
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Document
Imports GALRIRIX.GARTARO.RecipientsSerialization
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Partial Public Class DocumentGenerationForm
        Inherits Form

        ''' <summary>
        ''' Loads the manager-procedure record on first read and reuses it after that. The query
        ''' uses _managerId, _procedureId2 and ContextId, so a constructor must set them before the
        ''' first access.
        ''' </summary>
        Private ReadOnly Property ProcedureCache As ManagerProcedureDS
            Get
                If _procedureData Is Nothing Then
                    _procedureData = ManagerProcedureBO.GetById(_managerId, _procedureId2, ContextId)
                End If

                Return _procedureData
            End Get
        End Property

        ''' <summary>
        ''' Casts the shared base controller to MainMenuController. If the running controller is
        ''' some other type, the cast throws InvalidCastException.
        ''' </summary>
        Private ReadOnly Property CurrentGartaroState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        ''' <summary>
        ''' Новая форма
        ''' </summary>
        ''' <param name="manproc_id">id менеджера процедуры</param>
        ''' <param name="document_id">Id документа</param>
        Public Sub New(manproc_id As Guid, action_id As Guid, document_id As Guid, ByRef ownerForm As Form, Optional init As Boolean = True, Optional ableProjectGroup As Guid = Nothing, Optional statecb As Action(Of DocumentGenerationForm) = Nothing, Optional version As String = "")
            ' Runs the parameterless constructor first, so the designer controls that ApplyScale
            ' changes already exist.
            Me.New()

            ' Declares that the layout was designed at 336 DPI on each axis. In Dpi mode, WinForms
            ' scales the controls by the current DPI divided by 336.
            Me.AutoScaleDimensions = New SizeF(336.0!, 336.0!)
            Me.AutoScaleMode = AutoScaleMode.Dpi

            ' Scales the parts that automatic scaling leaves alone: the tab header size and the
            ' grid row heights.
            ApplyScale()

            ' A Guid optional parameter left as Nothing arrives as Guid.Empty. It is replaced here
            ' by ConvertLongToGuid(1), so ArchiveFolderId is never empty.
            If ableProjectGroup = Guid.Empty Then
                ableProjectGroup = Util.ConvertLongToGuid(1)
            End If

            _procedureId = manproc_id

            Dim dt As ManagerProcedureDS.ManagerProcedureRow

            ' Заполняем идентификаторы, для условий
            dt = ManagerProcedureBO.GetByManProcId(_procedureId).ManagerProcedure(0)

            ' The three ids come from the first row returned for the manproc id. If that lookup
            ' returns no rows, index 0 throws and the form is not built.
            _managerId = dt.manager_id
            _procedureId2 = dt.procedure_id
            ContextId = dt.deptor_id
            ActionId = action_id
            DocumentId = document_id
            ArchiveFolderId = ableProjectGroup
            ' ShowAll is the result of DeptorBO.IsBuilder for the debtor.
            ShowAll = DeptorBO.IsBuilder(ContextId, Nothing)
            _access = New MailOutGenerator(Me, manproc_id)
            _allowEdit = init
            _parentForm = ownerForm
            ' This callback runs once, at the end of a load that succeeds.
            _onChanged = statecb
            ' The version argument is stored as-is in DealJson; its default is an empty string.
            DealJson = version
            ' Must run after _procedureId is set, because the project group is looked up by that
            ' id.
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_procedureId)
        End Sub

        ''' <summary>
        ''' Старая форма
        ''' </summary>
        ''' <param name="manager_id">Id Арбитражного управляющего</param>
        ''' <param name="procedure_id">Id Процедуры</param>
        ''' <param name="deptor_id">Id Должника</param>
        ''' <param name="document_id">Id документа</param>
        Public Sub New(manager_id As Guid, procedure_id As Guid, deptor_id As Guid,
                       action_id As Guid, document_id As Guid,
                       ByRef ownerForm As Form,
                       Optional init As Boolean = True,
                       Optional ableProjectGroup As Guid = Nothing)
            ' Does the same setup as the other constructor, but is given the three ids directly
            ' and looks up manproc_id from them.
            Me.New()

            Me.AutoScaleDimensions = New SizeF(336.0!, 336.0!)
            Me.AutoScaleMode = AutoScaleMode.Dpi

            ApplyScale()

            _managerId = manager_id
            _procedureId2 = procedure_id
            ContextId = deptor_id
            If ableProjectGroup = Guid.Empty Then
                ableProjectGroup = Util.ConvertLongToGuid(1)
            End If
            ' Takes manproc_id from the first row of the lookup. It must come after the
            ' assignments above, because the lookup uses all three ids.
            _procedureId = ManagerProcedureBO.GetById(_managerId, _procedureId2, ContextId).ManagerProcedure(0).manproc_id
            ActionId = action_id
            DocumentId = document_id
            ArchiveFolderId = ableProjectGroup
            ShowAll = DeptorBO.IsBuilder(ContextId, Nothing)
            _allowEdit = init
            _parentForm = ownerForm

            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_procedureId)
        End Sub

        ''' <summary>
        ''' Multiplies the tab header size and the grid row heights by _dpiScale, and does nothing
        ''' at 1.0. Example: at scale 1.5 a 120×30 tab header becomes 180×45, and header and data
        ''' rows go from 30 to 45.
        ''' </summary>
        Private Sub ApplyScale()
            If _dpiScale.Equals(1.0) Then Return

            ' Size
            Dim w = tabProps.ItemSize.Width
            Dim h = tabProps.ItemSize.Height
            ' The tab size is scaled from its current value, so each further call multiplies it
            ' again. The row heights below start from a fixed 30, so repeated calls do not change
            ' them further.
            tabProps.ItemSize = New Size(CInt(w * _dpiScale), CInt(h * _dpiScale))
            ctlParamGrid.Grid.FixedHeaderRows(0).Height = CInt(30 * _dpiScale)
            ctlParamGrid.Grid.DataRowTemplate.Height = CInt(30 * _dpiScale)
        End Sub

        ''' <summary>
        ''' Attaches UpdateCellStyle to the "value" cell of each row as the row is added, so that
        ''' cell's style follows every later change to its value.
        ''' </summary>
        Private Sub SubscribeCellValueChanged(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)
            'Подписываемся на собитие изменения ячейки
            AddHandler CType(e.DataRow, Xceed.Grid.CellRow).Cells("value").ValueChanged, AddressOf UpdateCellStyle
        End Sub

        ''' <summary>
        '''     Когда пользователь изменяет ячейку с пустого на 'Выбрать ...'
        '''     Необходимо изменить формат ячейки
        ''' </summary>
        Private Sub UpdateCellStyle(sender As Object, e As EventArgs)
            ' A value exactly equal to "Выбрать…" (with the single ellipsis character) gets an
            ' underlined font in the accent color. Any other value, including Nothing, gets a
            ' regular black font. "Выбрать..." written with three dots does not match.
            Dim cellValue = CType(sender, Xceed.Grid.Cell)
            If cellValue.Value IsNot Nothing AndAlso CType(cellValue.Value, String) = "Выбрать…" Then
                cellValue.Font = New Font("Segoe UI", 10.25, FontStyle.Underline, GraphicsUnit.Point, CType(204, Byte))
                cellValue.ForeColor = _accentColor
            Else
                cellValue.Font = New Font("Segoe UI", 10.25, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
                cellValue.ForeColor = Color.Black
            End If
        End Sub


        ''' <summary>
        ''' Загрузка формы
        ''' </summary>
        ''' <param name="sender">Обьект</param>
        ''' <param name="e">Событие</param>
        Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            ' The order matters: the grids are set up before the action loads and is sorted, and
            ' ActionState is initialised before its handler is attached and the document tab is
            ' refreshed. Any exception closes the form.
            Try
                With Settings.Instance
                    ' The position is restored only when both saved values are positive. For
                    ' example, Top 120 with Left 0 keeps the default position.
                    If .AAWTop > 0 AndAlso .AAWLeft > 0 Then
                        Me.Top = .AAWTop
                        Me.Left = .AAWLeft
                    End If
                    ' Width and height are each restored on their own, whenever that saved value
                    ' is positive.
                    If .AAWWidth > 0 Then
                        Me.Width = .AAWWidth
                    End If

                    If .AAWHeight > 0 Then
                        Me.Height = .AAWHeight
                    End If
                End With

                InitStateGridBin()
                InitGridArchive()
                LoadAction()
                ExecuteCommand("Sort")
                AttachContextMenu(ctlArchiveGrid, mnuSortPopup, AddressOf OnSortMenuClick)

                ' An empty DocumentId opens the general tab; any other value opens the document
                ' tab.
                If DocumentId = Guid.Empty Then
                    tabProps.SelectedTab = tabGeneral
                Else
                    tabProps.SelectedTab = tabDoc
                End If

                ' Init must run before the handler is attached and before RefreshDocumentTab,
                ' which reads the current item.
                ActionState.Init(ItemList, DocumentId)
                AddHandler ActionState.State.OnChangeCurrentItem, AddressOf RefreshDocumentTab
                RefreshDocumentTab()

                Dim toolbar As New MainToolbar
                ehDocs.Child = ActionState

                RefreshRecipients()

                ' Skipped if any earlier step threw, because the exception jumps past this call.
                If _onChanged IsNot Nothing Then
                    _onChanged(Me)
                End If
            Catch ex As FileNotFoundGenerationException
                _log.Error(ex.ToString())
                Close()
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Close()
            End Try
            ' Runs after the Try block, so the screen is reported even when a catch has just
            ' closed the form.
            GoogleAnalytics.Instance.SendScreen(Text)
        End Sub

        Private Sub RefreshRecipients()
            ' Uses the Props row returned for a Nothing name. The court recipient goes first, then
            ' the debtor, and each is added only when the builder returns one.
            Dim prop As InternalDS.PropsRow = FindPropsRowByName(Nothing)
            If prop IsNot Nothing Then
                Dim recipients As New List(Of RecipientsModel)
                Dim court As RecipientsModel = RecipientsBuilder.CreateCourtRecipientModel(_procedureId)
                If court IsNot Nothing Then
                    recipients.Add(court)
                End If
                ' The debtor is added only when the recipient is editable for this document and
                ' procedure.
                If RecipientsBuilder.IsRecipientEditable(DocumentId, _procedureId2) Then
                    Dim debtor As RecipientsModel = RecipientsBuilder.CreateDebtorRecipientModel(ContextId)
                    If debtor IsNot Nothing Then
                        recipients.Add(debtor)
                    End If
                End If
                _generationContext.mailOutList = recipients.ToArray()
                ' The recipient array is kept in the generation context, and the row shows its
                ' text description.
                prop.value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
            End If
            ' Runs even when no row was found, and marks every Props row as unchanged. The value
            ' written above therefore does not count as a pending edit.
            _generationContext.paramCache.Props.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Removes this form from the shared DocumentsChangeEvent so that a closed form receives no
        ''' more callbacks. It then disposes the five tab pages.
        ''' </summary>
        Public Sub ReleaseTabs(sender As Object, e As EventArgs) Handles Me.FormClosed
            RemoveHandler DocumentChanges.DocumentsChangeEvent, AddressOf OnDocumentsChanged
            tabDoc.Dispose()
            tabGeneral.Dispose()
            tabArchive.Dispose()
            tabReport.Dispose()
            tabRecommendation.Dispose()
        End Sub

        Public Sub EditParamWithGuids(actionName As String, selectedRecipients As ICollection(Of Guid), rowIndex As Integer)
            ' Builds the dialogs with the generation context, the ids, the row index and the
            ' current text of that row's "value" cell. SetList then applies the first id
            ' (Guid.Empty when the collection is empty) and the whole collection. Finally the
            ' dialog is closed and the grid is refreshed. rowIndex must be a valid index into
            ' DataRows.
            Dim dialogs As New MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
            dialogs.SetList(actionName, selectedRecipients.ElementAtOrDefault(0), selectedRecipients)
            dialogs.Dialog.Close()
            RefreshParamValues()
        End Sub

        Public Sub EditParamWithGuidList(actionName As String, selectedRecipients As ICollection(Of Guid), rowIndex As Integer)
            ' Follows the same steps as EditParamWithGuids, for callers that pass a Guid list.
            Dim dialogs As New MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
            dialogs.SetList(actionName, selectedRecipients.ElementAtOrDefault(0), selectedRecipients)
            dialogs.Dialog.Close()
            RefreshParamValues()
        End Sub

        Public Sub EditParamWithMembers(fileName As String, selectedRecipients As IList(Of PrintMemberInfo), rowIndex As Integer)
            ' The first member is read by index, so the list must contain at least one item.
            Dim dialogs As New MasterDialogs(_generationContext, _generator, _procedureId, _managerId, _procedureId2, ContextId, rowIndex, CStr(ctlParamGrid.Grid.DataRows(rowIndex).Cells("value").Value), ctlParamGrid.Grid, False)
            dialogs.SetList(fileName, selectedRecipients(0), selectedRecipients)
            dialogs.Dialog.Close()
            RefreshParamValues()
        End Sub

        ''' <summary>
        ''' Проверка на закрытия формы
        ''' </summary>
        ''' <param name="sender">Обьект</param>
        ''' <param name="e">Событие</param>
        Private Sub OnFormClosing(sender As Object, e As CancelEventArgs) Handles Me.Closing
            ' ... Соответственно перезусраиваем DialogResult, в SetCurrentState он тоже меняется
            If _dialogConfirmed Then
                ' Sets DialogResult again, because it can change elsewhere before closing.
                DialogResult = DialogResult.OK
            End If

            ' Top and Left are saved only when positive, which matches the load step that needs
            ' both to be positive.
            If Me.Top > 0 Then
                Settings.Instance.AAWTop = Me.Top
            End If

            If Me.Left > 0 Then
                Settings.Instance.AAWLeft = Me.Left
            End If

            ' Width and height are saved unless the form is minimized, and OnFormLoad restores
            ' them only when they are above zero.
            If Me.WindowState <> FormWindowState.Minimized Then
                Settings.Instance.AAWWidth = Me.Width

                Settings.Instance.AAWHeight = Me.Height
            End If
        End Sub

        Private Sub OnDoneChecked(sender As Object, e As EventArgs) Handles chkDone.CheckedChanged
            Try
                ' The two checkboxes copy each other. The copying stops after one round because
                ' setting Checked to the value it already has raises no CheckedChanged event.
                chkDoneClone.Checked = chkDone.Checked

                ValidateInputs()

                If chkDone.Checked Then
                    tabProps.SelectedTab = tabReport
                End If

                ' Example: with InitialDone False, checking the box sets DeadlineEdited True, and
                ' unchecking it sets it back to False.
                If InitialDone <> chkDone.Checked Then
                    DeadlineEdited = True
                Else
                    DeadlineEdited = False
                End If
            Catch ex As Exception
                _log.Error("Error", ex)
            End Try
        End Sub

        Private Sub OnDoneCloneChanged(sender As Object, e As EventArgs) Handles chkDoneClone.CheckedChanged
            Try
                chkDone.Checked = chkDoneClone.Checked
                ' Because the checkboxes mirror each other, this handler runs whichever one the
                ' user clicks. The report text can be edited only while the action is done.
                txtActionReport.ReadOnly = chkDone.Checked = False

                If chkDoneClone.Checked Then
                    ' Checking fills in today's date in short format; unchecking clears it.
                    txtDate_Done.Text = DateTime.Now.ToShortDateString()
                Else
                    txtDate_Done.Text = String.Empty
                End If
            Catch ex As Exception
                _log.Error("Error", ex)
            End Try
        End Sub

        Private Sub OnDoneFlagChanged(sender As Object, e As EventArgs) Handles txtActionReport.TextChanged
            Try
                'Меняем состояние флага изменения
                If chkDone.Checked Then
                    ' Editing the report text while done is checked marks the deadline as edited.
                    ' This handler never clears the flag.
                    DeadlineEdited = True
                End If

                ValidateInputs()
            Catch ex As Exception
                _log.Error("Error", ex)
            End Try
        End Sub

        Private Sub OnTabSelected(sender As Object, e As EventArgs) Handles tabProps.Click
            ' The document tab is rebuilt only when it is the selected tab and IsNotDocumentTab is
            ' true.
            If tabProps.SelectedTab Is tabDoc AndAlso IsNotDocumentTab Then
                RefreshDocumentTab()
            End If
        End Sub

        Private Function GetAllowedDocumentIds() As Guid()
            ' Returns a new array of fixed ids on each call.
            Return New Guid() {New Guid("{00000032-0000-0000-0000-000000000000}"), New Guid("{00000036-0000-0000-0000-000000000000}"), New Guid("{0000004C-0000-0000-0000-000000000000}"), New Guid("{000000BA-0000-0000-0000-000000000000}"), New Guid("{000000BB-0000-0000-0000-000000000000}"), New Guid("{000000CF-0000-0000-0000-000000000000}"), New Guid("{000000D0-0000-0000-0000-000000000000}"), New Guid("{000000DD-0000-0000-0000-000000000000}"), New Guid("{000001AD-0000-0000-0000-000000000000}"), New Guid("{000001AE-0000-0000-0000-000000000000}"), New Guid("{000001B1-0000-0000-0000-000000000000}"), New Guid("{000001B2-0000-0000-0000-000000000000}"), New Guid("{000001B3-0000-0000-0000-000000000000}"), New Guid("{000001B4-0000-0000-0000-000000000000}"), New Guid("{000001BC-0000-0000-0000-000000000000}"), New Guid("{000001CD-0000-0000-0000-000000000000}"), New Guid("{0000006B-0000-0000-0000-000000000000}"), New Guid("{0000006C-0000-0000-0000-000000000000}"), New Guid("{000000A3-0000-0000-0000-000000000000}"), New Guid("{000001BF-0000-0000-0000-000000000000}")}
        End Function

        ''' <summary>
        ''' Returns False when ActionState, StateT or the current item is missing. Otherwise it
        ''' returns True when the current item's id is in the fixed list. The other group checks
        ''' below work the same way.
        ''' </summary>
        Private Function IsInFirstGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{0000004C-0000-0000-0000-000000000000}"), New Guid("{0000006D-0000-0000-0000-000000000000}"), New Guid("{00000032-0000-0000-0000-000000000000}"), New Guid("{0000006B-0000-0000-0000-000000000000}"), New Guid("{000001CD-0000-0000-0000-000000000000}"), New Guid("{000001B3-0000-0000-0000-000000000000}"), New Guid("{000001B4-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        Private Function IsInSecondGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{000001B7-0000-0000-0000-000000000000}"), New Guid("{000000D8-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        Private Function IsInThirdGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{000000D9-0000-0000-0000-000000000000}"), New Guid("{000028F3-0000-0000-0000-000000000000}"), New Guid("{0000286F-0000-0000-0000-000000000000}"), New Guid("{000028E1-0000-0000-0000-000000000000}"), New Guid("{000028FE-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        Private Function IsInFourthGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{000000BA-0000-0000-0000-000000000000}"), New Guid("{000000BB-0000-0000-0000-000000000000}"), New Guid("{000000CF-0000-0000-0000-000000000000}"), New Guid("{000001BC-0000-0000-0000-000000000000}"), New Guid("{000000DD-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        ''' <summary>
        ''' True when any account row of the debtor has a non-null account_type equal to 1. The null
        ''' check comes first because reading a null typed column throws.
        ''' </summary>
        Private Function HasPrimaryAccount() As Boolean
            Dim accounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(ContextId)
            Dim result As Boolean = False
            If accounts.DeptorAccount.Count > 0 Then
                For Each row As DeptorAccountDS.DeptorAccountRow In accounts.DeptorAccount
                    If Not row.Isaccount_typeNull() AndAlso row.account_type = 1 Then
                        result = True
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Tests the form's DocumentId, not the current item, against three ids built from numbers.
        ''' </summary>
        Private Function IsSpecialDocumentType() As Boolean
            Dim result As Boolean = False
            If DocumentId = Util.ConvertLongToGuid(10610) Or DocumentId = Util.ConvertLongToGuid(10613) Or DocumentId = Util.ConvertLongToGuid(10614) Then
                result = True
            End If
            Return result
        End Function

        ''' <summary>
        ''' Some ids appear both in this list and in the small group. An item with such an id sends
        ''' both the Documents and the Reports statistics.
        ''' </summary>
        Private Function IsInExtendedGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{0000009E-0000-0000-0000-000000000000}"), New Guid("{000001C6-0000-0000-0000-000000000000}"), New Guid("{000001C5-0000-0000-0000-000000000000}"), New Guid("{000001CA-0000-0000-0000-000000000000}"), New Guid("{000001CC-0000-0000-0000-000000000000}"), New Guid("{000001D0-0000-0000-0000-000000000000}"), New Guid("{000001C9-0000-0000-0000-000000000000}"), New Guid("{000001CB-0000-0000-0000-000000000000}"), New Guid("{000028CC-0000-0000-0000-000000000000}"), New Guid("{000001B0-0000-0000-0000-000000000000}"), New Guid("{000001AC-0000-0000-0000-000000000000}"), New Guid("{0000290E-0000-0000-0000-000000000000}"), New Guid("{0000292E-0000-0000-0000-000000000000}"), New Guid("{000001DB-0000-0000-0000-000000000000}"), New Guid("{000001A8-0000-0000-0000-000000000000}"), New Guid("{00000052-0000-0000-0000-000000000000}"), New Guid("{00000033-0000-0000-0000-000000000000}"), New Guid("{0000002F-0000-0000-0000-000000000000}"), New Guid("{000001A9-0000-0000-0000-000000000000}"), New Guid("{000001AF-0000-0000-0000-000000000000}"), New Guid("{000001A7-0000-0000-0000-000000000000}"), New Guid("{000001D7-0000-0000-0000-000000000000}"), New Guid("{0000290C-0000-0000-0000-000000000000}"), New Guid("{0000292C-0000-0000-0000-000000000000}"), New Guid("{000001D6-0000-0000-0000-000000000000}"), New Guid("{0000019D-0000-0000-0000-000000000000}"), New Guid("{000001DC-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        Private Function IsInSmallGroup() As Boolean
            Dim result As Boolean
            If ActionState Is Nothing OrElse ActionState.StateT Is Nothing OrElse ActionState.StateT.CurrentItemT Is Nothing Then
                result = False
            Else
                Dim id As Guid = ActionState.StateT.CurrentItemT.Id
                result = (New Guid() {New Guid("{000001D0-0000-0000-0000-000000000000}"), New Guid("{000001DF-0000-0000-0000-000000000000}"), New Guid("{0000292F-0000-0000-0000-000000000000}"), New Guid("{0000290F-0000-0000-0000-000000000000}"), New Guid("{000001DE-0000-0000-0000-000000000000}"), New Guid("{000028CB-0000-0000-0000-000000000000}"), New Guid("{0000290D-0000-0000-0000-000000000000}"), New Guid("{0000292D-0000-0000-0000-000000000000}")}).Contains(id)
            End If
            Return result
        End Function

        Private Sub ReportStatistics(sender As Object, e As EventArgs) Handles btnOpen.Click
            ' The group checks are independent of one another, so one item can send several
            ' statistic sections and also show the warning.
            If IsInExtendedGroup() Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.Documents)
            End If
            If IsInSmallGroup() Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.Reports)
            End If
            If IsInFirstGroup() Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DocumentsClaims)
            End If
            If IsInSecondGroup() Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DocumentsNotices)
            End If
            If IsInThirdGroup() Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DocumentsPetitions)
            End If
            If IsInFourthGroup() Then
                TransferSumsWarning.ShowTransferSumsWarning(Me)
            End If
            ' When there is no current item, nothing happens after the statistics and the warning.
            If ActionState.State.CurrentItem IsNot Nothing Then
                ' Because OrElse short-circuits, the question is asked only for a special document
                ' type whose debtor has no primary account. Answering No stops here.
                If Not IsSpecialDocumentType() OrElse HasPrimaryAccount() OrElse Alert.YesNo(CType(sender, IWin32Window), "Для корректного заполнения документа необходимо создать Основной счет должника. Это можно сделать на форме свойств должника, на вкладке ""Счета""." & vbCrLf & vbCrLf & "Сформировать документ без данных Основного счета?") Then
                    ' A registry item opens the registry form as a dialog and returns. No document
                    ' is generated and no analytics action is sent.
                    If ActionState.StateT.CurrentItemT.DocType = DBCommon.DocumentType.Registry Then
                        Dim registryForm As New CreditorsRegistryForm(_procedureId, _managerId, _procedureId2, ContextId, ArchiveFolderId)
                        registryForm.ShowDialog(Me)
                        Return
                    End If
                    Me.Cursor = Cursors.WaitCursor
                    Try
                        Dim startTime As DateTime = DateTime.Now
                        ' Generation is skipped when the numeric form of the id is restricted for
                        ' the current state. The analytics action below is still sent.
                        If Not DocumentChecker.IsRestricted(Util.ConvertGuidToLong(ActionState.StateT.CurrentItemT.Id), CurrentGartaroState) Then
                            GenerateDocuments()
                        End If
                        Dim label As String = String.Empty
                        ' Example: with only "mail out" checked, the label is "Добавить в
                        ' делопроизводство".
                        If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                            label = "Поставлены обе галочки"
                        ElseIf cbCopyFile.Checked Then
                            label = "Сохранить в файловом хранилище"
                        ElseIf cbMailOut.Checked Then
                            label = "Добавить в делопроизводство"
                        Else
                            label = "Не поставлено ни одной галочки"
                        End If
                        GoogleAnalytics.Instance.SendAction("Документы", "Генерация документов", label)
                    Catch ex As FileNotFoundGenerationException
                        _log.Error(ex.ToString())
                        Close()
                    Finally
                        ' Restores the cursor even when an exception other than the missing-file
                        ' one passes out of this handler.
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            End If
        End Sub
    End Class
End Namespace
