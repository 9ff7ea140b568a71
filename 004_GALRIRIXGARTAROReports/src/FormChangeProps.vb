' Shows a dialog that lets the user choose one or more values for a single row of a report
' variable grid. The constructor stores the procedure, manager, debtor and row context. On Load,
' ShowPersons reads the row's datasource and dataname cells and fills lstCustom from the matching
' business objects. In the same step it sets _Type and pre-selects entries already recorded in the
' GenerationContext. In most branches _lstIds is kept parallel to lstCustom.Items, so a list index
' also indexes the stored id. SelectedItem and SelectedItems read back through that index once OK
' closes the form with DialogResult.OK.
Imports GALRIRIX.GARTARO.Common.StringUtils
Imports GALRIRIX.GARTARO.Common
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.Common.DataMap

Public Class FormChangeProps
    Inherits System.Windows.Forms.Form

    Protected Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormChangeProps))
    ''' <summary>
    ''' Index into _grid.DataRows of the row being edited; DataSource, DataName, GetDocumentId and
    ''' the OK handler all read that row by this index.
    ''' </summary>
    Protected m_RowNumber As Integer
    Protected m_oldValue As String
    Protected _grid As GridControl
    Protected _gen As BaseGenerator
    ''' <summary>
    ''' Holds one id per list entry, in the same order as lstCustom.Items. Entries are Guids, agenda
    ''' positions or, for addressees, Object arrays of name, address and id.
    ''' </summary>
    Public _lstIds As ArrayList = New ArrayList

    Protected _ManProcId, _ManagerID, _ProcedureID, _DeptorID As Guid
    ''' <summary>
    ''' Set by ShowPersons to the kind of list shown. The OK handler treats an empty value as
    ''' "nothing to choose".
    ''' </summary>
    Public _Type As String
    Protected SepChar As Char() = {"."c}

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Public IsUnderTesting As Boolean = False

    Public Sub New(ByVal Context As GenerationContext, ByVal gen As BaseGenerator, ByVal ManProcId As Guid _
                   , ByVal ManagerID As Guid _
                   , ByVal ProcedureID As Guid _
                   , ByVal DeptorID As Guid _
                   , ByVal RowNumber As Integer, ByVal RowValue As String, ByVal grid As GridControl)
        Me.New()
        Me._ManProcId = ManProcId
        Me._ManagerID = ManagerID
        Me._ProcedureID = ProcedureID
        Me._DeptorID = DeptorID
        Me.m_Context = Context
        _gen = gen
        Me.m_RowNumber = RowNumber
        Me.m_oldValue = RowValue
        Me._grid = grid

        ' Appends the row's name cell to the caption, so the grid must already contain m_RowNumber
        ' when the form is built.
        Me.Text += " - " & Me._grid.DataRows(Me.m_RowNumber).Cells("name").Value
    End Sub

    ''' <summary>
    ''' Upper-cased so the comparisons in ShowPersons are case-insensitive.
    ''' </summary>
    Private ReadOnly Property DataSource() As String
        Get
            Return CType(_grid.DataRows(Me.m_RowNumber).Cells("datasource").Value, String).ToUpper
        End Get
    End Property
    Private ReadOnly Property DataName() As String
        Get
            Return CType(_grid.DataRows(Me.m_RowNumber).Cells("dataname").Value, String).ToUpper
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As Object
        Get
            ' Looks up the stored id by the list's selected index; this works only while _lstIds
            ' and lstCustom.Items stay in step.
            Dim tmp As Object = _lstIds.Item(Me.lstCustom.SelectedIndex)

            Return tmp

        End Get
    End Property

    Private ReadOnly Property SelectedGuid() As Guid
        Get
            Return CType(_lstIds.Item(Me.lstCustom.SelectedIndex), Guid)
        End Get
    End Property


    ''' <summary>
    ''' Collects the stored ids of every selected index in selection order. For example, selected
    ''' indices 0 and 2 return _lstIds(0) and _lstIds(2).
    ''' </summary>
    Public ReadOnly Property SelectedItems() As ICollection
        Get
            Dim intIndex As Object
            Dim al As New ArrayList()
            For Each intIndex In Me.lstCustom.SelectedIndices
                al.Add(_lstIds.Item(CType(intIndex, Integer)))
            Next
            Return al
        End Get
    End Property

    Public Sub SelectItem(ByVal index As Integer)
        Me.lstCustom.SetSelected(index, True)
    End Sub

    Public Function NumItems() As Integer
        Return Me.lstCustom.Items.Count
    End Function
    ''' <summary>
    ''' Fills the list first so that OnShow sees the SelectionMode chosen by ShowPersons.
    ''' </summary>
    Private Sub FormChangeProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowPersons()
        Me.OnShow()
    End Sub

    ''' <summary>
    ''' Picks the list to show from the row's datasource and dataname. The upper-cased pair decides
    ''' the DEPTOR and PRECONSTRUCTED cases; for CUSTOM, the first dot-separated part of the
    ''' lower-cased dataname decides.
    ''' </summary>
    Private Sub ShowPersons()

        Me.Height = 244
        Dim ds As String = Me.DataSource
        Dim dn As String = Me.DataName
        ' Lists every account of the debtor. Active accounts get a different label prefix, and
        ' each entry's id is the deptor_account_id.
        If ds = "DEPTOR" AndAlso dn = "ACCOUNT" Then


            Dim debtorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(Me._DeptorID)

            Me.lstCustom.BeginUpdate()
            For Each da As DeptorAccountDS.DeptorAccountRow In debtorAccounts.DeptorAccount
                _lstIds.Add(da.deptor_account_id)
                Me.lstCustom.Items.Add(IIf(da.is_active, "Основной счет №", "Счет №") & da.account & " в " & da.bank_fullname)
            Next
            Me.lstCustom.EndUpdate()
            Me._Type = "account"
            Me.lblHint.Text = "Выберите одно из вышеуказанных значений."
        End If

        ' Only the text before the first dot matters. For example, "DEPTORBANK.NAME" splits into
        ' {"DEPTORBANK","NAME"} and matches.
        If ds = "PRECONSTRUCTED" AndAlso dn.Split(SepChar)(0) = "DEPTORBANK" Then


            Dim debtorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(Me._DeptorID)
            Dim cl As New ArrayList()
            Me.lstCustom.BeginUpdate()
            For Each da As DeptorAccountDS.DeptorAccountRow In debtorAccounts.DeptorAccount
                ' Keeps one entry per account_contact_id. For example, three accounts where two
                ' share a contact give two entries, each keeping the id of the first account seen
                ' for that contact.
                If Not cl.Contains(da("account_contact_id")) Then
                    cl.Add(da("account_contact_id"))
                    _lstIds.Add(da.deptor_account_id)
                    Me.lstCustom.Items.Add(da.bank_fullname)
                End If

            Next
            Me.lstCustom.EndUpdate()
            Me._Type = "deptorbank"
            Me.lblHint.Text = "Выберите одно из вышеуказанных значений."
        End If

        ' Adds two fixed descriptions but no ids, so _lstIds stays empty in this branch.
        If ds = "PRECONSTRUCTED" AndAlso dn.Split(SepChar)(0) = "PROCEDURERESULT" Then


            Dim cl As New ArrayList()
            Me.lstCustom.BeginUpdate()
            Me.lstCustom.Items.Add(CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.ProcedureStopping))
            Me.lstCustom.Items.Add(CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.DeclarationBankrupt))
            Me.lstCustom.EndUpdate()
            Me._Type = "procedureresult"
            Me.lblHint.Text = "Выберите одно из вышеуказанных значений."
        End If


        If ds = "CUSTOM" Then


            ' For example, "Notify_List.Address" becomes {"notify_list","address"}.
            Dim parts As String() = Me.DataName.ToLower().Split(SepChar)

            If parts.Length > 0 Then
                If parts(0) = "agenda" Then
                    If Not (Me._gen Is Nothing) Then
                        If Me._gen.UserDocument IsNot Nothing Then

                            ' Finds the user document by name. docid stays Guid.Empty when no
                            ' document matches, and that value is passed to the agenda filter
                            ' below.
                            With DocumentBO.GetByName(Me._gen.UserDocument.Name)
                                Dim docid As Guid = Guid.Empty

                                If .Document.Count > 0 Then
                                    docid = .Document(0).document_id
                                End If

                                ' The assembly type comes from the generator's document group.
                                ' With the procedure, it selects the current assembly whose agenda
                                ' is read.
                                Dim assType As AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(Me._gen.DocumentID)

                                Dim assembly_id As Guid = AssemblyBO.GetCurrentAssemblyID(Me._ManProcId, assType)

                                Dim assService As AssemblyDocService = New AssemblyDocService

                                Dim agendaArray As AssemblyBO.AgendaItem() = assService.GetAgendaArray(assembly_id, False)

                                Me.lstCustom.BeginUpdate()

                                If Not agendaArray Is Nothing Then
                                    Dim arAgenda As ArrayList = DBCommon.GetListAgendaByDocID(agendaArray, docid)
                                    ' Stores the position i rather than an agenda id.
                                    ' Pre-selection and SelectedItems therefore work with
                                    ' positions in the filtered agenda list.
                                    For i As Integer = 0 To arAgenda.Count - 1
                                        Me.lstCustom.Items.Add(CType(arAgenda.Item(i), AssemblyBO.AgendaItem).Title)
                                        _lstIds.Add(i)
                                    Next
                                End If
                                Me.lstCustom.EndUpdate()

                                ' Multi-selection is enabled before SelectAgenda, because
                                ' SetSelected on several indices needs it.
                                Me.lstCustom.SelectionMode = SelectionMode.MultiExtended
                                Me.SelectAgenda()
                            End With

                        End If
                    End If
                    Me._Type = "agenda"
                ElseIf parts(0) = "notify_list" Then

                    ' Only the "address" and "name" sub-parts fill the list. Any other sub-part
                    ' still runs SelectAddressees and sets _Type to "addressee" with an empty
                    ' list.
                    Select Case parts(1)
                        Case "address", "name"

                            Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID, Nothing)
                            Dim name_predst_uch As String = "Представитель учередителя"
                            Dim address_predst_uch As String = ""
                            Dim name_predst_sob As String = "Представитель собственника"
                            Dim address_predst_sob As String = ""

                            ' Each lookup gets its current value as the last argument. The
                            ' defaults set above are what it receives when no procedure row is
                            ' found.
                            If manproc.ManagerProcedure.Count > 0 Then
                                name_predst_uch = AssemblyRepresentativeBO.GetForProcedureByStatusRow(manproc.ManagerProcedure(0), StatusRepr.Representative _
                                                                 , "name", name_predst_uch)
                                address_predst_uch = AssemblyRepresentativeBO.GetForProcedureByStatusRow(manproc.ManagerProcedure(0), StatusRepr.Representative _
                                                                       , "address", address_predst_uch)

                                name_predst_sob = AssemblyRepresentativeBO.GetForProcedureByStatusRow(manproc.ManagerProcedure(0), StatusRepr.Owner _
                                                                 , "name", name_predst_sob)
                                address_predst_sob = AssemblyRepresentativeBO.GetForProcedureByStatusRow(manproc.ManagerProcedure(0), StatusRepr.Owner _
                                                                       , "address", address_predst_sob)
                            End If
                            Me.lstCustom.SelectionMode = SelectionMode.MultiExtended
                            'udir:3
                            lstCustom.BeginUpdate()
                            ' The two representative entries use fixed Guids in position 2 to tell
                            ' them apart from contact ids. SelectAddressees matches on that
                            ' position.
                            _lstIds.Add(New Object() {name_predst_uch, address_predst_uch, New Guid("{00000000-0000-0000-0000-000000000001}")})
                            lstCustom.Items.Add("Представитель учередителя")

                            'sobst: 4

                            _lstIds.Add(New Object() {name_predst_sob, address_predst_sob, New Guid("{00000000-0000-0000-0000-000000000002}")})
                            lstCustom.Items.Add("Представитель собственника")

                            ' Adds one entry per creditor contact, each holding full name,
                            ' formatted full address and contact_id.
                            Dim cds As ContactDS = CreditorBO.GetListByDeptorEx(Me._ManProcId, True, DateTime.MinValue)
                            If cds.Contact.Count > 0 Then
                                For Each cnt As ContactDS.ContactRow In cds.Contact
                                    Dim addr As String = Address(cnt.post_index, cnt.region1, _
                                                               cnt.city, cnt.a_address, AddressForm.full_address)
                                    _lstIds.Add(New Object() {ContactBO.GetFullName(cnt), addr, cnt.contact_id})
                                    lstCustom.Items.Add(ContactBO.GetFullName(cnt))

                                Next
                            End If
                            lstCustom.EndUpdate()

                    End Select
                    Me.SelectAddressees()
                    Me._Type = "addressee"

                ElseIf parts(0) = "workers" Then


                    Dim wds As WorkerDS = WorkerBO.GetByDeptorId(Me._DeptorID, Nothing)
                    Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID, Nothing)
                    ' Two checks follow: this one looks at all workers of the debtor, and the
                    ' later one looks at the entries left after fired workers are skipped.
                    If wds.Worker.Count = 0 Then
                        Me.ShowWarning("Работников по данному предприятию не найдено.")
                    End If

                    lstCustom.BeginUpdate()
                    For Each wrk As WorkerDS.WorkerRow In wds.Worker
                        If Not wrk.fired Then
                            Dim wrkName As String = FullName(wrk.firstname, wrk.middlename, wrk.lastname)
                            Me._lstIds.Add(wrk.worker_id)
                            Me.lstCustom.Items.Add(wrkName)
                        End If
                    Next
                    lstCustom.EndUpdate()


                    Me.lstCustom.SelectionMode = SelectionMode.MultiExtended

                    If Me.lstCustom.Items.Count = 0 Then
                        Me.ShowWarning("Работников по данному предприятию не найдено.")
                    End If

                    Me._Type = "worker"
                    Me.SelectWorkers()
                ElseIf parts(0) = "itemgroup" Then

                    Dim lst As Generic.List(Of Guid) = New Generic.List(Of Guid)
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.AgreementItemGroups))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.First))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.NoDebets))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.SecondQuery))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Secured))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Security))
                    lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.SecondBank))

                    ' For one specific document id, the extra AddedClaimsCreditor group is also
                    ' excluded from the list.
                    If CType(Me.GetDocumentId(), Guid) = Util.ConvertLongToGuid(216) Then

                        lst.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.AddedClaimsCreditor))

                    End If
                    ' Returns the procedure's item groups except the system groups gathered in
                    ' lst.
                    Dim dsd As ItemGroupDS = ItemGroupBO.GetListExcludeId(Me._ManProcId, lst)

                    Me.lstCustom.BeginUpdate()
                    For Each i As ItemGroupDS.ItemGroupRow In dsd.ItemGroup
                        Me._lstIds.Add(i.group_id)
                        Me.lstCustom.Items.Add(i.name)
                    Next

                    Me.lstCustom.EndUpdate()

                    Me.lstCustom.SelectionMode = SelectionMode.MultiExtended


                    If Me.lstCustom.Items.Count = 0 Then
                        Me.ShowWarning("Не найдены группы конкурсной массы по данной процедуре.")
                    End If

                    Me._Type = "itemgroup"
                    Me.SelectItemGroups()
                End If
            Else
                Alert.Warning(Me, "Переменная имеет неверный формат. Обратитесь к разработчику.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Select All is offered only for lists that allow several selections.
    ''' </summary>
    Private Sub OnShow()
        Me.btnSelectAll.Visible = (Me.lstCustom.SelectionMode = SelectionMode.MultiExtended)
    End Sub

    ''' <summary>
    ''' Selects each list position whose stored id equals any entry in src. An empty src leaves the
    ''' selection unchanged. The loop is nested, so cost grows with both list sizes. The comparison
    ''' uses = on Object values.
    ''' </summary>
    Private Sub SelectMatching(ByVal src As ArrayList)
        Dim i As Integer, j As Integer
        If src.Count > 0 Then
            For i = 0 To _lstIds.Count - 1
                For j = 0 To src.Count - 1
                    If _lstIds.Item(i) = src.Item(j) Then
                        Me.lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same matching as the ArrayList overload, but it casts each stored entry to Guid, so every
    ''' _lstIds entry must be a Guid.
    ''' </summary>
    Private Sub SelectMatching(ByVal src As Generic.List(Of Guid))
        If src.Count > 0 Then
            For i As Integer = 0 To _lstIds.Count - 1
                For j As Integer = 0 To src.Count - 1
                    If CType(_lstIds.Item(i), Guid) = src.Item(j) Then
                        Me.lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub SelectAgenda()
        Me.SelectMatching(Me.m_Context.arAIIds)
    End Sub
    Private Sub SelectWorkers()
        Me.SelectMatching(Me.m_Context.arWIds)
    End Sub
    Private Sub SelectItemGroups()
        Me.SelectMatching(Me.m_Context.arIGIds)
    End Sub

    ''' <summary>
    ''' Addressee entries are compared by their third element, the id. Names and addresses are
    ''' ignored, so an entry already in the context is re-selected even if its text changed.
    ''' </summary>
    Private Sub SelectAddressees()
        If Me.m_Context.arAIds.Count > 0 Then
            For i As Integer = 0 To _lstIds.Count - 1
                For j As Integer = 0 To Me.m_Context.arAIds.Count - 1
                    If CType(_lstIds.Item(i), Object())(2) = CType(Me.m_Context.arAIds.Item(j), Object())(2) Then
                        Me.lstCustom.SetSelected(i, True)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Also runs on a double-click of the list. DialogResult is reset to None first, so the form
    ''' stays open when a warning is shown. It closes with OK only when a kind was set and at least
    ''' one entry is selected. With no kind, it closes without OK.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click, lstCustom.DoubleClick
        Me.DialogResult = System.Windows.Forms.DialogResult.None
        If String.IsNullOrEmpty(Me._Type) Then
            _grid.CurrentRow = _grid.DataRows(Me.m_RowNumber)
            Me.Close()
        Else
            If Me.lstCustom.SelectedIndex = -1 Then
                If Me.lstCustom.SelectionMode = SelectionMode.MultiExtended Then
                    Me.ShowWarning("Выберите одно или несколько значений.")
                Else
                    Me.ShowWarning("Выберите одно из значений.")
                End If
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ' Makes the edited row current in the grid again before closing.
                _grid.CurrentRow = _grid.DataRows(Me.m_RowNumber)
                Me.Close()
            End If
        End If
    End Sub

    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        If Me.lstCustom.SelectionMode = SelectionMode.MultiExtended Then
            For i As Integer = 0 To Me.lstCustom.Items.Count - 1
                Me.lstCustom.SetSelected(i, True)
            Next
        End If

    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Returns the raw cell value; the itemgroup branch casts it to Guid.
    ''' </summary>
    Private Function GetDocumentId() As Object
        Return _grid.DataRows(m_RowNumber).Cells("document_id").Value

    End Function

    ''' <summary>
    ''' Logs at error level with a "DATASOURCE.DATANAME" prefix. The dialog is suppressed when
    ''' IsUnderTesting is set, so tests run without a modal window.
    ''' </summary>
    Private Sub ShowWarning(ByVal text As String)
        _log.ErrorFormat("{0}.{1} {2}", DataSource, DataName, text)
        If Not IsUnderTesting Then
            Alert.Warning(Me, text)
        End If
    End Sub

    ''' <summary>
    ''' Logs the exception and, outside testing, shows the error box.
    ''' </summary>
    Private Sub ShowError(ByVal ex As Exception)
        _log.Error(ex)
        If Not IsUnderTesting Then
            Alert.ShowErrorBox(ex)
        End If
    End Sub

    ''' <summary>
    ''' Supplies the previously chosen ids (arAIIds, arWIds, arIGIds and arAIds) that the Select
    ''' methods use to pre-select entries.
    ''' </summary>
    Private m_Context As GenerationContext


End Class
