' Defines the report elements for a debtor enterprise and for an internal inventory of expense
' documents. EDeptor builds a fixed tree in its constructor: account codes, two addresses and
' three bank accounts, each with its own bank address. Each element names numeric parameter ids,
' either in attributes or through Tags. EDeptor.ParamIdentities merges these ids into one array.
' Address parts are read from the first row of the generator's deptor cache. EExpenseInventory
' turns an accounting outcome table into numbered row elements, then splits them into pages by
' estimated line height.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin
Imports GALRIRIX.GARTARO.Data.InternalDS


''' <summary>
''' Every attribute here is declared with id 0. Each concrete account class sets the real number
''' through Tag in its constructor, using the same numbers it lists in _ParamIdentities, so one set
''' of fields serves all three account kinds.
''' </summary>
Public MustInherit Class EDeptorAccount
    Inherits GARTAROElement

    <GARTAROAttribute(0, "Номер", "________________"), Action("Номер")> _
    Protected rs As Attribute

    <GARTAROAttribute(0, "Банк", "________________"), Action("Наименование банка")> _
    Protected bankName As Attribute

    <GARTAROAttribute(0, "Дата_закрытия", "________________"), Action("Дата закрытия")> _
    Protected closeDate As Attribute


    <GARTAROAttribute(0, "КС_банка", "________________"), Action("КС банка")> _
    Protected ks As Attribute


    <GARTAROAttribute(0, "БИК_банка", "________________"), Action("БИК банка")> _
    Protected bik As Attribute

    <GARTAROAttribute(0, "ИНН_банка", "________________"), Action("ИНН банка")> _
    Protected inn As Attribute

    <GARTAROAttribute(0, "КПП_банка", "________________"), Action("КПП банка")> _
    Protected kpp As Attribute

    <GARTAROAttribute(0, "ОГРН_банка", "________________"), Action("ОГРН банка")> _
    Protected ogrn As Attribute

    <GARTAROAttribute(0, "Адрес_банка", "________________"), Action("Адрес банка", True)> _
    Protected bankAddress As Attribute

    Protected _regAddress As EBankRegAddress = Nothing

    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.new(Name, kind, desc)
    End Sub
End Class

''' <summary>
''' The only account element built as ElementKind.Entry; the other two accounts are
''' ElementKind.Table.
''' </summary>
<Action("Основной расчетный счет", "Счета.Основной")> _
Public Class EDeptorPrimaryAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Same order as the Tag assignments below: rs, bankName, bankAddress, ks, bik, inn, kpp, ogrn,
    ''' closeDate. EDeptor.ParamIdentities adds this list only when a child named "Счета.Основной"
    ''' is found.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {37, 14, 35, 55, 56, 417, 418, 591, 416}

    Public Sub New()
        MyBase.New("Счета.Основной", ElementKind.Entry, "Основной расчетный счет")
        rs.Tag = 37
        bankName.Tag = 14
        bankAddress.Tag = 35

        ks.tag = 55
        bik.Tag = 56
        inn.tag = 417
        kpp.Tag = 418
        ogrn.Tag = 591
        closeDate.Tag = 416
        ' The child bank address carries its own fixed ids 592–597 in its attributes rather than
        ' through Tags.
        Me.AppendChild(New EBankPrimaryAddress)
    End Sub

End Class

<Action("Неосновной расчетный счет", "Счета.Неосновной")> _
Public Class EDeptorBankAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Listed in the same field order as the primary account; the ks and bik values appear in the
    ''' order 280, 279 to match the Tags set below.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {273, 274, 275, 280, 279, 414, 415, 582, 413}

    Public Sub New()
        MyBase.New("Счета.Неосновной", ElementKind.Table, "Неосновной расчетный счет")

        rs.Tag = 273
        bankName.Tag = 274
        bankAddress.Tag = 275

        ks.tag = 280
        bik.Tag = 279

        inn.tag = 414
        kpp.Tag = 415
        ogrn.Tag = 582

        closeDate.Tag = 413

        ' Each account kind attaches a different bank address class. All three share the element
        ' name "Юр_адрес" but use separate id ranges.
        Me.AppendChild(New EBankAddress)
    End Sub

End Class

<Action("Текущий расчетный счет", "Счета.Текущий")> _
Public Class EDeptorCurrentAccount
    Inherits EDeptorAccount

    ''' <summary>
    ''' Builds a new 15-element array on each read: this account's nine ids followed by the six
    ''' EBankRegAddress ids. Unlike the other two accounts, it does not keep a stored array.
    ''' </summary>
    Public Shared ReadOnly Property _ParamIdentities() As Long()
        Get
            Dim _depCurrAccountParams As Long() = {276, 277, 278, 282, 281, 485, 486, 488, 546}
            Dim list As New ArrayList
            list.AddRange(_depCurrAccountParams)
            list.AddRange(EBankRegAddress._ParamIdentities)
            ' ToArray with GetType(Long) yields a Long array that can be cast directly. The
            ' ArrayList holds boxed Longs, so no conversion is needed.
            Return DirectCast(list.ToArray(GetType(Long)), Long())
        End Get
    End Property

    Public Sub New()
        MyBase.New("Счета.Текущий", ElementKind.Table, "Текущий расчетный счет")
        rs.Tag = 276
        bankName.Tag = 277
        bankAddress.Tag = 278
        ks.tag = 282
        bik.Tag = 281
        inn.tag = 485
        kpp.Tag = 486
        ' Here closeDate takes 488 and ogrn takes 546, matching the last two entries of the list
        ' above in that order.
        closeDate.Tag = 488
        ogrn.Tag = 546
        Me.AppendChild(New EBankRegAddress)
    End Sub


End Class

''' <summary>
''' Base for enterprise addresses that fill their parts from deptor data. The subclass picks the
''' parameter numbers through Tags and the source columns through the names it passes to
''' EvalAddress.
''' </summary>
Public MustInherit Class EDeptorAddress
    Inherits GARTAROAddress


    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
        ' All four part Tags start at 0. The subclasses then reassign city, line and province, so
        ' zipCode keeps 0 and appears in no _ParamIdentities list.
        Me.zipCode.Tag = 0
        Me.province.Tag = 0

        Me.city.Tag = 0
        Me.line.Tag = 0
        InitFullAddress()
    End Sub

    ''' <summary>
    ''' Fills one address part from one column of the first deptor row. It runs the base Eval on
    ''' every call, even when the context is not a BaseGenerator. In that case no part is set from
    ''' the cache.
    ''' </summary>
    Protected Overloads Sub EvalAddress(ByVal context As Object, ByVal colName As String)
        MyBase.Eval(Me, context)
        If TypeOf context Is BaseGenerator Then
            Dim sourceContext As BaseGenerator = CType(context, BaseGenerator)
            ' Needs at least one deptor row and a non-null value in the column. If either is
            ' missing, the part keeps whatever the base Eval left and EvalAddressies is skipped.
            If sourceContext.DeptorCache.Deptor.Count > 0 AndAlso Not sourceContext.DeptorCache.Deptor(0).IsNull(colName) Then
                ' Each pair of column names maps to the same part: the plain names serve the
                ' registered address and the "2" names serve the postal one. A name outside these
                ' eight sets nothing, yet still reaches EvalAddressies.
                Select Case colName
                    Case "post_index"
                        Me.zipCode.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "post_index2"
                        Me.zipCode.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "region1"
                        Me.province.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "region2"
                        Me.province.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "city"
                        Me.city.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "city2"
                        Me.city.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "a_address"
                        Me.line.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                    Case "a_address2"
                        Me.line.Eval(CStr(sourceContext.DeptorCache.Deptor(0).Item(colName)))
                End Select
                ' Runs after each single part is set. Over the four calls from _Eval, it sees the
                ' parts filled so far, and only the last call sees all of them.
                EvalAddressies()

            End If

        End If


    End Sub

End Class


''' <summary>
''' Bank address for non-primary accounts. The ids are fixed in the attributes (583–588), and
''' _ParamIdentities repeats them in declaration order.
''' </summary>
<Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankAddress
    Inherits GARTAROElement

    <GARTAROAttribute(583, "Индекс", "________"), Action("Индекс")> _
    Protected zipCode As Attribute

    <GARTAROAttribute(584, "Регион", "________"), Action("Регион")> _
    Protected province As Attribute

    <GARTAROAttribute(585, "Город", "г. ______"), Action("Город")> _
    Protected city As Attribute

    <GARTAROAttribute(586, "Улица", "________________________"), Action("Улица")> _
    Protected line As Attribute

    <GARTAROAttribute(587, "Полный", "________________________"), Action("Полный", True)> _
    Protected address As Attribute

    <GARTAROAttribute(588, "Полный_новый", "________________________"), Action("Полный (новый формат)")> _
    Protected addressNew As Attribute

    Protected Friend Shared _ParamIdentities() As Long = {583, 584, 585, 586, 587, 588}
    Public Sub New()
        MyBase.New("Юр_адрес", ElementKind.Entry, "Юридический адрес банка")
    End Sub
End Class

<Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankPrimaryAddress
    Inherits GARTAROElement

    <GARTAROAttribute(592, "Индекс", "________"), Action("Индекс")> _
    Protected zipCode As Attribute

    <GARTAROAttribute(593, "Регион", "________"), Action("Регион")> _
    Protected province As Attribute

    <GARTAROAttribute(594, "Город", "г. ______"), Action("Город")> _
    Protected city As Attribute

    <GARTAROAttribute(595, "Улица", "________________________"), Action("Улица")> _
    Protected line As Attribute

    <GARTAROAttribute(596, "Полный", "________________________"), Action("Полный", True)> _
    Protected address As Attribute

    <GARTAROAttribute(597, "Полный_новый", "________________________"), Action("Полный (новый формат)")> _
    Protected addressNew As Attribute

    Protected Friend Shared _ParamIdentities() As Long = {592, 593, 594, 595, 596, 597}
    Public Sub New()
        MyBase.New("Юр_адрес", ElementKind.Entry, "Юридический адрес банка")
    End Sub
End Class

<Action("Юридический адрес", "Юр_адрес")> _
Public Class EBankRegAddress
    Inherits GARTAROElement

    <GARTAROAttribute(489, "Индекс", "________"), Action("Индекс")> _
    Protected zipCode As Attribute

    <GARTAROAttribute(490, "Регион", "________"), Action("Регион")> _
    Protected province As Attribute

    <GARTAROAttribute(491, "Город", "г. ______"), Action("Город")> _
    Protected city As Attribute

    <GARTAROAttribute(492, "Улица", "________________________"), Action("Улица")> _
    Protected line As Attribute

    <GARTAROAttribute(589, "Полный", "________________________"), Action("Полный", True)> _
    Protected address As Attribute

    <GARTAROAttribute(590, "Полный_новый", "________________________"), Action("Полный (новый формат)")> _
    Protected addressNew As Attribute

    ''' <summary>
    ''' Same six fields as the other bank addresses; the last two ids, 589 and 590, do not continue
    ''' the 489–492 run.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {489, 490, 491, 492, 589, 590}
    Public Sub New()
        MyBase.New("Юр_адрес", ElementKind.Entry, "Юридический адрес банка")
    End Sub
End Class

<Action("Юридический адрес", "Юр_адрес")> _
Public Class EDeptorRegAddress
    Inherits EDeptorAddress

    ''' <summary>
    ''' Matches the Tags set below: 16 city, 38 province, 71 line.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {16, 38, 71}
    Public Sub New()
        MyBase.New("Юр_адрес", ElementKind.Entry, "Юридический адрес предприятия")
        city.Tag = 16
        line.Tag = 71
        province.tag = 38

    End Sub

    ''' <summary>
    ''' Four separate EvalAddress calls in the order zip, region, city, street. Each call repeats
    ''' the base Eval and handles one column of the registered address.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Me.EvalAddress(context, "post_index")
        Me.EvalAddress(context, "region1")
        Me.EvalAddress(context, "city")
        Me.EvalAddress(context, "a_address")

    End Sub

End Class

<Action("Фактический адрес", "Почт_адрес")> _
Public Class EDeptorPostAddress
    Inherits EDeptorAddress

    ''' <summary>
    ''' 305 province, 306 city, 307 line, matching the Tags in the constructor.
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {305, 306, 307}

    Public Sub New()
        MyBase.New("Почт_адрес", ElementKind.Entry, "Фактический адрес предприятия")
        city.Tag = 306
        line.Tag = 307
        province.tag = 305

    End Sub

    ''' <summary>
    ''' Same sequence as the registered address, but it reads the columns with the "2" suffix.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Me.EvalAddress(context, "post_index2")
        Me.EvalAddress(context, "region2")
        Me.EvalAddress(context, "city2")
        Me.EvalAddress(context, "a_address2")

    End Sub

End Class


<Action("Учетные коды", "Коды")> _
Public Class EDeptorInfo
    Inherits GARTAROElement


    <GARTAROAttribute(20, "ИНН", "________________"), Action("ИНН", True)> _
    Protected inn As Attribute

    <GARTAROAttribute(59, "КПП", "____________"), Action("КПП")> _
    Protected kpp As Attribute

    <GARTAROAttribute(70, "ОКВЕД", "____________"), Action("ОКВЭД")> _
    Protected okved As Attribute

    <GARTAROAttribute(91, "ОКПО", "____________"), Action("ОКПО")> _
    Protected okpo As Attribute

    <GARTAROAttribute(92, "ОГРН", "____________"), Action("ОГРН")> _
    Protected ogrn As Attribute

    <GARTAROAttribute(540, "РЕГНФСС", "____________"), Action("РЕГ Н ФСС")> _
    Protected reg_fss As Attribute

    <GARTAROAttribute(541, "РЕГНПФР", "____________"), Action("РЕГ Н ПФР")> _
    Protected reg_pfr As Attribute

    ''' <summary>
    ''' The seven ids in attribute declaration order, from ИНН (20) to РЕГНПФР (541).
    ''' </summary>
    Protected Friend Shared _ParamIdentities() As Long = {20, 59, 70, 91, 92, 540, 541}

    Public Sub New()
        MyBase.New("Коды", ElementKind.Entry, "Учетные коды")
    End Sub


End Class

''' <summary>
''' Holds the director's short and full name attributes. EDeptor does not attach it as a child in
''' its constructor.
''' </summary>
Public Class EDeptorDirector
    Inherits GARTAROElement

    <GARTAROAttribute(19, "ИО_Фамилия", "____________"), Action("И.О. Фамилия")> _
    Protected shortName As Attribute

    <GARTAROAttribute(40, "ФИО", "________________________"), Action("ФИО")> _
    Protected fullName As Attribute

    Protected Friend Shared _ParamIdentities() As Long = {19, 49}

    Public Sub New()
        MyBase.New("Руководитель", ElementKind.Entry, "Руководитель предприятия")
    End Sub

End Class

''' <summary>
''' Root element for the debtor enterprise. Its own attributes cover names, category, staff count,
''' activity, director name and contact data, and the constructor adds the six child groups.
''' </summary>
<Action("Предприятие", "Предприятие")> _
Public Class EDeptor
    Inherits GARTAROElement

    <GARTAROAttribute(28, "Наименование", "____________"), Action("Наименование")> _
    Protected shortName As Attribute

    <GARTAROAttribute(295, "Полное_наименование", "________________________"), Action("Полное наименование")> _
    Protected fullName As Attribute


    Protected _info As EDeptorInfo = Nothing
    <GARTAROAttribute(108, "Виды_деятельности", "________________"), Action("Виды деятельности")> _
    Protected activity As Attribute

    ''' <summary>
    ''' Carries a Separator action declared between the info field and the address fields; the
    ''' second separator sits between the addresses and the accounts.
    ''' </summary>
    <Action("Sep1", "Sep1", ActionTypes.Separator)> Private _sep1 As Object
    Protected _regAddress As EDeptorRegAddress = Nothing
    Protected _postAddress As EDeptorPostAddress = Nothing

    <Action("Sep2", "Sep2", ActionTypes.Separator)> Private _sep2 As Object
    Protected _primAccount As EDeptorPrimaryAccount = Nothing
    Protected _nonopAccount As EDeptorBankAccount = Nothing
    Protected _currentAccount As EDeptorCurrentAccount = Nothing

    <GARTAROAttribute(296, "Категория", "________________"), Action("Категория должника", True)> _
    Protected category As Attribute

    <GARTAROAttribute(107, "Численность_работников", "____"), Action("Численность работников")> _
    Protected numEmploees As Attribute


    <GARTAROAttribute(473, "Руководитель_ФИО", "____"), Action("ФИО руководителя")> _
    Protected fioDirector As Attribute


    <GARTAROAttribute(493, "Факс", "________"), Action("Факс", True)> _
    Protected fax As Attribute

    <GARTAROAttribute(494, "Телефон", "________"), Action("Телефон")> _
    Protected phone As Attribute

    <GARTAROAttribute(495, "Код", "____"), Action("Код телефона")> _
    Protected phoneCode As Attribute

    <GARTAROAttribute(496, "Сотовый", "________"), Action("Сотовый телефон")> _
    Protected celphone As Attribute

    <GARTAROAttribute(581, "Эл_почта", "________"), Action("Электронная почта")> _
    Protected email As Attribute

    <GARTAROAttribute(620, "Контактные_данные", ""), Action("Контактные данные")> _
    Protected contactDetails As Attribute


    ''' <summary>
    ''' All twelve of this class's own attribute ids. Child ids are added separately in
    ''' ParamIdentities.
    ''' </summary>
    Protected Shared _ParamIdentities() As Long = {295, 28, 296, 107, 108, _
    473, 493, 494, 495, 496, 581, 620}


    ''' <summary>
    ''' Starts with this class's 12 ids, then adds info (7), registered address (3) and postal
    ''' address (3), giving 25 before any accounts. The account lists follow only when _engine is
    ''' set.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Dim list As New ArrayList
            list.AddRange(_ParamIdentities)
            list.AddRange(EDeptorInfo._ParamIdentities)
            list.AddRange(EDeptorRegAddress._ParamIdentities)
            list.AddRange(EDeptorPostAddress._ParamIdentities)

            If Not _engine Is Nothing Then
                ' Each account is checked by its element name, so its ids appear only if a child
                ' of that name is present. The constructor adds all three accounts, which gives 9
                ' + 9 + 15 more ids.
                If Me.Contains("Счета.Основной") Then list.AddRange(EDeptorPrimaryAccount._ParamIdentities)
                If Me.Contains("Счета.Неосновной") Then list.AddRange(EDeptorBankAccount._ParamIdentities)
                If Me.Contains("Счета.Текущий") Then list.AddRange(EDeptorCurrentAccount._ParamIdentities)

            End If
            Return DirectCast(list.ToArray(GetType(Long)), Long())


        End Get
    End Property


    ''' <summary>
    ''' Child order is info, registered address, postal address, then primary, non-primary and
    ''' current accounts.
    ''' </summary>
    Public Sub New()
        MyBase.New("Предприятие", ElementKind.Entry, "Предприятие-должник")

        MyBase.AppendChild(New EDeptorInfo)
        MyBase.AppendChild(New EDeptorRegAddress)
        MyBase.AppendChild(New EDeptorPostAddress)
        MyBase.AppendChild(New EDeptorPrimaryAccount)
        MyBase.AppendChild(New EDeptorBankAccount)
        MyBase.AppendChild(New EDeptorCurrentAccount)

    End Sub
End Class


''' <summary>
''' _dealNumber carries the deal number, and _tab is the expense table paged by EExpenseInventory.
''' </summary>
Public Class ExpenseInventoryContext
    Friend _tab As AccountingOutcomeDataTable
    Friend _dealNumber As String
    Public Sub New(ByVal dealnumber As String, ByVal outcome As AccountingOutcomeDataTable)
        _tab = outcome
        _dealNumber = dealnumber
    End Sub
End Class

''' <summary>
''' One line of the expense inventory, built from one outcome row. Its height estimate, in printed
''' lines, drives the paging in EExpenseInventory.
''' </summary>
Public Class EExpenseInventoryRow
    Inherits Element


    ''' <summary>
    ''' Characters per printed line in the date/number column (25) and the document type column
    ''' (40).
    ''' </summary>
    Const MaxRowLenght1 As Integer = 25
    Const MaxRowLenght2 As Integer = 40

    Private _ind As Integer
    Private _row As AccountingOutcomeRow
    Private _doctype As String = String.Empty
    Private _date_number As String = String.Empty

    <ElementAttribute("index", "")> Protected index As Attribute

    <ElementAttribute("date_number", "")> Protected date_number As Attribute

    <ElementAttribute("doc_type", "")> Protected doc_type As Attribute

    ''' <summary>
    ''' The taller of the two columns decides how many lines the row takes.
    ''' </summary>
    Friend ReadOnly Property RowHeigth() As Integer
        Get
            Dim res As Integer
            res = Math.Max(Me.DateColHeight, Me.TypeColHeight)
            Return res
        End Get
    End Property

    Friend ReadOnly Property DateColHeight() As Integer
        Get
            Dim res As Integer

            ' Integer division plus one. For example, a 10-character date, ", №" and a
            ' 12-character docnum give 25 characters, so 25 \ 25 + 1 = 2. A length of exactly 40
            ' in the type column likewise gives 2.
            res = CInt(Me._date_number.Length \ MaxRowLenght1) + 1

            Return res

        End Get
    End Property

    Friend ReadOnly Property TypeColHeight() As Integer
        Get
            Dim res As Integer

            res = CInt(Me._doctype.Length \ MaxRowLenght2) + 1

            Return res

        End Get
    End Property

    Public Sub New(ByVal ind As Integer, ByVal row As AccountingOutcomeRow)
        MyBase.New("expense_inventory_row")
        Me._ind = ind
        Me._row = row

        ' The date is always present and formatted as dd.MM.yyyy (10 characters); the number is
        ' appended only when docnum is not null.
        Me._date_number = Me._row.transaction_date.ToString("dd.MM.yyyy")
        If Not Me._row.IsdocnumNull Then Me._date_number = Me._date_number & ", №" & Me._row.docnum

        If Not Me._row.IsdoctypeNull Then Me._doctype = Me._row.doctype
        If Not Me._row.IscategoryNull Then
            ' The comma is added only if a doctype came first, so a row with only a category shows
            ' just the category.
            If Not String.IsNullOrEmpty(Me._doctype) Then Me._doctype &= ", "
            Me._doctype &= Me._row.category
        End If
    End Sub

    ''' <summary>
    ''' Copies the values prepared in the constructor; the context is not used.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        Me.index.Value = Me._ind
        Me.date_number.Value = Me._date_number
        Me.doc_type.Value = Me._doctype
    End Sub
End Class

''' <summary>
''' Describes one printed page: its number, the first and last row indexes on it, and how many blank
''' lines remain. Only the final page gets a non-zero blank count.
''' </summary>
Public Class EExpenseInventoryPage
    Inherits Element

    Private _number As Integer
    Private _start_ind As Integer
    Private _end_ind As Integer
    Private _empty_rows As Integer

    <ElementAttribute("number", "")> Protected number As Attribute

    <ElementAttribute("start_index", "")> Protected start_index As Attribute

    <ElementAttribute("end_index", "")> Protected end_index As Attribute

    <ElementAttribute("empty_rows", "")> Protected empty_rows As Attribute

    Public Sub New(ByVal number As Integer, ByVal start_ind As Integer, _
                    ByVal end_ind As Integer, Optional ByVal emp_rows As Integer = 0)
        MyBase.New("expense_inventory_page")
        Me._number = number
        Me._start_ind = start_ind
        Me._end_ind = end_ind
        Me._empty_rows = emp_rows
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        Me.number.Value = Me._number
        Me.start_index.Value = Me._start_ind
        Me.end_index.Value = Me._end_ind
        Me.empty_rows.Value = Me._empty_rows
    End Sub

End Class


''' <summary>
''' Builds the full inventory. The context must be an ExpenseInventoryContext, since it is cast with
''' CType and its table is read directly.
''' </summary>
<Action("Внутренняя_опись_расходов", "Внутренняя опись документов")> _
Public Class EExpenseInventory
    Inherits Element

    <ElementAttribute("deal_number", "")> Protected deal_number As Attribute
    <ElementAttribute("add_empty_page", "")> Protected add_empty_page As Attribute

    ''' <summary>
    ''' Line capacity of the first page (30) and of each later page (40).
    ''' </summary>
    Friend Const MaxNo1Rows As Integer = 30
    Friend Const MaxNORows As Integer = 40

    Public Sub New()
        MyBase.New("expense_inventory", ElementKind.Entry, "Внутренняя опись документов")
        Me.Value = "expense_inventory"
    End Sub

    Protected Overrides Sub _Eval(ByVal cont As Object)
        Dim ctx As ExpenseInventoryContext = CType(cont, ExpenseInventoryContext)
        Dim ind As Integer = 1
        Dim rows_col As Integer
        Dim page_col As Integer
        Dim start_ind As Integer
        Dim end_ind As Integer = 0
        Dim row As AccountingOutcomeRow
        Dim row_heigthes As New List(Of Integer)
        Dim rowheigth As Integer
        Dim curr_page_rows As Integer
        Dim curr_page_empty_rows As Integer
        Dim page_index As Integer
        Dim eirow As EExpenseInventoryRow

        ' Rows are numbered from 1 in table order, and each row's line height is recorded for the
        ' paging pass.
        For Each row In ctx._tab
            eirow = New EExpenseInventoryRow(ind, row)
            row_heigthes.Add(eirow.RowHeigth)
            Me.AppendChild(eirow)
            ind += 1
        Next
        start_ind = 1
        rows_col = 0
        page_col = 0
        curr_page_empty_rows = 0
        curr_page_rows = 0

        ' rows_col counts closed pages, page_col counts lines on the current page, curr_page_rows
        ' counts rows on it, and curr_page_empty_rows counts every row seen so far.
        For Each rowheigth In row_heigthes
            curr_page_empty_rows += 1
            curr_page_rows += 1
            page_col += rowheigth
            ' And binds tighter than Or, so a page closes at 30 lines while no page is closed yet,
            ' and at 40 afterwards. The row that reaches or passes the limit stays on that page;
            ' for example, a 3-line row taking 29 to 32 closes page 1.
            If rows_col = 0 And page_col >= MaxNO1Rows Or page_col >= MaxNORows Then
                rows_col += 1
                Me.AppendChild(New EExpenseInventoryPage(rows_col, start_ind, start_ind + curr_page_rows - 1, 0))
                ' The next page starts right after the last row seen. For example, 35 one-line
                ' rows close page 1 at rows 1–30, so start_ind becomes 31.
                start_ind = curr_page_empty_rows + 1
                curr_page_rows = 0
                page_col = 0
            End If

        Next

        If curr_page_rows > 0 Then

            rows_col += 1
            ' Blank lines left on the last page are its capacity minus the lines used. Continuing
            ' the example, rows 31–35 use 5 lines, giving page 2 with 40 − 5 = 35 blank lines.
            page_index = CInt(IIf(rows_col = 1, MaxNO1Rows, MaxNORows) - page_col)
            Me.AppendChild(New EExpenseInventoryPage(rows_col, start_ind, start_ind + curr_page_rows - 1, page_index))
        End If

        Me.deal_number.Value = ctx._dealNumber
        Dim add_em_page As Boolean = False
        If rows_col > 0 Then
            ' True when there is only one page, or when the last page was closed exactly by the
            ' loop (page_col back to 0 with no leftover rows). In the 35-row example the result is
            ' False.
            add_em_page = rows_col = 1 Or page_col = 0
        End If
        ' An empty table leaves rows_col at 0, so no page is added and the flag is 0.
        Me.add_empty_page.Value = IIf(add_em_page, 1, 0)

    End Sub


End Class
