' Hosts a browser control that shows the manager task list page and exposes this control to the
' page's script as its external object. Script calls back here to fetch tasks and procedures,
' write to the log, open or close panels and open message links. Every callback reaches the main
' form through the shared controller state, so the controller singleton must already be a
' MainMenuController when script runs. OpenTaskProps is the main path: it reads the task JSON and
' procedure id, can build a message text for the task's subtype, and hands both to the main form.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports System.Runtime.InteropServices
Imports log4net
Namespace CreditorClaims
''' <summary>
''' The browser control only accepts a COM-visible object for ObjectForScripting, so without this
''' attribute the constructor's assignment would fail and the page could not call back.
''' </summary>
<ComVisible(True)>
Public Class ManagerTaskListPanel
    Implements IManagerTaskListExternal
    Private ReadOnly m_log As ILog = LogManager.GetLogger(GetType(ManagerTaskListPanel))

    Private Sub UcMsgPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub


    ''' <summary>
    ''' Loads the task list page into the current browser; this is also needed again after
    ''' CloseTaskListPanel, because the replacement browser it creates starts with no page.
    ''' </summary>
    Public Sub NavigateToTaskList()
        wbTasksList.Navigate(GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.ManagerTaskListHtmlPath)
    End Sub

    ''' <summary>
    ''' Registers this instance as the script's external object, then turns off drag-and-drop
    ''' navigation and the browser's own context menu while keeping script errors visible.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        wbTasksList.ObjectForScripting = Me
        wbTasksList.AllowWebBrowserDrop = False
        wbTasksList.ScriptErrorsSuppressed = False
        wbTasksList.IsWebBrowserContextMenuEnabled = False
    End Sub

    ''' <summary>
    ''' Gets current GARTARO state
    ''' </summary>
    Protected ReadOnly Property GARTAROState As GartaroState
        Get
            ' Throws InvalidCastException if the shared controller instance is not a
            ' MainMenuController.
            Return DirectCast(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property


    ''' <summary>
    ''' The "{0}" pattern keeps any braces in text coming from script from being read as format
    ''' placeholders; LogDebug below does the same.
    ''' </summary>
    Public Sub LogError(ByVal message As String) Implements IManagerTaskListExternal.LogError
        m_log.ErrorFormat("{0}", message)
    End Sub

    Public Sub LogDebug(ByVal message As String) Implements IManagerTaskListExternal.LogDebug
        m_log.DebugFormat("{0}", message)
    End Sub

    Public Function GetManagerTasks() As String Implements IManagerTaskListExternal.GetManagerTasks
        Return GARTAROState.MainForm.ManagerTaskController.GetManagerTasks
    End Function

    Public Function GetProceduresList() As String Implements IManagerTaskListExternal.GetProceduresList
        Return GARTAROState.MainForm.ManagerTaskController.GetProceduresList()
    End Function

    ''' <summary>
    ''' Stores -1 in the settings index before the main form switches back to its content panel.
    ''' </summary>
    Public Sub CloseTaskPropsPanel() Implements IManagerTaskListExternal.CloseTaskPropsPanel
        Settings.Instance.AManagerTaskPropsIndex = -1
        GARTAROState.MainForm.ShowContentPanel()
    End Sub

    ''' <summary>
    ''' Returns True once the properties panel has been asked to open, or False after logging and
    ''' alerting when any step fails, for example a procedureId that is not a GUID, invalid JSON, or
    ''' JSON without a ЗадачаID key.
    ''' </summary>
    Public Function OpenTaskProps(ByVal actions As String, ByVal procedureId As String, ByVal generateMessage As Boolean) As Boolean Implements IManagerTaskListExternal.OpenTaskProps
        Dim result As Boolean
        Try
            Dim procId As Guid = New Guid(procedureId)

            Dim s As New System.Web.Script.Serialization.JavaScriptSerializer()

            ' A JSON object comes back as a dictionary, so the next line looks up ЗадачаID by key
            ' through late binding.
            Dim obj As Object = s.DeserializeObject(actions)

            Dim task As GARTARO.Robot.IЗадача = GARTAROState.MainForm.ManagerTaskController.GetManagerTask(obj("ЗадачаID"))

            Dim message As String = String.Empty


            ' When no message is asked for, the panel opens with an empty message.
            If Boolean.Parse(CStr(generateMessage)) Then
                ' Each lookup takes row 0, so the procedure, its manager and its debtor must all
                ' exist or an exception reaches the outer handler.
                Dim procedure As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure(0)
                Dim manager As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetById(procedure.manager_id).Manager(0)
                Dim deptor As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(procedure.deptor_id).Deptor(0)

                Try
                    ' Dispatches on the task's secondary type name; a name with no matching case
                    ' leaves the message empty.
                    Select Case task.Тип.Второстепенный.ToString
                        Case "О_введении_процедуры"
                            message = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetProcedureMessageForEfir(procedure)
                        Case "О_получении_требования_кредитора"
                            message = ""
                        Case "О_собрании_кредиторов"
                            Dim is_physical As Boolean = GALRIRIX.GARTARO.Data.BO.DeptorBO.IsPhysical(deptor)
                            ' A debtor for which IsBuilder is true uses the SRO assembly type, and
                            ' any other debtor uses KREDIT; the current assembly's date and type
                            ' then configure the adapter.
                            Dim currentAssembly As GALRIRIX.GARTARO.Data.AssemblyDS.AssemblyRow = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetCurrentAssembly(New Guid(procedureId), IIf(GALRIRIX.GARTARO.Data.BO.DeptorBO.IsBuilder(procedure.deptor_id), GALRIRIX.GARTARO.Data.BO.AssemblyType.SRO, GALRIRIX.GARTARO.Data.BO.AssemblyType.KREDIT))
                            Dim adapter As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter = New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(New Guid(procedureId), currentAssembly.assembly_date, currentAssembly.type)

                            ' Only a physical-person debtor whose assembly is held in absentee
                            ' form gets the absentee agenda text.
                            If is_physical AndAlso adapter.IsAbsentee Then
                                message = adapter.GetMessageAgendaForAbsent(procedure, manager, deptor)
                            Else
                                message = adapter.GetMessageAgenda(procedure, manager, deptor)
                            End If
                        Case "О_результатах_собрания_кредиторов"
                            Dim assembly As GALRIRIX.GARTARO.Data.AssemblyDS.AssemblyRow = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetCurrentAssembly(New Guid(procedureId), IIf(GALRIRIX.GARTARO.Data.BO.DeptorBO.IsBuilder(procedure.deptor_id), GALRIRIX.GARTARO.Data.BO.AssemblyType.SRO, GALRIRIX.GARTARO.Data.BO.AssemblyType.KREDIT))
                            message = New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(New Guid(procedureId), assembly.assembly_date, assembly.type).GetMessageCredClaimResult(procedure, manager, deptor)
                        Case "Об_инвентаризации"
                            message = ""
                        Case "Об_оценке"
                            ' Builds the standard foundation text, a blank line, then a fixed
                            ' notice that names the debtor.
                            Dim sb As New Text.StringBuilder()
                            Dim is_physical As Boolean = GALRIRIX.GARTARO.Data.BO.DeptorBO.IsPhysical(deptor)
                            Dim procedure_type As GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType = GALRIRIX.GARTARO.Data.DBCommon.GetProcedureType(procedure.procedure_id)
                            Dim foundation As String = GALRIRIX.GARTARO.Interop.Efir.CreateFoundation(manager, procedure, deptor, is_physical, procedure_type)
                            sb.Append(foundation)
                            sb.Append(vbCrLf).Append(vbCrLf)
                            sb.AppendFormat("Настоящим сообщаю о проведении оценки имущества {0}. Отчет об оценке имущества должника содержится в прикрепленном файле.", deptor.name)
                            message = sb.ToString()
                        Case "О_признаках_фиктивного_предумышленного_банкротства"
                            Dim sb As New Text.StringBuilder()
                            Dim is_physical As Boolean = GALRIRIX.GARTARO.Data.BO.DeptorBO.IsPhysical(deptor)
                            Dim procedure_type As GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType = GALRIRIX.GARTARO.Data.DBCommon.GetProcedureType(procedure.procedure_id)
                            Dim foundation As String = GALRIRIX.GARTARO.Interop.Efir.CreateFoundation(manager, procedure, deptor, is_physical, procedure_type)
                            sb.Append(foundation)
                            sb.Append(vbCrLf).Append(vbCrLf)
                            ' The debtor's full name is converted to the Р case; the gender flag
                            ' passed is the inverse of the stored sex value.
                            Dim debtor_name As String = ExclusionWordsName.GetFIOToPadezh(StringUtils.FullName(deptor.first_name, deptor.middle_name, deptor.last_name), Padezh.Р, Not CBool(deptor.sex))
                            sb.AppendFormat("Настоящим сообщаю, что на основании проведенной проверки наличия признаков фиктивного и преднамеренного банкротства должника – {0} были сделаны следующие выводы:", debtor_name)
                            sb.Append(vbCrLf).AppendFormat("- об отсутствии признаков преднамеренного банкротства {0};", debtor_name)
                            ' With neither a declarant id nor a declarant name, the text states
                            ' that no signs of fictitious bankruptcy were found; if either one is
                            ' present, it states that there are no grounds for that check.
                            If procedure.Isdeclarant_idNull AndAlso procedure.Isdeclarant_nameNull Then
                                sb.Append(vbCrLf).AppendFormat("- об отсутствии признаков фиктивного банкротства  {0}.", debtor_name)
                            Else
                                sb.Append(vbCrLf).AppendFormat("- основания для проведения проверки признаков фиктивного банкротства {0} отсутствуют.", debtor_name)
                            End If
                            message = sb.ToString()
                    End Select
                Catch ex As Exception
                    ' Errors while building the message are swallowed, so the panel still opens,
                    ' with a null message replaced by an empty string.
                    If String.IsNullOrEmpty(message) Then message = ""
                End Try
            End If
            GARTAROState.MainForm.ShowManagerTaskProps(actions, message, procId)
            result = True
        Catch ex As Exception
            m_log.Error("Ошибка при открытии окна с информацией по задаче " & ex.Message)
            Alert.Error("Ошибка открытия окна с информацией по задач", ex)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Hides the panel, records that it is hidden, and swaps the browser for a fresh one at the
    ''' same bounds, dock, anchor and child index.
    ''' </summary>
    Public Sub CloseTaskListPanel() Implements IManagerTaskListExternal.CloseTaskListPanel
        Try
            GARTAROState.MainForm.HideManagerTaskPanel()

            Settings.Instance.AShowManagerTaskPanel = False
            Dim oldBrowser As WebBrowser = wbTasksList
            wbTasksList = New WebBrowser()
            wbTasksList.Dock = oldBrowser.Dock
            wbTasksList.Anchor = oldBrowser.Anchor
            wbTasksList.Bounds = oldBrowser.Bounds
            Dim host As Control = oldBrowser.Parent
            host.Controls.Add(wbTasksList)
            ' Keeping the old child index keeps the replacement in the same z-order as the browser
            ' it replaces.
            host.Controls.SetChildIndex(wbTasksList, host.Controls.GetChildIndex(oldBrowser))
            ' The old browser is still running the calling script, so it is released afterwards.
            Me.BeginInvoke(New Action(Of WebBrowser)(AddressOf ReleaseBrowser), oldBrowser)
            ' The new browser needs the same external object and settings before it is navigated
            ' again.
            wbTasksList.ObjectForScripting = Me
            wbTasksList.AllowWebBrowserDrop = False
            wbTasksList.ScriptErrorsSuppressed = False
            wbTasksList.IsWebBrowserContextMenuEnabled = False
        Catch ex As Exception
            m_log.ErrorFormat("Ошибка при закрытии списка задач: {0}", ex)
            Alert.Error("Ошибка при закрытии окна", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs through BeginInvoke after the script call that started the close has returned,
    ''' detaching the browser from its parent and then disposing it.
    ''' </summary>
    Private Sub ReleaseBrowser(ByVal browser As WebBrowser)
        If browser.Parent IsNot Nothing Then browser.Parent.Controls.Remove(browser)
        browser.Dispose()
    End Sub

    Public Sub ShowFullTaskListPanel() Implements IManagerTaskListExternal.ShowFullTaskListPanel
        GARTAROState.MainForm.ShowManagerTaskPanel()
    End Sub

    ''' <summary>
    ''' Joins the FedresursLink setting with the message id, so a base B and id 42 give
    ''' B/MessageWindow.aspx?ID=42, and opens that URL with the system's default handler.
    ''' </summary>
    Public Sub OpenFedresursMessageLink(ByVal messageId As String) Implements IManagerTaskListExternal.OpenFedresursMessageLink
        Process.Start(String.Format("{0}/MessageWindow.aspx?ID={1}", Settings.Instance.FedresursLink, messageId))
    End Sub

End Class
End Namespace
