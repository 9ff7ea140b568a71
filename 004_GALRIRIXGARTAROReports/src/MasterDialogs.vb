' Picks the dialog that edits one row of a report parameter grid, then writes the user's choice
' back into that grid row and into the parameter table held by the generation context. The
' constructor reads the row's data source and data name and creates one of three dialogs. It also
' hooks that dialog's close event. Nothing here shows the form; callers reach it through Dialog.
' When the dialog closes, a handler calls one of the SetList overloads. The text overload stores
' typed scalar values. The item overload dispatches on a type string to Set* helpers, which fill
' related parameter rows and replace the id lists kept in the context. Errors are logged and shown
' unless IsUnderTesting is set.
Imports System.Windows.Forms
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.Common

Public Class MasterDialogs
  ''' <summary>
  ''' Index into _grid.DataRows of the row being edited. DataSource, DataName, SetValue(String),
  ''' GetValue and GetDocumentID all read this one row, and both SetList overloads make it the
  ''' grid's current row when they finish.
  ''' </summary>
  Protected m_RowNumber As Integer
  ''' <summary>
  ''' Holds the RowValue argument from the constructor. The dialogs receive RowValue directly from
  ''' the constructor instead.
  ''' </summary>
  Protected m_oldValue As String
  Protected _grid As Xceed.Grid.GridControl
  Protected _gen As BaseGenerator
  ''' <summary>
  ''' _ManProcId is used to find the current assembly in SetUchSobr and SetAgenda. The manager,
  ''' procedure and deptor ids are used by SetMortgageText to load the manager procedure row.
  ''' </summary>
  Protected _ManProcId As Guid
  Protected _ManagerID As Guid
  Protected _ProcedureID As Guid
  Protected _DeptorID As Guid
  ''' <summary>
  ''' Separator for dotted names such as "creditor.name.2" or "DEPTORBANK.INN". The first segment
  ''' selects the family and the last numeric segment selects the instance.
  ''' </summary>
  Protected SepChar() As Char = New Char() {"."c}

  ''' <summary>
  ''' Shared generation state. paramCache.Props is the table that the Set* helpers write into. The
  ''' ar*Ids lists and the *RowNumber fields are replaced here after each selection.
  ''' </summary>
  Private _context As GenerationContext
  Protected _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MasterDialogs))

  ''' <summary>
  ''' When True, Log writes only to log4net and shows no message box. It is also copied onto every
  ''' dialog the constructor creates.
  ''' </summary>
  Public IsUnderTesting As Boolean

  Private Dim_notempty As Boolean

  ''' <summary>
  ''' Whichever form the constructor chose: FormChangePropsSimple, FormChangeProps, or the Lookup
  ''' form of a LookupProps.
  ''' </summary>
  Private frmFormChangeProps As System.Windows.Forms.Form

  Public ReadOnly Property Dialog() As System.Windows.Forms.Form
    Get
      Return frmFormChangeProps
    End Get
  End Property

  ''' <summary>
  ''' Upper-cased so the constructor's comparisons with "CUSTOM" and "PRECONSTRUCTED" ignore the
  ''' case stored in the grid.
  ''' </summary>
  Private ReadOnly Property DataSource() As String
    Get
      Return CStr(CType(_grid.DataRows(m_RowNumber), CellRow).Cells("datasource").Value).ToUpper
    End Get
  End Property

  ''' <summary>
  ''' Also upper-cased. SetList and SetAccount lower-case it again before comparing it with their
  ''' own literals.
  ''' </summary>
  Private ReadOnly Property DataName() As String
    Get
      Return CStr(CType(_grid.DataRows(m_RowNumber), CellRow).Cells("dataname").Value).ToUpper
    End Get
  End Property

  ''' <summary>
  ''' The fields must be assigned before DataSource and DataName are read, because both properties
  ''' index _grid with m_RowNumber.
  ''' </summary>
  Public Sub New(ByVal Context As GenerationContext, _
                           ByVal gen As BaseGenerator, _
                           ByVal ManProcId As Guid, _
                           ByVal ManagerID As Guid, _
                           ByVal ProcedureID As Guid, _
                           ByVal DeptorID As Guid, _
                           ByVal RowNumber As Integer, _
                           ByVal RowValue As String, _
                           ByVal grid As Xceed.Grid.GridControl _
                           , Optional ByVal IsUnderTesting As Boolean = False)

    _ManProcId = ManProcId
    _ManagerID = ManagerID
    _ProcedureID = ProcedureID
    _DeptorID = DeptorID
    _context = Context
    _gen = gen
    Me.IsUnderTesting = IsUnderTesting
    m_RowNumber = RowNumber
    m_oldValue = RowValue
    _grid = grid

    ' Example: data source "custom" with name "assembly.address" gives the simple form.
    ' "preconstructed" with "deptorbank.inn" gives first segment "DEPTORBANK" and so
    ' FormChangeProps. Any source other than these two gives the simple form.
    Dim dsName As String = Me.DataSource
    Dim dName As String = DataName
    Dim sep() As Char = New Char() {"."c}
    Dim notEmpty As Boolean

    If dsName = "CUSTOM" Then

      ' For CUSTOM rows, only these two names get the simple text form. Every other CUSTOM name
      ' goes to the lookup or list dialog below.
      If dName = "ASSEMBLY.ADDRESS" OrElse dName = "SECRETARY.NAME" Then
        notEmpty = True
      Else
        notEmpty = False
      End If
    Else
      If dsName = "PRECONSTRUCTED" Then

        ' Only the first dotted segment counts, so "DEPTORBANK" and "DEPTORBANK.KPP" are both
        ' routed to the list dialog. SetDeptorBankProps and SetProcedureResult later update every
        ' row of those families at once.
        If dName.Split(sep)(0) = "DEPTORBANK" OrElse _
        dName.Split(sep)(0) = "PROCEDURERESULT" Then

          notEmpty = False

        Else
          notEmpty = True
        End If

      Else

        notEmpty = True

      End If

    End If


    ' The simple form reports a single string, so its close goes to SetList_handler and from there
    ' to the text overload of SetList.
    If notEmpty Then

      Dim obj As FormChangePropsSimple = New FormChangePropsSimple(Context, gen, ManProcId, ManagerID, ProcedureID, DeptorID, RowNumber, RowValue, grid)
      obj.IsUnderTesting = IsUnderTesting
      Me.frmFormChangeProps = obj
      AddHandler frmFormChangeProps.FormClosed, AddressOf Me.SetList_handler

    Else

      ' The lookup path is used only for CUSTOM names that LookupProps.IsContains recognises. Its
      ' close arrives through the LookupPropsClosed event rather than the form's FormClosed event.
      If (dsName = "CUSTOM" AndAlso LookupProps.IsContains(dName)) Then

        Dim lp As LookupProps = LookupProps.Init(dName, _gen.DocumentID, _ManProcId, _ManagerID, _ProcedureID, _DeptorID, IsUnderTesting)
        frmFormChangeProps = lp.Lookup
        AddHandler lp.LookupPropsClosed, AddressOf Me.LookupPropsClosed

      Else
        ' Fallback for everything else, including the PRECONSTRUCTED DEPTORBANK and
        ' PROCEDURERESULT rows and CUSTOM names unknown to LookupProps. Its close goes to the item
        ' overload of SetList.
        Dim obj As FormChangeProps = New FormChangeProps(Context, gen, ManProcId, ManagerID, ProcedureID, DeptorID, RowNumber, RowValue, grid)
        obj.IsUnderTesting = IsUnderTesting
        Me.frmFormChangeProps = obj
        AddHandler frmFormChangeProps.FormClosed, AddressOf Me.FormChangeProps_handler

      End If
    End If

  End Sub

#Region "Obsolete"
  ''' <summary>
  ''' DialogResult is not checked here. Any non-empty ResultText is applied, and a null or empty one
  ''' leaves the row unchanged.
  ''' </summary>
  Private Sub SetList_handler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    Dim dlg = CType(sender, FormChangePropsSimple)
    If Not String.IsNullOrEmpty(dlg.ResultText) Then
      SetList(dlg._Type, dlg.ResultText)
    End If
  End Sub

  ''' <summary>
  ''' Applies the selection only when the form closed with OK and at least one id was collected in
  ''' _lstIds.
  ''' </summary>
  Private Sub FormChangeProps_handler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    Dim dlg = CType(sender, FormChangeProps)

    If dlg.DialogResult = Windows.Forms.DialogResult.OK AndAlso dlg._lstIds.Count > 0 Then
      SetList(dlg._Type, dlg.SelectedItem, dlg.SelectedItems)
    End If

  End Sub

  ''' <summary>
  ''' The sender is the LookupProps object, not a form, so the OK check goes through its Lookup
  ''' form. item and items start as Nothing; if GetResult leaves both empty, SetList returns at its
  ''' early check.
  ''' </summary>
  Private Sub LookupPropsClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    Dim dlg = CType(sender, LookupProps)
    If CType(dlg.Lookup, Form).DialogResult = DialogResult.OK Then
      Dim item As Object = Nothing
      Dim items As ICollection = Nothing
      dlg.GetResult(item, items)
      SetList(dlg.Type, item, items)
    End If

  End Sub
#End Region

  ''' <summary>
  ''' Handles the scalar types "text", "date", "int" and "currency". Any other type is ignored.
  ''' Validation failures show a message and leave the cell as it was. Exceptions are logged, and
  ''' the grid's current row is reset either way.
  ''' </summary>
  Private Sub SetList(ByVal type As String, ByVal text As String)
    Try
      Select Case type
        Case "text"
          SetValue(text)
        Case "date"
          ' A blank value, or one equal to the formatted minimum date, is accepted as is. Any
          ' other value must parse as a numeric date string; if it does not, Exit Select leaves
          ' the cell unchanged and skips the report-date refresh.
          If text.Trim = String.Empty OrElse text.Trim = Util.GetDate(Util.MinDate, Util.DateFormat.Text) Then
          ElseIf Not Util.IsDateString(text.Trim, Util.DateFormat.Numeric) Then
            Exit Select
          End If

          ' A valid date is re-rendered in text date form. A blank entry is stored as the text
          ' form of Util.MinDate, so the cell is never left empty.
          If CStr(text.Trim) <> String.Empty Then
            SetValue(Util.GetDate(CDate(text.Trim), Util.DateFormat.Text))
          Else
            SetValue(Util.GetDate(Util.MinDate, Util.DateFormat.Text))
          End If

          ' Must run after SetValue, because SetItemListRelatedDates reads the new date back from
          ' the cell through GetValue.
          If DataName.ToLower = "reportdate" Then
            SetItemListRelatedDates(_context.paramCache.Props)
          End If

        Case "int"
          If Util.IsInt(text.Trim) Then
            SetValue(text.Trim)

            ' The row's document_id cell is compared with the id Util.ConvertLongToGuid builds
            ' from 224. Only that document gets its fee formula recomputed after an integer edit.
            If CType(GetDocumentID(), Guid) = Util.ConvertLongToGuid(224) Then
              SetManagerFeeFormulaText()
            End If

          Else
            Log("Неправильный формат числа")
          End If
        Case "currency"
          ' After a valid currency value is stored, documents 223 and 225 rebuild the formula
          ' through SetMortgageText and document 224 through SetManagerFeeFormulaText. These are
          ' the same ids that ConvertLongToGuid builds in the int case.
          If StringUtil.IsCurrency(text.Trim) Then
            SetValue(text.Trim)

            If CType(GetDocumentID(), Guid) = Util.ConvertLongToGuid(223) OrElse CType(GetDocumentID(), Guid) = Util.ConvertLongToGuid(225) Then
              SetMortgageText()
            End If

            If CType(GetDocumentID(), Guid) = Util.ConvertLongToGuid(224) Then
              SetManagerFeeFormulaText()
            End If

          Else
            Log("Неправильный формат денежной суммы")
          End If
        Case Else

      End Select
    Catch exp As Exception
      Log(exp)
    End Try

    ' Runs after the Try block, so the edited row becomes current again even when a step above
    ' failed.
    _grid.CurrentRow = _grid.DataRows(m_RowNumber)
  End Sub

  ''' <summary>
  ''' Public entry point for list-style selections. select_item is usually a Guid. For "agenda" it
  ''' is an index, and for "addressee" it is an object array. select_items carries every selected
  ''' value.
  ''' </summary>
  Public Sub SetList( _
             ByVal type As String, _
             ByVal select_item As System.Object, _
             ByVal select_items As ICollection)

    Dim noItem As Boolean
    Dim noItems As Boolean
    Try
      ' Nothing or Guid.Empty counts as no single item. Example: item Guid.Empty with an empty
      ' collection returns at once, without touching any row and without resetting the grid's
      ' current row.
      noItem = select_item Is Nothing OrElse (TypeOf select_item Is Guid AndAlso CType(select_item, Guid) = Guid.Empty)
      noItems = select_items Is Nothing OrElse select_items.Count = 0
      If noItem AndAlso noItems Then
        Exit Sub
      End If

      ' Types not listed here fall through with no effect. "contact" and the four creditor-like
      ' types share SetContacts, which uses the type to filter the parameter rows it touches.
      Select Case type
        Case "contact"
          SetContacts(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "account"
          SetAccount(select_item)

        Case "creditor", "allcreditor", "deptorcreditor", "debitor"
          SetContacts(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "worker"
          SetWorkers(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "itemgroup"
          SetItemGroups(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "deptorbank"
          SetDeptorBankProps(select_item)

        Case "uchsobr"
          SetUchSobr(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "agenda"
          SetAgenda(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "addressee"
          SetAddressees(select_item, select_items, _context.paramCache.Props, m_RowNumber, type)

        Case "procedureresult"
          SetProcedureResult(select_item)

      End Select
    Catch exp As Exception
      Log(exp)
    End Try

    _grid.CurrentRow = _grid.DataRows(m_RowNumber)
  End Sub

#Region " Set Props "
  ''' <summary>
  ''' Fills every parameter row of the selected type's family. The suffix taken from the edited row
  ''' is passed along so numbered instances stay apart. Example: "creditor.name.2" gives tLst ".2",
  ''' so only data sources containing "name.2" match. Because matching uses IndexOf, an edited row
  ''' without a numeric tail (tLst "") matches every instance, such as "creditor.name.3". The ElseIf
  ''' order matters: "rpname" is tested before "name" and "demandedsum" before "sum", because the
  ''' longer names contain the shorter ones.
  ''' </summary>
  Private Sub SetContacts(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)
    Dim cr As CellRow = _grid.DataRows(RowNumber)
    ' Unlike DataName, this raw cell value is not upper-cased. The numeric tail is compared only
    ' after TryParse, so case does not matter here.
    Dim str As String = cr.Cells("dataname").Value

    Dim arName() As String = str.Split(SepChar)
    Dim tLst As String = arName(arName.Length - 1)
    Dim tLen As Integer = 0
    If Integer.TryParse(tLst, tLen) Then
      tLst = "." & tLen.ToString
    Else
      tLst = ""
    End If

    For Each row As System.Data.DataRow In dt.Rows
      Dim dst As String = GetRowDataSource(row)
      ' The rpname field gets the contact's full name passed through StringUtils.GetTextToPadezh
      ' with Padezh.То_Что. It uses select_item regardless of how many items were selected.
      If dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("rpname" + tLst) > -1 Then ' И
        SetValue(row, _
                  StringUtils.GetTextToPadezh(CType(ContactBO.GetById(CType(select_item, Guid), Nothing).Contact.Rows(0), ContactDS.ContactRow).ContactFullName, Padezh.То_Что))

      ElseIf dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("name" + tLst) > -1 Then ' И
        ' With several selections only the creditor-like types and "debitor" get the list marker,
        ' so a "contact" name stays as it was. With no selections nothing is written.
        If select_items.Count > 1 Then
          If type = "creditor" OrElse type = "allcreditor" OrElse type = "deptorcreditor" OrElse type = "debitor" Then
            SetValueToAListMsg(row)
          End If
        ElseIf select_items.Count = 1 Then
          Try
            ' An assembly representative record with this id takes precedence. A null name there
            ' writes "-". Without such a record, debitors use their debt name and everything else
            ' uses the contact name.
            Dim assm = AssemblyRepresentativeBO.GetByID(CType(select_item, Guid))
            If assm.AssemblyRepresentative.Count > 0 Then
              Dim assmRow = assm.AssemblyRepresentative(0)
              If Not assmRow Is Nothing AndAlso Not assmRow.IsnameNull Then
                SetValue(row, assmRow.name)
              Else
                SetEmptyString(row)
              End If
            ElseIf type = "debitor" Then
              SetValue(row, DeptorDebtsBO.GetDeptorDebtName(CType(select_item, Guid)))

            Else
              SetValue(row, ContactBO.GetContactName(CType(select_item, Guid), True, True))
            End If

          Catch exp As Exception
            Log(exp)
            ' Leaving here ends the whole row loop. Later rows keep their old values, and the id
            ' lists such as _context.arCIds and _context.arDIds are not refreshed.
            Exit Sub
          End Try
        End If

      ElseIf dst.IndexOf("contact.tax.code") >= 0 Then
        SetValue(row, CType(ContactBO.GetById(CType(select_item, Guid), Nothing).Contact.Rows(0), ContactDS.ContactRow).firstname)

      ElseIf dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("address" + tLst) > -1 Then

        Select Case type
          Case "creditor", "allcreditor", "deptorcreditor"
            If select_items.Count > 1 Then
              SetValueToAListMsg(row)
            ElseIf select_items.Count = 1 Then
              Try
                Dim assm = AssemblyRepresentativeBO.GetByID(CType(select_item, Guid))
                If assm.AssemblyRepresentative.Count > 0 Then
                  Dim assmRow = assm.AssemblyRepresentative(0)
                  If Not assmRow Is Nothing AndAlso Not assmRow.IsaddressNull Then
                    SetValue(row, assmRow.address)
                  Else
                    SetEmptyString(row)
                  End If
                Else
                  ' The postal address is preferred. When it is empty, the general contact address
                  ' is used instead.
                  Dim addr As String = ContactBO.GetContactPostAddress(CType(select_item, Guid))
                  If addr = String.Empty Then
                    addr = ContactBO.GetContactAddress(CType(select_item, Guid))
                  End If
                  SetValue(row, addr)
                End If
              Catch exp As Exception
                Log(exp)
                Exit Sub
              End Try
            End If
          Case "contact"
            ' For "contact" the address is written from select_item regardless of the selection
            ' count.
            SetValue(row, ContactBO.GetContactAddress(CType(select_item, Guid)))

          Case "debitor"
            If select_items.Count > 1 Then
              SetValueToAListMsg(row)
            ElseIf select_items.Count = 1 Then
              ' The lookup is outside the Try. Indexing row 0 is inside it, so a debt record with
              ' no rows is logged and ends the whole method, as in the name branch.
              Dim dd As DeptorsDebtDS = DeptorDebtsBO.GetByID(CType(select_item, Guid))
              Try
                SetValue(row, dd.DeptorsDebt(0).DebitorAddress)
              Catch exp As Exception
                Log(exp)
                Exit Sub
              End Try
            End If
        End Select

      ElseIf dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("bankprops" + tLst) > -1 Then ' И
        ' Bank properties are filled only for "contact". Other types that match this branch leave
        ' the row unchanged.
        If type = "contact" Then
          SetValue(row, ContactBO.GetContactBankProps(CType(select_item, Guid)))
        End If

      ElseIf dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("demandedsum" + tLst) > -1 Then
        ' The demanded sum comes from the generator for one creditor. Several selections give the
        ' list marker, and none leaves the row as it was.
        If (select_items.Count = 1) Then
          SetValue(row, _gen.GetCreditorDemand(CType(select_item, Guid)))
        ElseIf select_items.Count > 1 Then
          SetValueToAListMsg(row)
        End If

      ElseIf dst.Split(SepChar)(0) = type AndAlso dst.IndexOf("sum" + tLst) > -1 Then
        ' Among the types, only "debitor" fills a plain sum. Its Summ value is converted to text
        ' with CStr before being stored.
        Select Case type
          Case "debitor"
            If select_items.Count > 1 Then
              SetValueToAListMsg(row)
            ElseIf select_items.Count = 1 Then
              Dim dd As DeptorsDebtDS = DeptorDebtsBO.GetByID(CType(select_item, Guid))

              Try
                Dim sumText As String = String.Empty
                sumText += CStr(dd.DeptorsDebt(0).Summ)

                SetValue(row, sumText)
              Catch exp As Exception
                Log(exp)
                Exit Sub
              End Try
            End If
        End Select

      ElseIf dst.Split(SepChar)(0) = type AndAlso (dst.IndexOf("demandstable" + tLst) > -1 OrElse dst.IndexOf("addrlist" + tLst) > -1) Then
        If select_items.Count > 0 Then
          ' Copies the collection into a Guid array for the generator and GetAddrListText. Each
          ' element is cast to Guid by the For Each, so the collection must hold Guids here. A
          ' data source containing both names gets both writes, and the addrlist text is written
          ' last.
          Dim arrGuid(select_items.Count - 1) As Guid
          Dim i As Integer = 0
          For Each id As Guid In select_items
            arrGuid(i) = id
            i += 1
          Next

          If dst.IndexOf("demandstable" + tLst) > -1 Then
            SetValue(row, _gen.GetCreditorDemandsTable(arrGuid))
          End If

          If dst.IndexOf("addrlist" + tLst) > -1 Then
            SetValue(row, GetAddrListText(arrGuid))
          End If
        Else
          SetEmptyString(row)
        End If

      End If
    Next

    ' Only the creditor-like types refresh the creditor id list, and only when at least one id was
    ' selected.
    If type = "creditor" OrElse type = "allcreditor" OrElse type = "deptorcreditor" Then
      If (select_items.Count > 0) Then
        SetCreditorRows(select_items, RowNumber)
      End If
    End If

    ' The debitor id list is replaced, not appended to. The row number is set inside the loop, so
    ' it ends as RowNumber because Count > 0 is checked first.
    If type = "debitor" AndAlso select_items.Count > 0 Then
      _context.arDIds.Clear()
      _context.deptorRowNumber = -1
      For Each id As Object In select_items
        _context.arDIds.Add(id)
        _context.deptorRowNumber = RowNumber
      Next
    End If

    ' This list is only appended to here, never cleared. When select_item is Nothing, CType yields
    ' Guid.Empty and that value is appended.
    _context.arClericalWork.Add(CType(select_item, Guid))
  End Sub

  ''' <summary>
  ''' Loads the chosen account and, when found, writes its number into the edited cell. If the
  ''' edited name belongs to the debtoraccount or debtoraccountany family, every parameter row of
  ''' that same family is then filled from the account and its contact. The two families differ in
  ''' their missing-value markers and in how the close date is formatted.
  ''' </summary>
  Private Sub SetAccount(ByVal id As System.Object)
    Dim str = Me.DataName.ToLower
    Dim dsAcc As DeptorAccountDS = DeptorAccountBO.GetById(CType(id, Guid))
    If dsAcc.DeptorAccount.Count > 0 Then
      SetValue(dsAcc.DeptorAccount(0).account)
    End If

    Select Case str
      ' Runs only when the edited row itself is one of these debtoraccount fields. Rows of this
      ' family are refreshed together, whichever field the user picked.
      Case "debtoraccount.account", "debtoraccount.bank", "debtoraccount.address", "debtoraccount.bik", "debtoraccount.closedate", _
      "debtoraccount.bankinn", "debtoraccount.bankkpp", "debtoraccount.ks", "debtoraccount.ogrn", "debtoraccount.reg_index", "debtoraccount.reg_region", _
      "debtoraccount.reg_city", "debtoraccount.reg_address", "debtoraccount.full_address", "debtoraccount.full_address_new"
        For Each row As System.Data.DataRow In _context.paramCache.Props.Rows
          Dim dst As String = GetRowDataSource(row)
          Select Case dst
            ' Each contact-based case below calls ContactBO.GetById again, so one fill makes one
            ' contact query per matching row. A missing account or a null account_contact_id
            ' writes "-".
            Case "debtoraccount.bank"
              If dsAcc.DeptorAccount.Count > 0 Then
                SetValue(row, dsAcc.DeptorAccount(0).bank_fullname)
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  ' WithIndex includes the postal index. The full_address_new case uses
                  ' AddressForm.Normal instead.
                  SetValue(row, StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.WithIndex))
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.bik"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  ' The bik field is filled from the contact's firstname column, and ks below from
                  ' middlename.
                  SetValue(row, cntcs.Contact(0).firstname)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.ks"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).middlename)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            ' When the account is not found, this row keeps its previous value, since the Else
            ' branch is empty.
            Case "debtoraccount.account"
              If dsAcc.DeptorAccount.Count > 0 Then
                SetValue(row, dsAcc.DeptorAccount(0).account)
              Else
              End If

            ' A missing close date writes the blank underscore date form rather than "-".
            Case "debtoraccount.closedate"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isclose_dateNull Then
                  SetValue(row, Util.GetDate(dsAcc.DeptorAccount(0).close_date, Util.DateFormat.Text))
                Else
                  SetEmptyDate(row)
                End If
              Else
                SetEmptyDate(row)
              End If

            ' In this family the inn, kpp and ogrn fields use SetMiss, which writes an empty
            ' string, when data is missing. The debtoraccountany family writes "-" instead.
            Case "debtoraccount.bankinn"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).inn)
                Else
                  SetMiss(row)
                End If
              Else
                SetMiss(row)
              End If

            Case "debtoraccount.bankkpp"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).kpp)
                Else
                  SetMiss(row)
                End If
              Else
                SetMiss(row)
              End If

            Case "debtoraccount.ogrn"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).ogrn)
                Else
                  SetMiss(row)
                End If
              Else
                SetMiss(row)
              End If

            Case "debtoraccount.reg_index"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).post_index)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.reg_region"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).region1)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.reg_city"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).city)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.reg_address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).a_address)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.full_address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  Dim addr As String = StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.WithIndex)
                  SetValue(row, addr)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccount.full_address_new"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  Dim addr As String = StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.Normal)
                  SetValue(row, addr)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

          End Select
        Next
    End Select

    ' Second, independent check. The two name sets do not overlap, so at most one of these family
    ' refreshes runs for a given edited row.
    Select Case str
      Case "debtoraccountany.account", "debtoraccountany.bank", "debtoraccountany.address", "debtoraccountany.bik", "debtoraccountany.ks", "debtoraccountany.inn", _
      "debtoraccountany.kpp", "debtoraccountany.ogrn", "debtoraccountany.closedate", _
      "debtoraccountany.reg_index", "debtoraccountany.reg_region", _
      "debtoraccountany.reg_city", "debtoraccountany.reg_address", "debtoraccountany.full_address", "debtoraccountany.full_address_new"
        For Each row As System.Data.DataRow In _context.paramCache.Props.Rows
          Dim dst As String = GetRowDataSource(row)
          Select Case dst
            Case "debtoraccountany.bank"
              If dsAcc.DeptorAccount.Count > 0 Then
                SetValue(row, dsAcc.DeptorAccount(0).bank_fullname)
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.WithIndex))
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.reg_index"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).post_index)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.reg_region"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).region1)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.reg_city"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).city)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.reg_address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).a_address)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.closedate"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isclose_dateNull Then
                  ' For a user document whose engine name contains "EXCEL", the date is stored in
                  ' short "d" format in Settings.Instance.WinCulture. Every other engine gets the
                  ' text date form.
                  If Not _gen.UserDocument Is Nothing AndAlso _gen.UserDocument.Engine.ToUpper.Contains("EXCEL") Then
                    SetValue(row, dsAcc.DeptorAccount(0).close_date.ToString("d", Settings.Instance.WinCulture))
                  Else
                    SetValue(row, Util.GetDate(dsAcc.DeptorAccount(0).close_date, Util.DateFormat.Text))
                  End If

                Else
                  SetEmptyDate(row)
                End If
              Else
                SetEmptyDate(row)
              End If

            Case "debtoraccountany.bik"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).firstname)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.ks"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).middlename)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.inn"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).inn)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.kpp"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).kpp)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.ogrn"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  SetValue(row, cntcs.Contact(0).ogrn)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            ' As in the other family, an unknown account leaves this row untouched.
            Case "debtoraccountany.account"
              If dsAcc.DeptorAccount.Count > 0 Then
                SetValue(row, dsAcc.DeptorAccount(0).account)
              Else
              End If

            Case "debtoraccountany.full_address"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  Dim addr As String = StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.WithIndex)
                  SetValue(row, addr)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

            Case "debtoraccountany.full_address_new"
              If dsAcc.DeptorAccount.Count > 0 Then
                If Not dsAcc.DeptorAccount(0).Isaccount_contact_idNull Then
                  Dim cntcs As ContactDS = ContactBO.GetById(dsAcc.DeptorAccount(0).account_contact_id, Nothing)
                  Dim addr As String = StringUtils.Address(cntcs.Contact(0).post_index, cntcs.Contact(0).region1, cntcs.Contact(0).city, cntcs.Contact(0).a_address, StringUtils.AddressForm.Normal)
                  SetValue(row, addr)
                Else
                  SetEmptyString(row)
                End If
              Else
                SetEmptyString(row)
              End If

          End Select
        Next
    End Select


  End Sub

  ''' <summary>
  ''' Every row whose data source is exactly "workers" gets one name, or the list marker for any
  ''' other count (zero included). Column 7 of each such row is set to False. The worker id list is
  ''' then replaced with the selected ids cast to Guid.
  ''' </summary>
  Private Sub SetWorkers(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)
    For Each row As System.Data.DataRow In dt.Rows
      If Me.GetRowDataSource(row) = "workers" Then
        If select_items.Count = 1 Then
          SetValue(row, WorkerBO.GetWorkerName(CType(select_item, Guid)))
        Else
          SetValueToAListMsg(row)
        End If
        row(7) = False
      End If
    Next

    _context.arWIds.Clear()
    For Each obj As Object In select_items
      _context.arWIds.Add(CType(obj, Guid))
    Next

  End Sub

  ''' <summary>
  ''' Walks the grid rows rather than the parameter table. The count comes from the grid's DataView.
  ''' Every PRECONSTRUCTED DEPTORBANK row is refreshed. An id with no account record changes
  ''' nothing.
  ''' </summary>
  Private Sub SetDeptorBankProps(ByVal id As System.Object)

    Dim dr As DeptorAccountDS = DeptorAccountBO.GetById(CType(id, Guid))

    If dr.DeptorAccount.Count > 0 Then
      For RowNumber As Integer = 0 To CType(_grid.DataSource, DataView).Count - 1
        Dim cr As CellRow = _grid.DataRows(RowNumber)
        Dim str As String = CStr(cr.Cells("datasource").Value).ToUpper
        Dim dname As String = CStr(cr.Cells("dataname").Value).ToUpper

        If str = "PRECONSTRUCTED" AndAlso dname.Split(SepChar)(0) = "DEPTORBANK" Then
          ' The bare "DEPTORBANK" name gets the bank's full name. "DEPTORBANK.X" asks
          ' ContactBO.GetContactParam for X on the account's contact. An empty result, or a
          ' missing contact, stores a single space instead of an empty cell.
          If dname.Split(SepChar).Length = 1 Then
            cr.Cells("value").Value = dr.DeptorAccount(0).bank_fullname
          Else
            Dim param As String = String.Empty
            If Not dr.DeptorAccount(0).Isaccount_contact_idNull Then
              param = ContactBO.GetContactParam(dr.DeptorAccount(0).account_contact_id, dname.Split(SepChar)(1))
            End If
            If param = String.Empty Then
              param = " "
            End If
            cr.Cells("value").Value = param
          End If
        End If

      Next
    End If

  End Sub

  ''' <summary>
  ''' Finds one parameter row through PropsBO.FindPropsRowWithIntTail using the edited row's name.
  ''' With one selection the name comes from a representative of the current assembly for this
  ''' document's assembly type, falling back to the contact's full name. If neither is found, the
  ''' value is left as it was.
  ''' </summary>
  Private Sub SetUchSobr(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)
    Dim prow As InternalDS.PropsRow = PropsBO.FindPropsRowWithIntTail(dt, CType(_grid.DataRows(RowNumber), CellRow).Cells("dataname").Value, "creditor", type)
    If Not prow Is Nothing Then
      If select_items.Count > 1 Then
        prow.value = "список"
      ElseIf select_items.Count = 1 Then
        Dim dbt = DocumentBO.GetAssemblyTypeByDocumentGroup(_gen.DocumentID)
        Dim assemblyRow As AssemblyDS.AssemblyRow = AssemblyBO.GetCurrentAssembly(_ManProcId, dbt)

        Dim success = False
        If Not assemblyRow Is Nothing Then
          Dim _assembly = New Model.Assembly.AssemblyAdapter(assemblyRow.assembly_id)
          For Each assmrep As AssemblyRepresentativeDS.AssemblyRepresentativeRow In _assembly.Участники.AssemblyRepresentative
            If CType(select_item, Guid) = assmrep.repr_id Then

              prow.value = assmrep.name
              success = True
              Exit For

            End If
          Next
        End If

        If Not success Then

          Dim ucntc As ContactDS
          ucntc = ContactBO.GetById(CType(select_item, Guid), Nothing)
          If ucntc.Contact.Count > 0 Then
            prow.value = ucntc.Contact(0).ContactFullName
          End If

        End If

      End If

      ' cdata is cleared whether or not a value was written, as long as the row was found.
      prow.cdata = False

    End If

    ' The id list and row number are replaced even when no parameter row matched.
    _context.arUSIds.Clear()
    _context.uchsobrRowNumber = RowNumber
    For Each id As Object In select_items
      _context.arUSIds.Add(id)
    Next
  End Sub

  ''' <summary>
  ''' Resolves the agenda of the current assembly and filters it to the agenda items tied to the
  ''' current user document, found by name. select_item indexes that filtered list. Without a user
  ''' document, a matching document record or an agenda, the method returns before changing
  ''' anything.
  ''' </summary>
  Private Sub SetAgenda(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)

    Dim tDT = DocumentBO.GetAssemblyTypeByDocumentGroup(Me._gen.DocumentID)

    Dim assmID = AssemblyBO.GetCurrentAssemblyID(Me._ManProcId, tDT)

    Dim assmDoc As Model.Assembly.AssemblyDocService
    assmDoc = New Model.Assembly.AssemblyDocService()
    Dim assmAgenda As AssemblyBO.AgendaItem() = assmDoc.GetAgendaArray(assmID, False)

    Dim docID As Guid = Guid.Empty
    If Not _gen.UserDocument Is Nothing Then
      Dim dsDoc As DocumentDS = DocumentBO.GetByName(_gen.UserDocument.Name)
      If dsDoc.Document.Count > 0 Then docID = dsDoc.Document(0).document_id
    End If

    If docID = Guid.Empty OrElse assmAgenda Is Nothing Then Exit Sub

    Dim arAgenda = DBCommon.GetListAgendaByDocID(assmAgenda, docID)

    ' select_item is an index into the filtered agenda list here, not an id. An index past the
    ' end leaves every row and _context.arAIIds untouched.
    If select_item >= arAgenda.Count Then
      Exit Sub
    End If

    Dim ag As AssemblyBO.AgendaItem = CType(arAgenda(CInt(select_item)), AssemblyBO.AgendaItem)

    For Each row As System.Data.DataRow In dt.Rows
      ' Several selections write the list marker to every agenda field. A single selection writes
      ' that item's title, number, result, bulletin name and variants.
      If select_items.Count > 1 OrElse Not ag Is Nothing Then
        Select Case GetRowDataSource(row)
          Case "agenda.name"
            SetValue(row, IIf(select_items.Count > 1, "список", ag.Title))
          Case "agenda.number"
            SetValue(row, IIf(select_items.Count > 1, "список", ag.Number))
          Case "agenda.result"
            SetValue(row, IIf(select_items.Count > 1, "список", ag.Result))
          Case "agenda.type"
            SetValue(row, IIf(select_items.Count > 1, "список", DBCommon.BulletinName(ag.BulletinType, ag.IdBulletinUser)))
          Case "agenda.table_variants"
            SetValue(row, IIf(select_items.Count > 1, "список", ag.Variants))
        End Select
      End If
    Next

    ' Replaced only after a successful fill. The early exits above leave the previous list in
    ' place.
    _context.arAIIds.Clear()
    For Each id As Object In select_items
      _context.arAIIds.Add(id)
    Next

  End Sub

  ''' <summary>
  ''' Each selected addressee is an object array holding the name at index 0 and the address at
  ''' index 1. With one selection those values are written, and an empty string gives "-". Any other
  ''' count writes the list marker.
  ''' </summary>
  Private Sub SetAddressees(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)

    For Each row As System.Data.DataRow In dt.Rows

      Dim dst As String = GetRowDataSource(row)
      If dst = "notify_list.name" Then
        If select_items.Count = 1 Then
          Dim addr() As Object = CType(select_item, Object())
          If CType(addr(0), String) <> String.Empty Then
            SetValue(row, CType(addr(0), String))

          Else
            SetEmptyString(row)

          End If

        Else
          SetValueToAListMsg(row)
        End If

      ElseIf dst = "notify_list.address" Then

        If select_items.Count = 1 Then
          Dim addr() As Object = CType(select_item, Object())
          If CType(addr(1), String) <> String.Empty Then
            SetValue(row, CType(addr(1), String))

          Else
            SetEmptyString(row)

          End If

        Else
          SetValueToAListMsg(row)

        End If

      End If

    Next

    ' The stored ids are the addressee arrays themselves, not Guids.
    _context.arAIds.Clear()
    For Each id As Object In select_items
      _context.arAIds.Add(id)
    Next

  End Sub

  ''' <summary>
  ''' Works like SetWorkers. The difference is that one selection whose group record is missing
  ''' leaves the value unchanged, but column 7 is still set to False.
  ''' </summary>
  Private Sub SetItemGroups(ByVal select_item As System.Object, ByVal select_items As ICollection, ByRef dt As InternalDS.PropsDataTable, ByVal RowNumber As Integer, ByVal type As String)
    For Each row As System.Data.DataRow In dt.Rows
      If Me.GetRowDataSource(row) = "itemgroup" Then
        If select_items.Count = 1 Then
          Dim id As Guid = CType(select_item, Guid)
          Dim igd As ItemGroupDS = ItemGroupBO.GetById(id)
          If igd.ItemGroup.Count > 0 Then
            SetValue(row, igd.ItemGroup(0).name)
          End If
        Else
          SetValueToAListMsg(row)
        End If
        row(7) = False
      End If
    Next

    _context.arIGIds.Clear()
    For Each id As Object In select_items
      _context.arIGIds.Add(CType(id, Guid))
    Next
  End Sub

  ''' <summary>
  ''' Writes the chosen value's text into every PRECONSTRUCTED PROCEDURERESULT grid row.
  ''' SetMortgageText runs once for each such row, so the fee formula is rebuilt after each write.
  ''' </summary>
  Private Sub SetProcedureResult(ByVal id As System.Object)

    For RowNumber As Integer = 0 To CType(_grid.DataSource, DataView).Count - 1
      Dim cr As CellRow = _grid.DataRows(RowNumber)
      Dim str As String = CStr(cr.Cells("datasource").Value).ToUpper
      Dim dname As String = CStr(cr.Cells("dataname").Value).ToUpper

      If str = "PRECONSTRUCTED" AndAlso dname.Split(SepChar)(0) = "PROCEDURERESULT" Then
        cr.Cells("value").Value = id.ToString
        SetMortgageText()
      End If

    Next

  End Sub

  ''' <summary>
  ''' Starts from -1 and an empty list. The row number is set only if at least one id is added.
  ''' </summary>
  Private Sub SetCreditorRows(ByVal select_items As ICollection, ByVal RowNumber As Integer)
    _context.arCIds.Clear()
    _context.creditorRowNumber = -1
    For Each id As Object In select_items
      _context.arCIds.Add(id)
      _context.creditorRowNumber = RowNumber
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Uses the date just stored in the edited cell. When it parses as a text date, the three
  ''' generator tables keyed by that date are rebuilt. A value that does not parse leaves them
  ''' unchanged.
  ''' </summary>
  Private Sub SetItemListRelatedDates(ByRef dt As InternalDS.PropsDataTable)
    Dim strDate As String = GetValue()

    If Util.IsDateString(strDate, Util.DateFormat.Text) Then
      Dim dt1 As Date = Util.ParseDate(strDate, Util.DateFormat.Text)
      For Each row As System.Data.DataRow In dt.Rows
        Dim dst As String = GetRowDataSource(row)
        If dst = "itemlist.table" Then
          SetValue(row, _gen.GetItemListTable(dt1))

        ElseIf dst = "itemlist.sold" Then
          SetValue(row, _gen.GetItemListSold(dt1))

        ElseIf dst = "queue.table" Then
          SetValue(row, _gen.GetQueueTable(dt1))

        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Rebuilds the feeformula parameter from the two demand sums. A sum whose row is missing or
  ''' fails to parse as currency counts as 0. Example: "sumcontentdemand" holding "abc" gives 0. The
  ''' procedure type passed is DBCommon.ManagerProcedureType.ПодитогВознаграждения.
  ''' </summary>
  Private Sub SetManagerFeeFormulaText()
    Dim ip1 As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, "sumcontentdemand")

    Dim sumContent As Double = 0
    If Not ip1 Is Nothing Then
      Try
        sumContent = CDbl(StringUtil.ParseCurrency(ip1.value))
      Catch
        sumContent = 0
      End Try
    End If

    Dim ip2 As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, "sumincldemand")
    Dim sumIncl As Double = 0
    If Not ip2 Is Nothing Then
      Try
        sumIncl = CDbl(StringUtil.ParseCurrency(ip2.value))
      Catch
        sumIncl = 0
      End Try
    End If

    ' Unlike the two sums, the feeformula row is written without a Nothing check.
    Dim ip3 As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, "feeformula")

    ip3.value = ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input(sumContent, _
                                            DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПодитогВознаграждения), _
                                            sumIncl))
  End Sub

  Private Sub SetMortgageText()

    ' Takes the first manager procedure row for the stored manager, procedure and deptor ids.
    Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = _
      ManagerProcedureBO.GetById(_ManagerID, _ProcedureID, _DeptorID, Nothing).ManagerProcedure(0)

    Dim irowPrice As InternalDS.PropsRow

    ' The price is read from "deptorbalanceprice" when the procedure is
    ' ИнвентаризацияИОценкаИмущества and from "increaseasset" otherwise. A missing or unparsable
    ' value counts as 0.
    irowPrice = PropsBO.FindPropsRow(_context.paramCache.Props, IIf(manProcRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ИнвентаризацияИОценкаИмущества), _
                                                               "deptorbalanceprice", _
                                                               "increaseasset"))

    Dim reportOrReportPref As Double = 0
    If Not irowPrice Is Nothing Then
      Try
        reportOrReportPref = CDbl(StringUtil.ParseCurrency(irowPrice.value))
      Catch
        reportOrReportPref = 0
      End Try
    End If

    ' nP is set only for the ЗакрытиеРеестраТребованийКредиторов procedure, by mapping the stored
    ' "procedureresult" description back to a VUProcedureResult member. For every other procedure
    ' it keeps the enum's default value.
    Dim nP As VUProcedureResult
    If manProcRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ЗакрытиеРеестраТребованийКредиторов) Then

      Dim irow As InternalDS.PropsRow = PropsBO.FindPropsRow(_context.paramCache.Props, "procedureresult")

      If Not irow Is Nothing Then
        nP = CType(DataMap.CodeAndDescriptionAttribute.GetValueByDescription(GetType(VUProcedureResult), irow.value), VUProcedureResult)
      End If
    End If

    ' The same variable is reused to hold the feeformula row, which receives the XML built from
    ' the price, the procedure and nP.
    irowPrice = PropsBO.FindPropsRow(_context.paramCache.Props, "feeformula")

    irowPrice.value = ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input(reportOrReportPref, manProcRow.procedure_id, nP, manProcRow))
  End Sub

  ''' <summary>
  ''' Joins the contacts' names, with two HTML line breaks between entries. Example: ids [A, B] give
  ''' "nameA&lt;br/&gt;&lt;br/&gt;nameB". The position test uses the first occurrence, so a repeated
  ''' id such as [A, B, A] also gets breaks after its last name.
  ''' </summary>
  Private Shared Function GetAddrListText(ByVal creditor_ids() As Guid) As String
    Dim sb As New Text.StringBuilder
    For Each creditor_id As Guid In creditor_ids
      sb.Append(ContactBO.GetContactName(creditor_id, False, False))
      If Array.IndexOf(Of Guid)(creditor_ids, creditor_id) < creditor_ids.Length - 1 Then
        sb.Append("<br/><br/>")
      End If
    Next
    Return sb.ToString
  End Function

#Region "Utils"
  ''' <summary>
  ''' Column 2 of a parameter row, lower-cased so the Set* helpers can compare it with lower-case
  ''' literals.
  ''' </summary>
  Private Function GetRowDataSource(ByVal row As System.Data.DataRow) As String
    Return row(2).ToString.ToLower
  End Function

  ''' <summary>
  ''' Writes column 5 of a parameter row. The String overload below writes the grid's value cell
  ''' instead.
  ''' </summary>
  Private Sub SetValue(ByVal row As System.Data.DataRow, ByVal value As Object)
    row(5) = value
  End Sub

  Private Sub SetValueToAListMsg(ByVal row As System.Data.DataRow)
    ' The list marker used whenever more than one item is selected.
    SetValue(row, "список")
  End Sub

  Private Sub SetEmptyString(ByVal row As System.Data.DataRow)
    ' "-" marks a value that could not be found. SetMiss writes an empty string instead.
    SetValue(row, "-")
  End Sub

  Private Sub SetMiss(ByVal row As System.Data.DataRow)
    SetValue(row, "")
  End Sub

  Private Sub SetEmptyDate(ByVal row As System.Data.DataRow)
    ' Blank underscore date form used for missing close dates.
    SetValue(row, "«___» ______________ ______г.")
  End Sub

  ''' <summary>
  ''' Writes the value cell of the edited grid row, m_RowNumber.
  ''' </summary>
  Private Sub SetValue(ByVal value As String)
    Dim cr As CellRow = _grid.DataRows(m_RowNumber)
    cr.Cells("value").Value = value
  End Sub

  Private Function GetValue() As String
    Dim cr As CellRow = _grid.DataRows(m_RowNumber)
    Return cr.Cells("value").Value
  End Function

  ''' <summary>
  ''' Returns the raw cell value, which callers cast to Guid before comparing it with the ids built
  ''' by Util.ConvertLongToGuid.
  ''' </summary>
  Private Function GetDocumentID() As System.Object
    Dim cr As CellRow = _grid.DataRows(m_RowNumber)
    Return cr.Cells("document_id").Value
  End Function
#End Region

  ''' <summary>
  ''' Prefixes the message with the edited row's data source and name. Because these are read from
  ''' the grid, that row must still exist when this is called.
  ''' </summary>
  Private Sub Log(ByVal text As String)
    _log.ErrorFormat("{0}.{1} {2}", DataSource, DataName, text)
    If Not IsUnderTesting Then Common.Alert.Warning(Nothing, text)
  End Sub
  ''' <summary>
  ''' Writes the exception to log4net, then shows the error box unless IsUnderTesting is set.
  ''' </summary>
  Private Sub Log(ByVal ex As Exception)
    _log.Error(ex)
    If Not IsUnderTesting Then Common.Alert.ShowErrorBox(ex)
  End Sub
End Class
