' Works out who a generated creditor-claims document is addressed to, describes a deal's
' executions as Russian text, checks document names and reacts to deadline and done-date edits.
' ResolveDocumentParams reads the template's mail type and, through ResolveParamNames, the names
' of its recipient fields. It then takes a name and address from the supplied props and from a
' copy of _generationContext.paramCache. It adds creditor and debtor candidates built by
' GetCreditorRecipients and GetDebtorRecipients to an AddresseeForm, which is shown only when
' there is a choice to make. The event handlers update the DeadlineModified, DeadlineCleared and
' IsDone flags and then call ValidateInputs.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Domain.Deals
Imports GALRIRIX.GARTARO.UI
Imports Slepov.Russian.Morpher

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form

#Region "Constant"

#End Region

#Region "Declation"

#Region "Variable"

#End Region

#Region "Sub class"

    Public Class TypedComboBox
        Inherits UCComboBox
        ''' <summary>
        ''' Casts the base State to the typed state, so callers get DocumentTypeItem entries without
        ''' casting; CType throws InvalidCastException if State holds a state of another item type.
        ''' </summary>
        Public ReadOnly Property StateT() As UCComboBoxState(Of DocumentTypeItem)
            Get
                Return CType(State, UCComboBoxState(Of DocumentTypeItem))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Combo entry that carries a DocumentType next to the title and id kept by ComboBoxItem;
    ''' ToString returns Title so the combo shows the title text.
    ''' </summary>
    Public Class DocumentTypeItem
        Inherits ComboBoxItem

        Public DocType As DocumentType

        Public Sub New(id As Guid, title As String, documentType As DocumentType)
            ' The base constructor takes title first and id second, the reverse of this
            ' constructor's parameter order.
            MyBase.New(title, id)
            DocType = documentType
        End Sub

        Public Overrides Function ToString() As String
            Return Title
        End Function
    End Class

    ''' <summary>
    ''' Plain holder of ten values; the constructor copies each argument into the field of the same
    ''' position without checks.
    ''' </summary>
    Public Class ProcedureRecord
        Public Sequence As Integer
        Public OwnerId As Guid
        Public OwnerName As String
        Public Label As String
        Public Size As Long
        Public CreatedAt As Date
        Public ParentId As Guid
        Public TargetId As Guid
        Public SourceId As Guid
        Public ModifiedAt As Date

        Public Sub New(_sequence As Integer, _ownerId As Guid, _ownerName As String, _label As String, _size As Long, _createdAt As Date, _parentId As Guid, _targetId As Guid, _sourceId As Guid, _modifiedAt As Date)
            Sequence = _sequence
            OwnerId = _ownerId
            OwnerName = _ownerName
            Label = _label
            Size = _size
            CreatedAt = _createdAt
            ParentId = _parentId
            TargetId = _targetId
            SourceId = _sourceId
            ModifiedAt = _modifiedAt
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a contact id with its display name; both are stored as given, including Nothing or
    ''' Guid.Empty.
    ''' </summary>
    Public Class ContactRef

        Public ContactId As Guid
        Public ContactName As String
        Public Sub New(_contactId As Guid, _contactName As String)
            ContactId = _contactId
            ContactName = _contactName
        End Sub
    End Class

#End Region

#End Region


#Region "+++++ ResolveDocumentParams +++++"

    ''' <summary>
    ''' Returns True only when a non-empty name and a non-empty address were found, either from the
    ''' template props or from the judge parameters; creditor and debtor candidates never set the
    ''' result. All ByRef outputs are written in place, and tmpl_name and mailType stay unchanged
    ''' when the template id matches no document row.
    ''' </summary>
    Private Function ResolveDocumentParams(person As Guid, deptor_id As Guid, props As InternalDS.PropsDataTable, ByRef mailType As Integer, ByRef deptor_name As String,
                                           ByRef deptor_address As String, ByRef tmpl_name As String, ByRef creditor_name As String) As Boolean

        Dim userPropField As String = String.Empty     'поле для пользователя
        Dim deptorPropField As String = String.Empty    'поле для должника
        Dim res = False

        Dim t As DocumentDS = DocumentBO.GetById(person)

        If t.Document.Count > 0 Then
            Dim doc As DocumentDS.DocumentRow = t.Document(0)
            tmpl_name = doc.name
            'Если поле mailType не задано, значит это шаблон с предыдущим способом задания адреса
            If doc.Ismail_typeNull() Then
                ' A missing mail type and a stored 0 both become 2; for example mail_type 0 gives
                ' 2, while 3 stays 3.
                mailType = 2
            Else
                mailType = doc.mail_type
                If mailType = 0 Then mailType = 2
            End If

            ResolveParamNames(person, userPropField, deptorPropField)

            ' For this user field the address comes from DeptorBO rather than from a prop;
            ' clearing deptorPropField means no prop row can overwrite it, since every prop_name
            ' contains a dot.
            If userPropField = "preconstructed.deptorname" Then
                deptorPropField = String.Empty
                deptor_address = DeptorBO.GetDeptorAddress(deptor_id, Nothing, False) 'получаем адрес должника
            End If
        End If

        ' Each matching row overwrites the previous value, so the last matching prop wins; with
        ' empty field names nothing matches, because prop_name always contains ".".
        For Each oneprop As InternalDS.PropsRow In props

            Dim prop_name As String = oneprop.datasource & "." & oneprop.dataname 'имя свойства из базы

            If prop_name = deptorPropField Then 'Должник
                deptor_address = oneprop.value
            ElseIf prop_name = userPropField Then 'Пользователь
                deptor_name = oneprop.value
            End If
        Next

        Dim dialog As New AddresseeForm(tmpl_name, Date.Now)
        If Not String.IsNullOrEmpty(deptor_address) AndAlso Not String.IsNullOrEmpty(deptor_name) Then
            dialog.AddAddressee(deptor_name, deptor_address)
            res = True
        End If

        ' Column 2 of a Props row holds the property name and column 5 its value; they are read by
        ' index, so any change to the table's column order breaks this lookup.
        Dim ds = CType(_generationContext.paramCache.Copy(), InternalDS)

        For Each row As DataRow In ds.Props.Rows
            Dim prop_name As String = CType(row(2), String).ToLower()

            ' Judge values replace the name and address taken from the template props. When no
            ' judge rows exist, the earlier pair is still set and is added to the dialog a second
            ' time at the next check.
            If prop_name = "judgeaddress" Then
                deptor_address = row(5).ToString()
            End If

            If prop_name = "judgename" Then
                deptor_name = row(5).ToString()
            End If
        Next

        If Not String.IsNullOrEmpty(deptor_address) AndAlso Not String.IsNullOrEmpty(deptor_name) Then
            dialog.AddAddressee(deptor_name, deptor_address)
            res = True
        End If

        ' creditor_name receives the first creditor recipient's full name, and is left untouched
        ' when that list is empty.
        If _generationContext.arCIds.Count > 0 Then
            Dim creditors = GetCreditorRecipients()
            For Each participant In creditors
                dialog.AddAddressee(participant.FullName, participant.Address)
            Next

            If creditors.Count > 0 Then
                creditor_name = creditors(0).FullName
            End If
        End If

        If _generationContext.arDIds.Count > 0 Then
            Dim debitor = GetDebtorRecipients()
            For Each participant In debitor
                dialog.AddAddressee(participant.FullName, participant.Address)
            Next
        End If

        ' The dialog appears only when there are at least two addressees; otherwise the outputs
        ' keep the last values assigned above. Cancelling sets name and address to Nothing but
        ' leaves the returned flag as it was.
        If dialog._addressees.Count > 1 Then
            If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                deptor_name = dialog.SelectedKey
                deptor_address = dialog.SelectedValue
            Else
                deptor_name = Nothing
                deptor_address = Nothing
            End If
        End If

        dialog.Dispose()
        Return res
    End Function

#End Region


    ''' <summary>
    ''' Fills the two ByRef fields as lowercase "datasource.dataname" strings; for example
    ''' datasource "Deptor" and dataname "Address" give "deptor.address". Word and Excel templates,
    ''' and templates without a document row, leave both fields as passed in. r_name and r_addr hold
    ''' param ids as text, and New Guid throws FormatException on malformed text.
    ''' </summary>
    Private Sub ResolveParamNames(person As Guid, ByRef userPropField As String, ByRef deptorPropField As String)

        'получаем из документа две переменные (или две пустые строки)

        Dim recipientTypes As DocumentDS = DocumentBO.GetById(person)
        Dim dic As ParamsDS
        Dim VariableInitialized = False

        If recipientTypes.Document.Count > 0 Then
            Dim doc = recipientTypes.Document(0)

            If doc.extend.EndsWith("word") OrElse doc.extend.EndsWith("excel") Then
                VariableInitialized = True
            End If
            If Not doc.Isr_nameNull AndAlso Not VariableInitialized Then
                dic = ParamBO.GetByParamId(New Guid(doc.r_name))
                ' Only the first Params row of the lookup is used.
                userPropField = dic.Params(0).datasource.ToLower + "." + dic.Params(0).dataname.ToLower
            End If
            If Not doc.Isr_addrNull AndAlso Not VariableInitialized Then
                dic = ParamBO.GetByParamId(New Guid(doc.r_addr))
                deptorPropField = dic.Params(0).datasource.ToLower + "." + dic.Params(0).dataname.ToLower
            End If

        End If

    End Sub


#Region "++++++ GetCreditorRecipients ++++++"
    ''' <summary>
    ''' The constructor takes the address first and the full name second.
    ''' </summary>
    Private Class Recipient
        Public Address As String
        Public FullName As String

        Public Sub New(_address As String, _fullName As String)
            Address = _address
            FullName = _fullName
        End Sub
    End Class

    ''' <summary>
    ''' Builds one recipient for each creditor contact id in arCIds that matches at least one
    ''' qualifying parameter row. The suffix comes from the dataname cell of the grid row at
    ''' creditorRowNumber.
    ''' </summary>
    Private Function GetCreditorRecipients() As List(Of Recipient)

        Dim participantNameProps As String = Me.GetNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.creditorRowNumber).Cells("dataname").Value))

        Dim res = New List(Of Recipient)

        For Each id As Guid In _generationContext.arCIds
            Dim currentFullName As String = Nothing
            Dim currentСontrAdr As String = Nothing
            Dim contact = ContactBO.GetById(id, Nothing)
            ' AcceptChanges commits all pending edits in the shared cache, so every row's RowState
            ' becomes Unchanged for any later reader of the cache.
            _generationContext.paramCache.Props.DataSet.AcceptChanges()
            Dim ds = CType(_generationContext.paramCache.Copy(), InternalDS)

            For Each row As DataRow In ds.Props.Rows
                ' The section is the text before the first dot, lowercased; a name with no dot
                ' yields the whole name as its section.
                Dim prop_section As String = CType(row(2), String).Split(New Char() {"."c})(0).ToLower()

                If prop_section = "creditor" OrElse prop_section = "allcreditor" OrElse prop_section = "deptorcreditor" Then    'Кредитор
                    ' IndexOf is a substring test, so with suffix "2" both "creditor.name2" and
                    ' "creditor.fullname2" match. Any match loads the contact's full name and
                    ' address, which makes later matches for the same contact redundant.
                    If CType(row(2), String).ToLower().IndexOf("name" + participantNameProps) > -1 Then
                        currentFullName = ContactBO.GetFullName(contact.Contact(0))
                        currentСontrAdr = ContactBO.GetContactAddress(id)
                        Continue For
                    End If
                End If

                ' allcreditor rows also qualify through the "claims" plus suffix pattern, giving
                ' the same name and address as a name match.
                If prop_section = "allcreditor" AndAlso CType(row(2), String).ToLower.IndexOf("claims" + participantNameProps) > -1 Then

                    currentFullName = ContactBO.GetFullName(contact.Contact(0))
                    currentСontrAdr = ContactBO.GetContactAddress(id)
                End If
            Next
            ' Both values are declared inside the loop, so each contact starts empty; a contact is
            ' added when either its name or its address is non-empty.
            If Not String.IsNullOrEmpty(currentFullName) OrElse Not String.IsNullOrEmpty(currentСontrAdr) Then
                res.Add(New Recipient(currentСontrAdr, currentFullName))
            End If
        Next
        Return res
    End Function
#End Region

#Region "++++++ GetDebtorRecipients ++++++"
    ''' <summary>
    ''' Заполняем адрес и имя участника для поля debiror_rowNumber шаблона
    ''' </summary>
    Private Function GetDebtorRecipients() As List(Of Recipient)

        ' Fills name and address for the debtor field of the template from the first DeptorsDebt
        ' row of each id in arDIds, matching rows whose section is "debitor" and whose name
        ' contains "name" plus the suffix.
        Dim currentFullName As String = String.Empty
        Dim currentСontrAdr As String = String.Empty
        Dim res = New List(Of Recipient)

        Dim participantNameProps As String = Me.GetNumberSuffix(CStr(ctlParamGrid.Grid.DataRows(_generationContext.deptorRowNumber).Cells("dataname").Value))

        For Each id As Guid In _generationContext.arDIds
            Dim d = DeptorDebtsBO.GetByID(id)
            Dim ds = CType(_generationContext.paramCache.Copy(), InternalDS)

            For Each row As DataRow In ds.Props.Rows
                Dim prop_section As String = CType(row(2), String).Split(New Char() {"."c})(0).ToLower()

                If prop_section = "debitor" AndAlso CType(row(2), String).ToLower.IndexOf("name" + participantNameProps) > -1 Then
                    currentFullName = d.DeptorsDebt(0).DebitorName
                    'Если нужно вернуть должника в дательном падеже
                    If CType(row(2), String).ToLower.IndexOf("name_tv_p" + participantNameProps) > -1 Then
                        ' When the row also contains "name_tv_p" plus the suffix, the debtor name
                        ' is put into the dative case.
                        currentFullName = StringUtils.GetTextToPadezh(currentFullName, Padezh.Дательный)
                    End If

                    currentСontrAdr = d.DeptorsDebt(0).DebitorAddress
                End If
            Next
            ' A recipient is added when either value is non-empty, in the same way as for
            ' creditors.
            If Not String.IsNullOrEmpty(currentFullName) OrElse Not String.IsNullOrEmpty(currentСontrAdr) Then
                res.Add(New Recipient(currentСontrAdr, currentFullName))
            End If

        Next

        Return res

    End Function
#End Region

#Region "+++++ ValidateDocumentName +++++"

    ''' <summary>
    ''' The result depends only on document_name: an empty string or Nothing shows a warning and
    ''' returns False, and any other value returns True.
    ''' </summary>
    Private Function ValidateDocumentName(param_type As Integer, deptor_name As String, deptor_address As String, document_name As String, isOnFly As Boolean) As Boolean
        If param_type = 2 AndAlso Not isOnFly Then
            'Условие для заявителей
            If deptor_name.ToLower = "Выбрать…".ToLower() OrElse deptor_name = "________________" Then deptor_name = String.Empty
            If deptor_address.ToLower = "Выбрать…".ToLower() Then deptor_address = String.Empty
        End If

        If String.IsNullOrEmpty(document_name) Then
            Alert.Warning(Me, "Перенос документов без названия невозможен.")
            Return False
        End If
        Return True
    End Function

#End Region

#Region "+++++ BuildDealDescription +++++"

    ''' <summary>
    ''' Produces one sentence fragment for each execution of the deal. Non-numbered output joins
    ''' fragments with ", и", for example " передал X денежные средства в размере 100 рублей., и
    ''' получил от X …". Numbered output prefixes each fragment with "&lt;br/&gt;1.",
    ''' "&lt;br/&gt;2." and so on. genderFlag is True when the analyser's РодЧисло is non-zero, and
    ''' stays False when analysis returns Nothing.
    ''' </summary>
    Private Function BuildDealDescription(deal As Сделки, numbered As Boolean) As String
        Dim result As New StringBuilder()
        Dim index As Integer = 0
        Dim parsed As IСклоняемое = New Склонятель().Проанализировать(deal.Контрагент.Наименование, New Признак() {})
        Dim isFio As Boolean = False
        Dim genderFlag As Boolean = False

        If parsed IsNot Nothing Then
            isFio = parsed.ЯвляетсяФИО
            genderFlag = CInt(parsed.РодЧисло) <> 0
        End If

        'Имя контрагента для "передал" и для "получил от"
        Dim toName As String = System.Security.SecurityElement.Escape(CStr(IIf(isFio, ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Винительный, genderFlag), deal.Контрагент.Наименование)))
        ' If the counterparty name is recognised as a full personal name, it is declined to the
        ' accusative for "передал" and to the genitive for "получил от"; otherwise it is used as
        ' written. IIf evaluates both branches, so GetFIOToPadezh runs even when isFio is False.
        ' Both names are XML-escaped, but the other appended fields are not.
        Dim fromName As String = System.Security.SecurityElement.Escape(CStr(IIf(isFio, ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Родительный, genderFlag), deal.Контрагент.Наименование)))

        For Each execution As Исполнение In deal.Исполнение
            index += 1

            ' The separator is added only after the first fragment exists, so the text never
            ' starts with ", и".
            If Not String.IsNullOrEmpty(result.ToString()) AndAlso Not numbered Then
                result.Append(", и")
            End If

            If numbered Then
                result.Append("<br/>" & index.ToString() & ".")
            End If

            ' Money uses the execution's own amount, while the property branches below state the
            ' contract amount deal.Договор.Сумма as the price.
            If execution.Тип = "Денежные средства" Then
                If execution.Приходящие Then
                    result.Append(" получил от " & fromName)
                Else
                    result.Append(" передал " & toName)
                End If
                result.Append(" денежные средства в размере " & execution.Сумма & " рублей.")
            Else
                If execution.Приходящие Then
                    ' Real estate, vehicles and securities read "в собственность"; any other
                    ' non-money type uses plain "получил от" or "передал".
                    If execution.Тип = "Недвижимое имущество" Or execution.Тип = "Транспортные средства" Or execution.Тип = "Ценные бумаги" Then
                        result.Append(" получил в собственность от " & fromName)
                    Else
                        result.Append(" получил от " & fromName)
                    End If
                ElseIf execution.Тип = "Недвижимое имущество" Or execution.Тип = "Транспортные средства" Or execution.Тип = "Ценные бумаги" Then
                    result.Append(" передал в собственность " & toName)
                Else
                    result.Append(" передал " & toName)
                End If

                If execution.Тип = "Недвижимое имущество" Then
                    result.Append(" следующее недвижимое имущество: ")
                    ' Each optional detail is appended only when non-empty, so a missing kind of
                    ' property leaves the text directly after ": " starting with ", " and the next
                    ' field.
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Вид_имущества) Then
                        result.Append(execution.Дополнительные_поля.Вид_имущества)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Наименование) Then
                        result.Append(", " & execution.Дополнительные_поля.Наименование)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Площадь) Then
                        result.Append(", площадью " & execution.Дополнительные_поля.Площадь & " кв.м")
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Адрес) Then
                        result.Append(", расположенное по адресу: " & execution.Дополнительные_поля.Адрес)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Кадастровый_номер) Then
                        result.Append(", кадастровый номер: " & execution.Дополнительные_поля.Кадастровый_номер)
                    End If
                    result.Append(", по цене " & deal.Договор.Сумма & " рублей")
                ElseIf execution.Тип = "Транспортные средства" Then
                    result.Append(" следующее транспортное средство: ")
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Вид_имущества) Then
                        result.Append(execution.Дополнительные_поля.Вид_имущества)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Наименование) Then
                        result.Append(", " & execution.Дополнительные_поля.Наименование)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Год_выпуска) Then
                        result.Append(", " & execution.Дополнительные_поля.Год_выпуска & " г. в.")
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.VIN) Then
                        result.Append(", VIN " & execution.Дополнительные_поля.VIN)
                    End If
                    result.Append(", по цене " & deal.Договор.Сумма & " рублей")
                ElseIf execution.Тип = "Ценные бумаги" Then
                    result.Append(" следующие ценные бумаги: ")
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Вид_имущества) Then
                        result.Append(execution.Дополнительные_поля.Вид_имущества)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Эмитент) Then
                        result.Append(" " & execution.Дополнительные_поля.Эмитент)
                    End If
                    If Not String.IsNullOrEmpty(execution.Дополнительные_поля.Количество) Then
                        result.Append(", в количестве " & execution.Дополнительные_поля.Количество)
                    End If
                    result.Append(", по цене " & deal.Договор.Сумма & " рублей")
                ElseIf Not String.IsNullOrEmpty(execution.Дополнительные_поля.Краткое_наименование) Then
                    result.Append(" " & execution.Дополнительные_поля.Краткое_наименование)
                End If
            End If
        Next

        Return result.ToString()
    End Function

#End Region


#Region "UI - Recipient"

    Private Sub OnActionLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDeadlineMod.LinkClicked
        ActionBO.GetById(ActionId).Action(0).manproc_id = _procedureId

        ' The flag flips on each click. DeadlineCleared becomes True when the new value differs
        ' from the a_deadline_modified stored on CurrentAction, so a second click restores it to
        ' False.
        DeadlineModified = Not DeadlineModified

        DeadlineCleared = Not (CurrentAction.a_deadline_modified = DeadlineModified)

        Me.UpdateDeadlineDisplay()

        ValidateInputs()
    End Sub

#End Region


#Region "++++++ Triggers ++++++"
    ''' <summary>
    ''' Marks the deadline as changed when the text differs from the deadline computed for
    ''' CurrentAction; with no ManagerProcedure row the flag keeps its previous value.
    ''' </summary>
    Private Sub OnDeadlineTextChanged(sender As Object, e As EventArgs) Handles txtDeadline.TextChanged
        Dim deadlineDS As ManagerProcedureDS.ManagerProcedureDataTable = ProcedureCache.ManagerProcedure

        If deadlineDS.Count > 0 Then

            Dim separator As String = String.Empty
            ' The separator that GetActionDeadline returns through its ByRef argument is not used
            ' here.
            Dim deadline As Date = ParseDate(ViewMngProcActionBO.GetActionDeadline(CurrentAction, deadlineDS(0), separator), DateFormat.ddMMyyyy)
            Dim deadlineTextBoxValue As Date = ParseDate(txtDeadline.Text, DateFormat.ddMMyyyy)
            DeadlineCleared = Not Date.Equals(deadline, deadlineTextBoxValue)
        End If

        deadlineDS = Nothing

        ValidateInputs()
    End Sub

    Private Sub OnNoOpPlaceholder(sender As Object, e As EventArgs) Handles cbCopyFile.CheckedChanged
    End Sub

    Private Sub OnDoneDateChanged(sender As Object, e As EventArgs) Handles txtDate_Done.TextChanged
        ' Validation runs before chkDoneClone and IsDone are updated, so it sees their values from
        ' before this edit.
        ValidateInputs()

        Dim hasDoneDate = Not String.IsNullOrEmpty(txtDate_Done.Text)
        chkDoneClone.Checked = hasDoneDate

        ' IsDone follows whether a done date is present only until IsDoneUserSet becomes True;
        ' after that it keeps the user's choice.
        If Not IsDoneUserSet Then
            IsDone = hasDoneDate
        End If
    End Sub

    Private Sub OnNoOpPlaceholderTwo(sender As Object, e As EventArgs) Handles cbAddManagerSign.CheckedChanged
    End Sub


#End Region
End Class

End Namespace
