' Each public entry point loads the manager, procedure and debtor rows by id, takes the first row
' of each result, and passes them to StartMessage. StartMessage picks the module's actionCntrl by
' the debtor's INN and empties its ParamsVault. The entry point then adds its own parameters to
' the vault, always ending with MessageType, and calls OpenFormOrSendActToBrowserForm with the
' same message-type string as the action name. Every message goes through the one module-level
' controller, so its parameters must be added after StartMessage and before the form is opened.
Imports System.Text.RegularExpressions
Imports GALRIRIX.EfirLib
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop
    ''' <summary>
    ''' The EFRSB messages that the main program posts besides those of Efir.vb: the same steps
    ''' (controller by the debtor's INN, login, case, debtor data, message type) for each kind, and
    ''' the forms of the calls that pass the owner window and the task's value.
    ''' </summary>
    Partial Public Module Efir

        ''' <summary>
        ''' Opens the manager's account on EFRSB; without a debtor the legal-person configuration
        ''' is used.
        ''' </summary>
        Public Sub EfirAuth(ByVal ManagerId As System.Guid)
            ' Manager(0) indexes the typed table, so an id with no row throws instead of returning
            ' Nothing.
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            ' This replaces the module's controller, so it ignores any debtor. The next message
            ' call selects a controller again through StartMessage.
            actionCntrl = New ActionController("ActionConfig.xml")
            SetAuthData(curManager)
            OpenFormOrSendActToBrowserForm("Вход на сайт ЕФРСБ от имени пользователя")
        End Sub

        ''' <summary>
        ''' owner and vel are accepted but not used. With them dropped, the call resolves to the
        ''' four-argument AssemblyMessage overload.
        ''' </summary>
        Public Sub AssemblyMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            AssemblyMessage(curAssembly, ManagerId, ProcedureID, DebtorId)
        End Sub

        ''' <summary>
        ''' This follows the same pattern as the AssemblyMessage overload. Only the assembly and the
        ''' three ids reach AssemlbyResultMessage.
        ''' </summary>
        Public Sub AssemlbyResultMessage(ByVal curAssembly As AssemblyAdapter, ByVal managerId As System.Guid, ByVal procedureID As Guid, ByVal debtorId As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            AssemlbyResultMessage(curAssembly, managerId, procedureID, debtorId)
        End Sub

        ''' <summary>
        ''' This forwards to the three-id overload of PostEfirMessage. owner and vel are not used.
        ''' </summary>
        Sub PostEfirMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            PostEfirMessage(ManagerId, ProcedureID, DebtorId)
        End Sub

        ''' <summary>
        ''' The claim and contact ids are passed on. The window and vel are not.
        ''' </summary>
        Sub PostDemandMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal ClaimID As Guid, ByVal ContactID As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            PostDemandMessage(ManagerId, ProcedureID, DebtorId, ClaimID, ContactID)
        End Sub

        ''' <summary>
        ''' A Nothing jsonBidding becomes an empty string, so the inner overload never receives
        ''' Nothing.
        ''' </summary>
        Sub PostTradeMessage(ByVal ManagerId As System.Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal jsonBidding As String)
            PostTradeMessage(ManagerId, ProcedureID, DebtorId, If(jsonBidding, String.Empty))
        End Sub

#Region " Собрания: комитет, работники, участники строительства "

        ''' <summary>
        ''' vel and owner are not used. The title string is both the vault's MessageType and the
        ''' name of the action that is opened.
        ''' </summary>
        Public Sub CommAssemblyMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            PostAssemblyOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о заседании комитета кредиторов")
        End Sub

        ''' <summary>
        ''' This is the same as CommAssemblyMessage but has no vel parameter. Only the message type
        ''' differs.
        ''' </summary>
        Public Sub WorkerAssemblyMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostAssemblyOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о собрании работников, бывших работников должника")
        End Sub

        Public Sub BuilderAssemblyMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal vel As String)
            PostAssemblyOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о собрании участников строительства")
        End Sub

        ''' <summary>
        ''' The result counterpart goes through PostAssemblyResultOfKind, which fills in the result
        ''' text rather than the meeting's details.
        ''' </summary>
        Public Sub CommAssemblyResultMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostAssemblyResultOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о результатах заседания комитета кредиторов")
        End Sub

        Public Sub WorkerAssemblyResultMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostAssemblyResultOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о результатах собрания работников, бывших работников должника")
        End Sub

        Public Sub BuilderAssemblyResultMessage(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostAssemblyResultOfKind(curAssembly, ManagerId, ProcedureID, DebtorId, "Сообщение о результатах собрания участников строительства")
        End Sub

        ''' <summary>
        ''' The meeting's date, time, place and agenda, as AssemblyMessage fills them, under the
        ''' given message type.
        ''' </summary>
        Private Sub PostAssemblyOfKind(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal messageType As String)
            ' The rows are loaded before StartMessage because both StartMessage and
            ' GetMessageAgenda need them.
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            StartMessage(curManager, procRow, curDeptor)
            ' Only the date part is stored here. The time goes in separately as a short time
            ' string in the current culture.
            actionCntrl.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date)
            actionCntrl.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString)
            ' The pattern removes every six-digit group followed by a comma and optional
            ' whitespace. For example, "101000, г. Москва, ул. Ленина, 1" becomes "г. Москва, ул.
            ' Ленина, 1".
            actionCntrl.ParamsVault.AddData("MeetingPlace", Regex.Replace(curAssembly.АдресСобрания.полныйАдрес, "\d{6}\,\s?", ""))
            ' The agenda text is built by the assembly from the same three rows that StartMessage
            ' used.
            actionCntrl.ParamsVault.AddData("Annotation", curAssembly.GetMessageAgenda(procRow, curManager, curDeptor))
            actionCntrl.ParamsVault.AddData("MessageType", messageType)
            OpenFormOrSendActToBrowserForm(messageType)
        End Sub

        Private Sub PostAssemblyResultOfKind(ByVal curAssembly As AssemblyAdapter, ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal messageType As String)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            ' The result text is built before StartMessage. It comes only from the assembly and
            ' the loaded rows, and does not depend on the vault.
            Dim message As String = curAssembly.GetMessageCredClaimResult(procRow, curManager, curDeptor)
            StartMessage(curManager, procRow, curDeptor)
            ' The result text uses the key MessageTextMResult. The Fedresurs message uses
            ' MessageText instead.
            actionCntrl.ParamsVault.AddData("MessageTextMResult", message)
            actionCntrl.ParamsVault.AddData("MessageType", messageType)
            OpenFormOrSendActToBrowserForm(messageType)
        End Sub

#End Region

#Region " Сообщения по типу "

        ''' <summary>
        ''' Each wrapper in this region differs from the others only in the message-type string it
        ''' passes to PostTypedMessage. The owner window is not used.
        ''' </summary>
        Public Sub EfirProcedureExtensionMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о продлении срока процедуры")
        End Sub

        Public Sub EfirStatementAUMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о заявлении арбитражного управляющего")
        End Sub

        Public Sub EfirAppraiserReportMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение об оценке имущества")
        End Sub

        Public Sub EfirDeliberateBankruptcyMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о признаках преднамеренного или фиктивного банкротства")
        End Sub

        Public Sub EfirFailureToApplyRulesOnExemptionMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о неприменении правил об освобождении от исполнения обязательств")
        End Sub

        Public Sub EfirDeclarationPersonSusidiaryMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о заявлении о привлечении к субсидиарной ответственности")
        End Sub

        Public Sub DoEfirActPersonSubsidiaryMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о судебном акте о привлечении к субсидиарной ответственности")
        End Sub

        Public Sub SatisfactionApplications(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о намерении погасить требования к должнику")
        End Sub

        Public Sub DoEfirCreditorChoiceRightSubsidiaryMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о праве кредиторов выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности")
        End Sub

        Public Sub DoEfirPropertyInventoryResultMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о результатах инвентаризации имущества должника")
        End Sub

        ''' <summary>
        ''' All flags False: the plain completion; invalidity: completion with invalidity of the
        ''' transactions; release or removal: the manager's release or removal.
        ''' </summary>
        Public Sub DoEfirCompletionOfProceduresMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window, ByVal invalidity As Boolean, ByVal release As Boolean, ByVal removal As Boolean)
            ' The plain completion is the default. The flags are checked in order, so invalidity
            ' wins over release and release wins over removal: release and removal both True gives
            ' the release message.
            Dim messageType As String = "Сообщение о завершении процедуры"
            If invalidity Then
                messageType = "Сообщение о завершении процедуры и признании сделок недействительными"
            ElseIf release Then
                messageType = "Сообщение об освобождении арбитражного управляющего"
            ElseIf removal Then
                messageType = "Сообщение об отстранении арбитражного управляющего"
            End If
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, messageType)
        End Sub

        Public Sub NoticeOfCollectionFromArbitrationManager(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о взыскании с арбитражного управляющего убытков")
        End Sub

        Public Sub ServiceIllegalArbitrationManagerActions(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal owner As IWin32Window)
            PostTypedMessage(ManagerId, ProcedureID, DebtorId, "Сообщение о признании действий арбитражного управляющего незаконными")
        End Sub

        ''' <summary>
        ''' A message of a type the program has no own screen for: the EFRSB form of that type
        ''' with the decision type, when one is given.
        ''' </summary>
        Public Sub DoEfirUnimplementedMessage(ByVal owner As IWin32Window, ByVal manProcId As Guid, ByVal messageType As String, ByVal decisionType As String)
            ' The procedure is looked up by its manProcId. The manager and debtor ids are then
            ' read from that row rather than passed in.
            Dim procRow = BO.ManagerProcedureBO.GetByManProcId(manProcId, Nothing).ManagerProcedure(0)
            Dim curManager = BO.ManagerBO.GetById(procRow.manager_id, Nothing).Manager(0)
            Dim curDeptor = BO.DeptorBO.GetById(procRow.deptor_id, Nothing).Deptor(0)
            StartMessage(curManager, procRow, curDeptor)
            ' DecisionType is added after StartMessage, because StartMessage clears the vault.
            actionCntrl.ParamsVault.AddData("DecisionType", decisionType)
            actionCntrl.ParamsVault.AddData("MessageType", messageType)
            OpenFormOrSendActToBrowserForm(messageType)
        End Sub

        ''' <summary>
        ''' Posts the text prepared for the Fedresurs register under the manager's login.
        ''' </summary>
        Public Sub PostFedresursMessage(ByVal manProcId As Guid, ByVal messageText As String, ByVal owner As IWin32Window)
            ' Rows are resolved the same way as in DoEfirUnimplementedMessage: the procedure
            ' first, then its manager and debtor.
            Dim procRow = BO.ManagerProcedureBO.GetByManProcId(manProcId, Nothing).ManagerProcedure(0)
            Dim curManager = BO.ManagerBO.GetById(procRow.manager_id, Nothing).Manager(0)
            Dim curDeptor = BO.DeptorBO.GetById(procRow.deptor_id, Nothing).Deptor(0)
            StartMessage(curManager, procRow, curDeptor)
            actionCntrl.ParamsVault.AddData("MessageText", messageText)
            actionCntrl.ParamsVault.AddData("MessageType", "Сообщение на Федресурсе")
            ' The same literal serves as the MessageType value and as the action name.
            OpenFormOrSendActToBrowserForm("Сообщение на Федресурсе")
        End Sub

        Private Sub PostTypedMessage(ByVal ManagerId As Guid, ByVal ProcedureID As Guid, ByVal DebtorId As Guid, ByVal messageType As String)
            Dim curManager = BO.ManagerBO.GetById(ManagerId, Nothing).Manager(0)
            Dim procRow = BO.ManagerProcedureBO.GetById(ManagerId, ProcedureID, DebtorId, Nothing).ManagerProcedure(0)
            Dim curDeptor = BO.DeptorBO.GetById(DebtorId, Nothing).Deptor(0)
            ' StartMessage must come first: it clears the vault, and a MessageType added earlier
            ' would be lost.
            StartMessage(curManager, procRow, curDeptor)
            actionCntrl.ParamsVault.AddData("MessageType", messageType)
            OpenFormOrSendActToBrowserForm(messageType)
        End Sub

        ''' <summary>
        ''' The steps every message begins with: the controller of the debtor's kind, an empty
        ''' vault, the login, the case and the debtor's data.
        ''' </summary>
        Private Sub StartMessage(ByVal curManager As Data.ManagerDS.ManagerRow, ByVal procRow As Data.ManagerProcedureDS.ManagerProcedureRow, ByVal curDeptor As Data.DeptorDS.DeptorRow)
            ' The controller is chosen first because the vault being cleared and filled belongs to
            ' it. Calling ClearVault before this would empty the previous controller.
            InitializeActionController(curDeptor.inn)
            actionCntrl.ParamsVault.ClearVault()
            SetAuthData(curManager)
            ' The case data comes from the procedure row and the INN from the debtor row.
            ' AddDeptorDataToEfirLib then looks the debtor up again by its id.
            SetCaseAndInnData(curDeptor, procRow)
            AddDeptorDataToEfirLib(curDeptor.deptor_id)
        End Sub

#End Region

        ''' <summary>
        ''' The opening of a message: the court's act that started the procedure, the debtor and the
        ''' manager. For example: "Решением ... по делу № А40-1/2024 от 01.02.2024 в отношении ООО
        ''' «Ромашка» (ИНН 7701234567) введена процедура «Конкурсное производство»".
        ''' </summary>
        Public Function CreateFoundation(ByVal manager As Data.ManagerDS.ManagerRow, ByVal procedure As Data.ManagerProcedureDS.ManagerProcedureRow, ByVal deptor As Data.DeptorDS.DeptorRow, ByVal is_physical As Boolean, ByVal procedure_type As Data.DBCommon.ManagerProcedureType) As String
            ' A physical person is named by first, middle and last name. Otherwise the
            ' organisation's name field is used.
            Dim deptorName As String = If(is_physical, StringUtils.FullName(deptor.first_name, deptor.middle_name, deptor.last_name), deptor.name)
            Dim managerName As String = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname)
            ' Placeholders 0 to 7 map in order to the case number, the dotted start date, the
            ' debtor's name and INN, the procedure's readable name, the manager's name and INN,
            ' and the organisation the manager is a member of.
            Return String.Format("Решением арбитражного суда по делу № {0} от {1} в отношении {2} (ИНН {3}) введена процедура «{4}», арбитражным управляющим утвержден(а) {5} (ИНН {6}), член {7}.",
                                 procedure.verdict_id, Util.GetDate(procedure.procedure_start, Util.DateFormat.Dotted), deptorName, deptor.inn,
                                 procedure.p_readablename, managerName, manager.inn, manager.memberof)
        End Function

    End Module
End Namespace
