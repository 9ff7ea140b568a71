' Imports banks and contractors from the 1C catalogs exposed by IServer1C into GARTARO contacts,
' running the work on a background thread behind a modal progress form. Import opens the server
' with Initialize1C, starts ProcessImport on the ThreadProc thread and shows FormProgress until it
' closes, then releases the server through Close1C. ProcessImport calls ImportBank and then
' importContrAgent; each walks its catalog, validates one item at a time, saves every accepted
' item with its own ContactBO.Create call and appends a line to oklist or errlist. At the end
' writeList copies both lists and their counts into the WriteLog file whose path LogFileName
' exposes.
Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.Interop.Application1C.Objects
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.Sys

Namespace GALRIRIX.GARTARO.Interop
Public Class ContactImportFrom1C
    Inherits GALRIRIX.Common.Sys.ThreadProc

    ''' <summary>
    ''' Set by Initialize1C and cleared by Close1C or by a failed initialization; ImportBank and
    ''' importContrAgent rely on it being set.
    ''' </summary>
    Private _server As IServer1C
    ''' <summary>
    ''' Two logs are kept: Logger (log4net) receives exceptions and diagnostics, while log is the
    ''' user-facing protocol file that writeList and ProcessImport fill.
    ''' </summary>
    Private Logger As log4net.ILog = _
               log4net.LogManager.GetLogger(GetType(ContactImportFrom1C))
    Private log As New WriteLog
    Private caption As String
    ''' <summary>
    ''' Exposes log.LogFileName so a caller can open the protocol written by the run.
    ''' </summary>
    Public ReadOnly Property LogFileName() As String
        Get
            Return log.LogFileName
        End Get
    End Property

    ''' <summary>
    ''' Per-run results: oklist and errlist collect one text line per item, countAdd counts every
    ''' non-group catalog item read, countError counts rejected or failed items and countNotice
    ''' counts saved ones; ProcessImport resets all five before each run.
    ''' </summary>
    Private oklist As New System.Text.StringBuilder
    Private errlist As New System.Text.StringBuilder
    Private countAdd As Integer = 0
    Private countError As Integer = 0
    Private countNotice As Integer = 0

    ''' <summary>
    ''' On failure the server is disposed and cleared here, so the later Close1C call in Import
    ''' finds Nothing and returns at once; the closing lines are written here because ProcessImport,
    ''' which normally writes them, never runs.
    ''' </summary>
    Private Function Initialize1C() As Boolean
        _server = New Server1C
        If _server.Initialize(False) = False Then
            Logger.Info("Не удалось инициализировать объект 1С.Предприятие")
            log.WriteLogText("Не удалось инициализировать объект 1С.Предприятие")
            _server.Dispose()
            _server = Nothing
            log.WriteLogText("")
            log.WriteLogText("Импорт из 1С закончен.")
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Disposes the server on a separate thread and waits for it with Join, so the caller blocks
    ''' until disposal ends; calling it again after a successful close does nothing.
    ''' </summary>
    Public Sub Close1C()
        If _server Is Nothing Then
            Exit Sub
        End If

        Dim t As New Threading.Thread(AddressOf Close1CThread)
        t.Start()
        t.Join()
    End Sub

    ''' <summary>
    ''' If Dispose throws, the exception is logged and not rethrown, and _server keeps its old
    ''' reference because the assignment after Dispose is skipped.
    ''' </summary>
    Private Sub Close1CThread()
        Try
            _server.Dispose()
            _server = Nothing
        Catch ex As Exception
            Logger.Error(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' fparent owns the progress dialog. Returns True only when ProcessImport reached the Completed
    ''' state; a failed initialization or an exception during the run gives False.
    ''' </summary>
    Public Function Import(ByVal fparent As Form) As Boolean
        '========================================================================================================================
        'Processing
        '========================================================================================================================
        Try

            log.WriteLogText("Импорт справочника контрагентов из 1С:")
            log.WriteLogText("")

            If Initialize1C() = False Then
                Return False
            End If

            ' Update repaints the owner before the modal dialog appears. The worker thread is
            ' started before ShowDialog, which blocks this method until the progress form is
            ' closed.
            fparent.Update()
            Dim pb As New FormProgress("Импорт контрагентов из 1С", Me)
            Me.CurrentThread = New System.Threading.Thread(AddressOf ProcessImport)
            Me.Start()
            pb.ShowDialog(fparent)
            pb.Dispose()
        Catch ex As Exception
            Logger.Error(ex.Message, ex)
            log.WriteLogText(ex.Message)
        Finally
            ' Runs on every path, including the early Return False, so the server is released even
            ' when the dialog or thread setup throws.
            Close1C()
        End Try
        Return Me.ProcArgs.State = GALRIRIX.Common.Sys.State.Completed
    End Function
    ''' <summary>
    ''' Reads every non-group entry of the banks catalog and creates a Bank contact for each one
    ''' that passes the checks.
    ''' </summary>
    Private Sub ImportBank()
        Dim b As IReference = _server.CreateReference("Справочник.Банки")

        b.SelectItems(False)

        '------------------------------------------------------------------------
        ' перебираем все записи справочника
        '------------------------------------------------------------------------
        Dim bik As String
        Dim korrschet As String
        Dim address As String
        Dim name As String
        Dim phones As String

        Dim Guid As System.Guid
        Dim ok As Boolean
        ' GetItem(True) advances to the next entry and returns False after the last; groups are
        ' skipped and not counted.
        While b.GetItem(True) = True
            If b.IsGroup() = False Then
                ' Counted before validation, so countAdd includes rejected banks; ProcessImport
                ' uses it only to detect an empty catalog.
                Me.countAdd += 1
                name = b.Description
                bik = b.Code
                address = CStr(b.GetAttrib("Адрес")).Trim
                phones = CStr(b.GetAttrib("Телефоны")).Trim

                korrschet = CStr(b.GetAttrib("КоррСчет")).Trim

                ' Checks run in order: empty name, empty BIK (the entry's Code), existing name,
                ' existing BIK. VB's And evaluates both operands, so a lookup still runs when ok
                ' is already False, but its error is recorded only while ok is True, giving at
                ' most one rejection per bank.
                ok = True
                If name = "" Then
                    Me.ProcArgs.Message = "Имя банка не может быть пустым"
                    errlist.Append("Имя банка не может быть пустым").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If
                If ok And bik = "" Then
                    Me.ProcArgs.Message = "У банка " & name & " не заполнено поле БИК. Банк не был импортирован."
                    errlist.Append("У банка " & name & " не заполнено поле БИК. Банк не был импортирован.").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If
                If ok And BO.ContactBO.ExistsByName(name, Guid).Contact.Count > 0 Then
                    Me.ProcArgs.Message = "Банк " & name & " уже существует"
                    errlist.Append("Банк " & name & " уже существует").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If
                If ok And BO.ContactBO.ExistsByBIK(bik, Guid) Then
                    Me.ProcArgs.Message = "Банк " & name & " c БИК:" & bik & " уже существует"
                    errlist.Append("Банк " & name & " c БИК:" & bik & " уже существует").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If
                If ok Then
                    ' Each bank gets its own ContactDS, so a failed Create affects only that bank
                    ' and the loop continues.
                    Dim ds As New Data.ContactDS
                    Dim drc As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(ds)


                    drc.post_index = GALRIRIX.GARTARO.Common.Parser.GetPostIndex(address)
                    drc.a_address = GALRIRIX.GARTARO.Common.Parser.GetAddress(address)
                    drc.city = GALRIRIX.GARTARO.Common.Parser.GetCity(address)
                    drc.region1 = GALRIRIX.GARTARO.Common.Parser.GetRegion(address)
                    ' Takes the first parenthesised digit run as the phone code and removes every
                    ' such run from the phone text. Example: "(495) 123-45-67" gives phone_code
                    ' "495" and phone "123-45-67".
                    Dim regPhone As New System.Text.RegularExpressions.Regex("\((?<code>[\d]+)\)")
                    If regPhone.Match(phones).Success Then
                        drc.phone_code = regPhone.Match(phones).Groups("code").Value
                        phones = regPhone.Replace(phones, "").Trim
                    End If
                    drc.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Bank)

                    If phones.Trim <> String.Empty Then
                        drc.phone = phones.Trim
                    End If

                    ' Column use for banks: lastname holds the bank name, middlename the КоррСчет
                    ' value when present, and firstname the BIK.
                    drc.lastname = name
                    If korrschet.Trim <> String.Empty Then
                        drc.middlename = korrschet.Trim
                    End If
                    drc.firstname = bik

                    ' AddContactRow and Create share one Try, so a failure in either is logged
                    ' through Logger and reported in errlist, whose line points the user to the
                    ' program log.
                    Try
                        ds.Contact.AddContactRow(drc)
                        BO.ContactBO.Create(ds, Nothing)
                        Me.ProcArgs.Message = "Банк " & name
                        oklist.Append("Банк " & name & " добавлен").Append(vbCrLf)
                        Me.countNotice += 1
                    Catch ex As Exception
                        Logger.Error("Ошибка добавления контрагента в базу данных", ex)
                        Me.ProcArgs.Message = "Банк " & name
                        errlist.Append("Банк " & name & ". Ошибка при добавлении. См. протокол работы программы").Append(vbCrLf)
                        Me.countError += 1
                    End Try
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads every non-group entry of the contractors catalog; for each it derives type, INN, KPP,
    ''' name parts, address, phone and main bank account, then creates one contact per accepted
    ''' entry.
    ''' </summary>
    Private Sub importContrAgent()

        '------------------------------------------------------------------------
        ' открываем справочник контрагентов
        '------------------------------------------------------------------------
        Dim ch As IReference = _server.CreateReference("Справочник.Контрагенты")
        Dim bk As IReference = _server.CreateReference("Справочник.РасчетныеСчета")

        ch.SelectItems(False)

        '------------------------------------------------------------------------
        ' перебираем все записи справочника
        '------------------------------------------------------------------------
        Dim inn As String
        Dim kpp As String
        Dim address As String
        Dim postaddress As String
        Dim phones As String
        Dim name As String


        While ch.GetItem(True) = True
            If ch.IsGroup() = False Then
                Me.countAdd += 1
                name = CStr(ch.GetAttrib("ПолнНаименование")).Trim
                postaddress = CStr(ch.GetAttrib("ПочтовыйАдрес")).Trim
                address = CStr(ch.GetAttrib("ЮридическийАдрес")).Trim
                phones = CStr(ch.GetAttrib("Телефоны")).Trim

                ' acc and vk1c wrap the entry's ОсновнойСчет and ВидКонтрагента values; both are
                ' disposed at the end of each item, whether or not it is saved.
                Dim acc As IReference = New Reference(_server)
                CType(acc, IUpdate).Update(ch.GetAttrib("ОсновнойСчет"))

                'вид контрагента
                Dim vk1c As IEnum = New GALRIRIX.Interop.Application1C.Objects.Enum(_server)
                CType(vk1c, IUpdate).Update(ch.GetAttrib("ВидКонтрагента"))

                ' The legal address falls back to the postal address when empty.
                If address = "" Then
                    address = postaddress
                End If

                ' The ИНН attribute may hold INN and KPP together. Each separator (backslash,
                ' slash, space) is tried in turn, and a later one wins when it also yields exactly
                ' two parts. Example: "7701234567/770101001" gives inn "7701234567" and kpp
                ' "770101001"; with "7701234567 / 770101001" the space split yields three parts
                ' and is ignored. When no split gives two parts, the whole value becomes inn and
                ' kpp stays empty.
                Dim s1c As String = CStr(ch.GetAttrib("ИНН")).Trim
                inn = String.Empty
                kpp = String.Empty
                If s1c.Split(New Char() {"\"c}).Length = 2 Then
                    inn = s1c.Split(New Char() {"\"c})(0).Trim
                    kpp = s1c.Split(New Char() {"\"c})(1).Trim
                End If
                If s1c.Split(New Char() {"/"c}).Length = 2 Then
                    inn = s1c.Split(New Char() {"/"c})(0).Trim
                    kpp = s1c.Split(New Char() {"/"c})(1).Trim
                End If
                If s1c.Split(New Char() {" "c}).Length = 2 Then
                    inn = s1c.Split(New Char() {" "c})(0).Trim
                    kpp = s1c.Split(New Char() {" "c})(1).Trim
                End If
                If inn = String.Empty Then
                    inn = s1c.Trim
                End If
                Dim ok As Boolean = True
                If name = "" Then
                    Me.ProcArgs.Message = "Имя контрагента не может быть пустым"
                    errlist.Append("Имя контрагента не может быть пустым").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If

                'тип контрагента
                Dim type_id As System.Guid = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Urik)
                If vk1c.Number = 1 Then
                    type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Phisik)
                End If
                ' Matches ПБОЮЛ, ЧП, Ч.П., ИП and И.П. in any letter case, followed by a space
                ' (the dotted forms also accept a dot); every match anywhere in the name is
                ' removed. Example: "ИП A B C" becomes "A B C" with type Phisik.
                Dim rf As System.Text.RegularExpressions.Regex = _
                    New System.Text.RegularExpressions.Regex("([Пп][Бб][Оо][Юю][Лл][ ])|([Чч][Пп][ ])|([Чч][\.][Пп][\.]([ ]|[\.]))|([Ии][Пп][ ])|([Ии][\.][Пп][\.]([ ]|[\.]))")

                If rf.Match(name).Success Then
                    type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Phisik)
                    name = rf.Replace(name, "")
                End If

                ' For persons, runs of spaces are collapsed and only the first three words are
                ' kept, so the duplicate check below uses the same name that is later split into
                ' last, first and middle name. Example: "A  B C D" becomes "A B C".
                If type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Phisik) Then

                    Do Until name.IndexOf("  ") = -1
                        name = name.Replace("  ", " ")
                    Loop

                    Dim arrFl As String() = name.Split(New Char() {" "c})
                    name = arrFl(0)
                    If arrFl.Length > 1 Then
                        name = name & " " & arrFl(1)
                    End If
                    If arrFl.Length > 2 AndAlso arrFl(2).Trim <> String.Empty Then
                        name = name & " " & arrFl(2)
                    End If
                End If

                Dim Guid As System.Guid
                ' Same non-short-circuit And as in ImportBank: the name lookup runs even after an
                ' empty-name rejection, but only the first failing check is recorded.
                If ok And BO.ContactBO.ExistsByName(name, Guid).Contact.Count > 0 Then
                    Me.ProcArgs.Message = "Контрагент " & name & " уже существует"
                    errlist.Append("Контрагент " & name & " уже существует").Append(vbCrLf)
                    Me.countError += 1
                    ok = False
                End If

                'проверяем ИНН контрагента
                If ok And Not inn = "" Then
                    If BO.ContactBO.ExistsByINN(inn, Guid).Contact.Count > 0 Then
                        Me.ProcArgs.Message = "Контрагент " & name & " c ИНН:" & inn & " уже существует"
                        errlist.Append("Контрагент " & name & " c ИНН:" & inn & " уже существует").Append(vbCrLf)
                        Me.countError += 1
                        ok = False
                    End If
                    If ok And Not GALRIRIX.GARTARO.Common.Validation.ValidationContext.ValidateINN(inn) Then
                        Me.ProcArgs.Message = "У контрагента " & name & ", ИНН: " & inn & " неправильно задан, контрагент не был импортирован, проверьте правильность задания ИНН и повторите импорт"
                        errlist.Append("У контрагента " & name & ", ИНН: " & inn & " неправильно задан, контрагент не был импортирован, проверьте правильность задания ИНН и повторите импорт").Append(vbCrLf)
                        Me.countError += 1
                        ok = False
                    End If
                End If

                ' The row for an accepted entry is filled here; ok can still turn False below, and
                ' then the row is never added or saved.
                If ok Then

                    Dim ds As New Data.ContactDS
                    Dim drc As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(ds)
                    drc.type_id = type_id
                    If type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Phisik) Then

                        Do Until name.IndexOf("  ") = -1
                            name = name.Replace("  ", " ")
                        Loop

                        ' Word one goes to lastname, word two to firstname and word three to
                        ' middlename; with a single word, firstname keeps whatever NewContactRow
                        ' set.
                        Dim arrFl As String() = name.Split(New Char() {" "c})
                        drc.lastname = arrFl(0)
                        If arrFl.Length > 1 Then
                            drc.firstname = arrFl(1)
                        End If
                        If arrFl.Length > 2 AndAlso arrFl(2).Trim <> String.Empty Then
                            drc.middlename = arrFl(2)
                        End If
                        ' A person without both a last and a first name is rejected here, after
                        ' the row was partly filled.
                        If drc.lastname.Trim = String.Empty Or drc.firstname.Trim = String.Empty Then
                            Me.ProcArgs.Message = "У контрагента " & name & ", фамилия или имя не может быть пустым"
                            errlist.Append("У контрагента " & name & ", фамилия или имя не может быть пустым").Append(vbCrLf)
                            Me.countError += 1
                            ok = False
                        End If
                    Else
                        drc.lastname = name
                    End If

                    'обработка пустого ИНН
                    If ok And inn = "" Then
                        Me.ProcArgs.Message = "У контрагента " & name & " ИНН пустой"
                        oklist.Append("У контрагента " & name & " ИНН пустой").Append(vbCrLf)
                    End If
                    drc.post_index = GALRIRIX.GARTARO.Common.Parser.GetPostIndex(address)
                    drc.a_address = GALRIRIX.GARTARO.Common.Parser.GetAddress(address)
                    ' An empty parsed address is stored as Nothing rather than an empty string.
                    If drc.a_address = "" Then drc.a_address = Nothing
                    drc.city = GALRIRIX.GARTARO.Common.Parser.GetCity(address)
                    drc.region1 = GALRIRIX.GARTARO.Common.Parser.GetRegion(address)
                    Dim regPhone As New System.Text.RegularExpressions.Regex("\((?<code>[\d]+)\)")
                    If regPhone.Match(phones).Success Then
                        drc.phone_code = regPhone.Match(phones).Groups("code").Value
                        phones = regPhone.Replace(phones, "").Trim
                    End If


                    ' Bank details are copied only when the main-account reference resolved to an
                    ' item (Selected = 1), and the bank fields only when that account's bank also
                    ' resolved.
                    If acc.Selected = 1 Then
                        drc.bank_schet = CStr(acc.GetAttrib("Номер").Trim())
                        Dim bArr As IReference = New Reference(_server)
                        CType(bArr, IUpdate).Update(acc.GetAttrib("БанкОрганизации"))

                        If bArr.Selected = 1 Then
                            drc.bank_bik = bArr.Code.Trim
                            drc.bank_korrschet = CStr(bArr.GetAttrib("КоррСчет").Trim())
                            drc.bank_name = bArr.Description.Trim
                        End If
                        ' bArr is disposed inside the branch that created it; acc is disposed
                        ' after the item.
                        CType(bArr, BaseObject).Dispose()
                    End If


                    drc.inn = inn.Trim
                    drc.kpp = kpp.Trim


                    If phones.Trim <> String.Empty Then
                        drc.phone = phones.Trim
                    End If


                    ' Re-checked because the person-name check above can reject the row after it
                    ' was filled.
                    If ok Then
                        Try
                            ds.Contact.AddContactRow(drc)
                            BO.ContactBO.Create(ds, Nothing)
                            Me.ProcArgs.Message = "Контрагент " & name
                            oklist.Append("Контрагент " & name & " добавлен").Append(vbCrLf)
                            Me.countNotice += 1
                        Catch ex As Exception
                            Logger.Error("Ошибка при добавлении контрагента в базу данных", ex)
                            Me.ProcArgs.Message = "Контрагент " & name
                            errlist.Append("Контрагент " & name & ". Ошибка при добавлении. См. протокол работы программы").Append(vbCrLf)
                            Me.countError += 1
                        End Try
                    End If
                End If
                CType(acc, BaseObject).Dispose()
                CType(vk1c, BaseObject).Dispose()
            End If
        End While

    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by Import.
    ''' </summary>
    Private Sub ProcessImport()

        Me.ProcArgs.UseReversInc = True
        Me.ProcArgs.UseAutoInc = True

        ' Progress settings are set before any work, then the lists and counters are reset so a
        ' repeated Import does not carry over earlier results.
        Me.ProcArgs.Count = 20
        Me.ProcArgs.Position = 0
        oklist = New System.Text.StringBuilder
        errlist = New System.Text.StringBuilder
        countAdd = 0
        countError = 0
        countNotice = 0
        ' Banks are imported before contractors; an exception in either stops the run, skips what
        ' remains and leaves the state short of Completed.
        Try

            '----------------------------------------------------------------------------------------------------
            ' Банки
            '----------------------------------------------------------------------------------------------------

            Me.ImportBank()

            '----------------------------------------------------------------------------------------------------
            ' Контрагенты
            '----------------------------------------------------------------------------------------------------

            Me.importContrAgent()

            ' Completed is set only after both catalogs finish, and Import's return value depends
            ' on it.
            Me.ProcArgs.State = GALRIRIX.Common.Sys.State.Completed

        Catch ex As Exception
            Me.ErrorThread(ex)
        Finally
            ' The lists are written even after an exception, so items saved before the failure
            ' still appear in the protocol.
            Me.writeList(oklist, countNotice, errlist, countError)
            If countAdd = 0 Then
                log.WriteLogText("Справочник контрагентов в 1С пуст.")
            End If
            log.WriteLogText("")
            ' The Exception state adds the exception message and a plain end line; any other state
            ' gets the success line.
            If Me.ProcArgs.State = GALRIRIX.Common.Sys.State.Exception Then
                log.WriteLogText(Me.ThreadException.Message)
                log.WriteLogText("Импорт из 1С закончен.")
            Else
                log.WriteLogText("Импорт из 1С успешно закончен.")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes rejected items first, then imported ones; each section and its count line appear only
    ''' when its list is non-empty. Counts come from the callers' counters, not from the lines, and
    ''' oklist also holds empty-INN notices, so its lines can outnumber countOk.
    ''' </summary>
    Private Sub writeList(ByVal oklist As System.Text.StringBuilder, ByVal countOk As Integer, ByVal errlist As System.Text.StringBuilder, ByVal countError As Integer)
        If errlist.Length > 0 Then
            log.WriteLogText("")
            log.WriteLogText("Не импортированые контрагенты: ")
            log.WriteLogText("")
            log.WriteLogText(errlist.ToString)
            log.WriteLogText("Количество не импортированных контрагентов: " & countError.ToString)
        End If
        If oklist.Length > 0 Then
            log.WriteLogText("")
            log.WriteLogText("Импортированые контрагенты:")
            log.WriteLogText("")
            log.WriteLogText(oklist.ToString)
            log.WriteLogText("Количество импортированных контрагентов: " & countOk.ToString)
        End If

    End Sub
End Class
End Namespace
