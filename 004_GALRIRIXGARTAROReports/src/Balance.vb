' Builds the balance-sheet report element from two saved financial-analysis data rows. CFinanaliz
' is constructed with the start row, the finish row and the analysis row. PrepareData must run
' next: it sets the unit, fills Sections from a fixed list of lines by reading each line's column
' from both rows, and loads the debtor through the manager procedure. The prepared CFinanaliz is
' then passed as context to EBalance. EBalance copies the header fields into its attributes and
' appends one ESection child per Section, and each child exposes the title, code and both
' formatted values.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.ReportLib

''' <summary>
''' Report element for one balance line. Its element name and Value are the Section's CodeName, for
''' example "b110". Lines are addressed by that column key rather than by the numeric Code, because
''' numeric codes repeat between balance and profit-and-loss lines.
''' </summary>
Public Class ESection
    Inherits Element
    ''' <summary>
    ''' Source line kept for _Eval; the attribute values are read from it only when the element is
    ''' evaluated, not in the constructor.
    ''' </summary>
    Dim _section As Section
    Public Sub New(ByVal section As Section)
        MyBase.New(section.CodeName, ElementKind.Unknown, "Статья")
        Me.Value = section.CodeName
        _section = section
    End Sub
    <ElementAttribute("name", "")> _
    Protected title As Attribute
    <ElementAttribute("code", "")> _
    Protected code As Attribute
    <ElementAttribute("vstart", "")> _
    Protected valuestart As Attribute
    <ElementAttribute("vfin", "")> _
    Protected valuefinish As Attribute
    ''' <summary>
    ''' Ignores context: every value comes from the Section given to the constructor. All of them
    ''' are strings already formatted by CFinanaliz.GetValue, except Code, which is passed as an
    ''' Integer.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        title.Eval(_section.Title)
        code.Eval(_section.Code)
        valuestart.Eval(_section.ValueStart)
        valuefinish.Eval(_section.ValueFinish)
    End Sub
End Class
''' <summary>
''' Top-level balance element. Its attributes default to blank-form placeholders or empty strings,
''' so any field the context does not set keeps that default in the output.
''' </summary>
Public Class EBalance
    Inherits Element
    <ElementAttribute("pstart", "«__» _____ 20__ г.")> _
    Protected periodstart As Attribute
    <ElementAttribute("pfin", "«__» _____ 20__ г.")> _
    Protected periodfinish As Attribute
    <ElementAttribute("deptorname", "________________________")> _
    Protected deptorname As Attribute
    <ElementAttribute("okpo", "")> _
    Protected okpo As Attribute
    <ElementAttribute("inn", "")> _
    Protected inn As Attribute
    <ElementAttribute("okved", "")> _
    Protected okved As Attribute
    <ElementAttribute("activity", "")> _
    Protected activity As Attribute
    <ElementAttribute("address", "")> _
    Protected address As Attribute
    <ElementAttribute("unit", "")> _
    Protected unit As Attribute
    <ElementAttribute("unitcode", "")> _
    Protected unitcode As Attribute

    Public Sub New()
        MyBase.New("balance", ElementKind.Unknown, "Баланс")
        Me.Value = "balance"
    End Sub
    ''' <summary>
    ''' Context must be a CFinanaliz on which PrepareData has already run. Deptor is only set there,
    ''' so an unprepared object fails at fin.Deptor.name. A Nothing context leaves every attribute
    ''' at its default and adds no children, and any other type makes DirectCast throw
    ''' InvalidCastException.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        If context Is Nothing Then Return
        Dim fin As CFinanaliz = DirectCast(context, CFinanaliz)
        Me.periodstart.Eval(fin.PeriodStart)
        Me.periodfinish.Eval(fin.PeriodFinish)
        Me.deptorname.Eval(fin.Deptor.name)
        Me.unit.Eval(fin.Unit)
        Me.unitcode.Eval(fin.UnitCode)

        ' These four debtor columns may be null. The typed row throws on reading a null column, so
        ' the Is...Null checks skip such a column and its attribute keeps the empty default.
        If Not fin.Deptor.IsokpoNull() Then Me.okpo.Eval(fin.Deptor.okpo)
        If Not fin.Deptor.IsinnNull() Then Me.inn.Eval(fin.Deptor.inn)
        If Not fin.Deptor.IsokvedNull() Then Me.okved.Eval(fin.Deptor.okved)
        If Not fin.Deptor.IsactivityNull() Then Me.activity.Eval(fin.Deptor.activity)

        With fin.Deptor
            ' The address is joined from post_index, region1, city and a_address, the same debtor
            ' columns that EPhysicalRegAddress evaluates one by one.
            Me.address.Eval(Common.StringUtils.Address(.post_index, .region1, .city, .a_address, Common.StringUtils.AddressForm.Full))
        End With

        ' Children follow the order in which PrepareSections added them: balance lines first, then
        ' off-balance lines, then profit-and-loss lines.
        For Each s As Section In fin.Sections
            Me.AppendChild(New ESection(s))
        Next

    End Sub
End Class
''' <summary>
''' Holds the two data rows being compared and turns them into display strings; the Public fields
''' are what EBalance reads.
''' </summary>
Public Class CFinanaliz
    Private Start, Finish As Data.FinanalizDataDS.FinanalizDataRow
    Private _finanalizRow As Data.FinanalizDS.FinanalizRow
    ''' <summary>
    ''' Groups thousands and keeps up to two decimals with no trailing zeros, so 1234567.5 becomes
    ''' 1,234,567.5 and 0 becomes 0. The separators come from the current culture.
    ''' </summary>
    Const formatString As String = "#,###,###,###,##0.##"
    Public Sub New(ByVal rowStart As Data.FinanalizDataDS.FinanalizDataRow, _
                   ByVal rowFinish As Data.FinanalizDataDS.FinanalizDataRow, _
                   ByVal finanaliz As Data.FinanalizDS.FinanalizRow)
        Me.Start = rowStart
        Me.Finish = rowFinish
        ' ToLongDateString uses the long date pattern of the current culture, so the header text
        ' depends on the machine's locale.
        Me.PeriodStart = rowStart.date_pick.ToLongDateString()
        Dim dt As Date = rowFinish.date_pick
        ' A finish date on the first of a month is shown as the last day of the previous month, so
        ' a period closed at the start of a month reads as ending at the end of the month before.
        ' Any other day is shown unchanged.
        If rowFinish.date_pick.Day = 1 Then
            dt = dt.AddDays(-1)
        End If
        Me.PeriodFinish = dt.ToLongDateString()
        Me._finanalizRow = finanaliz

    End Sub
    Public PeriodStart, PeriodFinish As String
    Public Deptor As Data.DeptorDS.DeptorRow
    ''' <summary>
    ''' These defaults hold only until PrepareData runs, which always replaces Unit with the
    ''' analysis row's unit.
    ''' </summary>
    Public Unit As String = "руб."
    Public UnitCode As String = "383"

    ''' <summary>
    ''' Filled by PrepareSections with Section objects. Because it is an ArrayList, EBalance's For
    ''' Each casts each item back to Section.
    ''' </summary>
    Public Sections As New ArrayList

    ''' <summary>
    ''' Call once after construction and before EBalance evaluates this object. UnitCode becomes 384
    ''' for any unit text other than exactly "руб.", including a different spelling or case, and
    ''' otherwise stays 383. Both lookups take row 0, so the manager procedure and the debtor must
    ''' each return at least one row.
    ''' </summary>
    Public Sub PrepareData()
        Unit = _finanalizRow.unit
        If _finanalizRow.unit <> "руб." Then
            UnitCode = "384"
        End If
        PrepareSections()
        Dim ma As Data.ManagerProcedureDS.ManagerProcedureRow
        ma = Data.BO.ManagerProcedureBO.GetByManProcId(_finanalizRow.manproc_id, Nothing).ManagerProcedure(0)
        Deptor = Data.BO.DeptorBO.GetById(ma.deptor_id, Nothing).Deptor(0)
    End Sub
    ''' <summary>
    ''' Each code name is both the column read from the Start and Finish rows and the ESection's
    ''' element name. Numeric codes repeat across groups, for example 140 as b140 and r140, or 190
    ''' as b190 and r190. The title "Займы и кредит" also appears twice, so only the code name is
    ''' unique.
    ''' </summary>
    Private Sub PrepareSections()
        ' из финансовой справки поля
        Sections.Add(CreateSection("Нематериальные активы", 110, "b110"))
        Sections.Add(CreateSection("Основные средства", 120, "b120"))
        Sections.Add(CreateSection("Незавершенное строительство", 130, "b130"))
        Sections.Add(CreateSection("Доходные вложения в материальные ценности", 135, "b135"))
        Sections.Add(CreateSection("Долгосрочные финансовые вложения", 140, "b140"))
        Sections.Add(CreateSection("Отложенные налоговые активы", 145, "b145"))
        Sections.Add(CreateSection("Прочие внеоборотные активы", 150, "b150"))
        Sections.Add(CreateSection("Итого по разделу I", 190, "b190"))
        Sections.Add(CreateSection("Запасы, в том числе:", 210, "b210"))
        Sections.Add(CreateSection("сырье, материалы и другие аналогичные ценности", 211, "b211"))
        Sections.Add(CreateSection("животные на выращивании и откорме", 212, "b212"))
        Sections.Add(CreateSection("затраты на незавершенном производстве", 213, "b213"))
        Sections.Add(CreateSection("готовая продукция и товары для перепродажи", 214, "b214"))
        Sections.Add(CreateSection("товары отгруженные", 215, "b215"))
        Sections.Add(CreateSection("расходы будущих периодов", 216, "b216"))
        Sections.Add(CreateSection("прочие запасы и затраты", 217, "b217"))
        Sections.Add(CreateSection("Налог на добавленную стоимость по приобретенным ценностям", 220, "b220"))
        Sections.Add(CreateSection("Дебиторская задолженность (платежи по которой ожидаются более чем через 12 месяцев после отчетной даты), в том числе:", 230, "b230"))
        Sections.Add(CreateSection("покупатели и заказчики", 231, "b231"))
        Sections.Add(CreateSection("Дебиторская задолженность (платежи по которой ожидаются в течении 12 месяцев после отчетной даты), в том числе:", 240, "b240"))
        Sections.Add(CreateSection("покупатели и заказчики", 241, "b241"))
        Sections.Add(CreateSection("Краткосрочные финансовые вложения", 250, "b250"))
        Sections.Add(CreateSection("Денежные средства", 260, "b260"))
        Sections.Add(CreateSection("Прочие оборотные активы", 270, "b270"))
        Sections.Add(CreateSection("Итого по разделу II", 290, "b290"))
        Sections.Add(CreateSection("БАЛАНС (сумма строк 190 + 290)", 300, "b300"))
        Sections.Add(CreateSection("Уставный капитал", 410, "b410"))
        Sections.Add(CreateSection("Собственные акции, выкупленные у акционеров", 411, "b411"))
        Sections.Add(CreateSection("Добавочный капитал", 420, "b420"))
        Sections.Add(CreateSection("Резервный капитал, в том числе:", 430, "b430"))
        Sections.Add(CreateSection("резервные фонды, образованные в соответствии с законодательством", 431, "b431"))
        Sections.Add(CreateSection("резервы, образованные в соответствии с учредительными документами", 432, "b432"))
        Sections.Add(CreateSection("Нераспределенная прибыль (непокрытый убыток)", 470, "b470"))
        Sections.Add(CreateSection("Итого по разделу III", 490, "b490"))
        Sections.Add(CreateSection("Займы и кредит", 510, "b510"))
        Sections.Add(CreateSection("Отложенные налоговые обязательства", 515, "b515"))
        Sections.Add(CreateSection("Прочие долгосрочные обязательства", 520, "b520"))
        Sections.Add(CreateSection("Итого по разделу IV", 590, "b590"))
        Sections.Add(CreateSection("Займы и кредит", 610, "b610"))
        Sections.Add(CreateSection("Кредиторская задолженность, в том числе:", 620, "b620"))
        Sections.Add(CreateSection("поставщики и подрядчики", 621, "b621"))
        Sections.Add(CreateSection("задолженность перед персоналом организации", 622, "b622"))
        Sections.Add(CreateSection("задолженность перед государственными внебюджетными фондами", 623, "b623"))
        Sections.Add(CreateSection("задолженность по налогам и сборам", 624, "b624"))
        Sections.Add(CreateSection("прочие кредиторы", 625, "b625"))
        Sections.Add(CreateSection("Задолженность участникам (учредителям) по выплате доходов", 630, "b630"))
        Sections.Add(CreateSection("Доходы будущих периодов", 640, "b640"))
        Sections.Add(CreateSection("Резервы предстоящих расходов", 650, "b650"))
        Sections.Add(CreateSection("Прочие кратковременные обязательства", 660, "b660"))
        Sections.Add(CreateSection("Итого по разделу V", 690, "b690"))
        Sections.Add(CreateSection("БАЛАНС (сумма строк 490 + 590 + 690)", 700, "b700"))
        ' забаланс 
        Sections.Add(CreateSection("Списанная в убыток задолженность неплатежеспособных дебиторов", 940, "b940"))
        Sections.Add(CreateSection("Обеспечения обязательств и платежей выданные", 960, "b960"))
        ' "Отчет о прибылях и убытках"
        Sections.Add(CreateSection("Выручка (нетто) от реализации товаров, продукции, работ, услуг (за минусом налога на добавленную стоимость, акцизов и аналогичных обязательных платежей)", 10, "r010"))
        Sections.Add(CreateSection("Себестоимость проданных товаров, продукции, работ, услуг", 20, "r020"))
        Sections.Add(CreateSection("Валовая прибыль", 29, "r029"))
        Sections.Add(CreateSection("Коммерческие расходы", 30, "r030"))
        Sections.Add(CreateSection("Управленческие расходы", 40, "r040"))
        Sections.Add(CreateSection("Прибыль (убыток) от продаж", 50, "r050"))
        Sections.Add(CreateSection("Проценты к получению", 60, "r060"))
        Sections.Add(CreateSection("Проценты к уплате", 70, "r070"))
        Sections.Add(CreateSection("Доходы от участия в других организациях", 80, "r080"))
        Sections.Add(CreateSection("Прочие доходы", 90, "r090"))
        Sections.Add(CreateSection("Прочие расходы", 100, "r100"))
        Sections.Add(CreateSection("Прибыль (убыток) до налогообложения", 140, "r140"))
        Sections.Add(CreateSection("Отложенные налоговые активы", 141, "r141"))
        Sections.Add(CreateSection("Отложенные налоговые обязательства", 142, "r142"))
        Sections.Add(CreateSection("Текущий налог на прибыль", 150, "r150"))
        Sections.Add(CreateSection("Чистая прибыль (убыток) отчетного периода", 190, "r190"))
        Sections.Add(CreateSection("Постоянные налоговые обязательства (активы)", 200, "r200"))
    End Sub
    ''' <summary>
    ''' Reads the column twice, once from the start row and once from the finish row, so each
    ''' Section carries both period values already formatted.
    ''' </summary>
    Private Function CreateSection(ByVal title As String, ByVal code As Integer, ByVal codeName As String) As Section
        Dim sec As New Section( _
                    title, code, codeName, _
                    GetValue(codeName, True), GetValue(codeName, False))
        Return sec
    End Function

    ''' <summary>
    ''' IIf evaluates both Start and Finish and returns an Object, which SafeDBValue receives with
    ''' the column name. Its result goes through CDbl before formatting, so a value that cannot
    ''' convert to Double throws here.
    ''' </summary>
    Private Function GetValue(ByVal code As String, ByVal isStart As Boolean) As String
        Return CDbl(Data.DBCommon.SafeDBValue(IIf(isStart, Start, Finish), code, _
            Data.DBCommon.DBTypeEnum.Neg)).ToString(formatString)
    End Function
End Class
''' <summary>
''' Value holder for one report line. Its fields are set once by CFinanaliz.CreateSection and are
''' not checked.
''' </summary>
Public Class Section
    Sub New( _
            ByVal title As String, ByVal code As Integer, ByVal codeName As String, _
            ByVal valueStart As String, ByVal valueFinish As String)
        Me.Title = title
        Me.Code = code
        Me.CodeName = codeName
        Me.ValueStart = valueStart
        Me.ValueFinish = valueFinish
    End Sub
    Public Title As String
    Public Code As Integer
    Public CodeName As String
    Public ValueStart As String
    Public ValueFinish As String
End Class
