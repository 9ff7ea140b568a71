' Drives the personal-property section of a procedure. DoCommand filters commands and wraps them
' in a wait cursor. OpenDocument opens the document-generation dialog for a chosen form node and
' hooks analytics onto its Open button for two specific documents. OpenHtmlInExcel writes HTML to
' a temp file, converts it, opens the result and reports the action to analytics. A shared static
' field keeps the most recently created controller for global access.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
    ''' <summary>
    ''' DoCommand tests this value with StartsWith, so a command such as "FillFromOld" followed by
    ''' any suffix is also caught.
    ''' </summary>
    Public NotInheritable Class CommandConstants
        Public Const FillFromOldCommand As String = "FillFromOld"
    End Class


    Public Class PersonalItemController
        Inherits SectionController

        ''' <summary>
        ''' Both ids are compared as plain strings with documentId, so the caller must pass the same
        ''' braced, upper-case form for the analytics hooks to attach.
        ''' </summary>
        Private Const InventoryDocumentId As String = "{000001BD-0000-0000-0000-000000000000}" 'Опись
        Private Const EstimateDocumentId As String = "{000001E0-0000-0000-0000-000000000000}" 'Оценка

        Private ReadOnly Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(PersonalItemController))
        ''' <summary>
        ''' OptimizationLogger records start and end markers around the file write, conversion and
        ''' open steps in OpenHtmlInExcel.
        ''' </summary>
        Private ReadOnly OptimizationLogger As log4net.ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log

        ''' <summary>
        ''' Holds the last controller built, whether through Create or any direct constructor call.
        ''' </summary>
        Private Shared _instance As PersonalItemController = Nothing
        ''' <summary>
        ''' Вызов метода до создания экземпляра
        ''' </summary>
        ''' <param name="view"></param>
        ''' <remarks></remarks>
        Public Shared Sub Create(ByVal view As IView)
            ' The constructor also assigns the shared instance, so this assignment and the
            ' constructor's both store the same new object.
            _instance = New PersonalItemController(view)
        End Sub

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            PersonalItemControllerInstance = Me
        End Sub

        Public Shared Property PersonalItemControllerInstance() As PersonalItemController
            Get
                Return _instance
            End Get
            Set(ByVal value As PersonalItemController)
                _instance = value
            End Set
        End Property

        Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
            Return MyBase.EnabledCommand(command)
        End Function

#Region "IFormController"
        ''' <summary>
        ''' Runs only for enabled commands. The Finally restores the default cursor even on an early
        ''' Return or an exception, and exceptions are shown in an error box rather than rethrown.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If EnabledCommand(command) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

                Try
                    ' FillFromOld commands end here without reaching the base handler.
                    If command.StartsWith(CommandConstants.FillFromOldCommand) Then
                        'Возможность заполнять новую опись на основе ранее введенной
                        Return
                    End If

                    MyBase.DoCommand(command)

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Public Overrides Sub DoCommand(ByVal command As String, ByVal parameter As Object)
            If EnabledCommand(command) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

                Try
                    Dim commandName As String = command

                    ' "LClick" is handled locally. Every other command goes to the single-argument
                    ' base DoCommand, which does not receive the parameter.
                    Select Case commandName
                        Case "LClick"

                            Dim cell As Xceed.Grid.DataCell = parameter


                        Case Else
                            MyBase.DoCommand(command)
                    End Select

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub
#End Region

        Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                ' Returns an empty array, so the section offers no popup actions.
                Return New GALRIRIX.Common.UI.Base.Action() {}
            End Get
        End Property

        Private ReadOnly Property CurrentState() As ContentState
            Get
                Return GARTAROState.ContentView.ContentViewState
            End Get
        End Property

        ''' <summary>
        '''  Открывает форму согласно выбранному пользователем узлу в дереве форм.
        ''' </summary>
        ''' <param name="documentId">Guid узла в дереве форм</param>
        ''' <remarks></remarks>
        Public Sub OpenDocument(ByVal documentId As String)
            ' Starts as Nothing so the Finally can tell whether the dialog was ever created before
            ' removing handlers.
            Dim form As DocumentGenerationForm = Nothing
            Try
                ' Takes the first action linked to this document in the current procedure. A
                ' documentId that is not a GUID, or one with no matching rows, throws and is
                ' reported as a missing template.
                Dim actionId = GALRIRIX.GARTARO.Data.BO.ActionDocumentBO.GetByDocumentAndProcedure(GARTAROState.ProcedureID, New Guid(documentId)).ActionDocument(0).action_id
                Dim groupValue = GALRIRIX.GARTARO.Data.BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(New Guid(documentId), actionId).DocumentGroupValues(0)

                Dim manProcId = GARTAROState.ManProcId
                Dim groupActionId = groupValue.action_id
                Dim groupDocumentId = groupValue.document_id

                form = New DocumentGenerationForm(manProcId, groupActionId, groupDocumentId, View, True)

                'Добавили перехват нажатия кнопки открытия.
                If (documentId = InventoryDocumentId) Then
                    ' Only the inventory and estimate documents get an extra click handler, each
                    ' sending its own analytics event.
                    AddHandler form.btnOpen.Click, AddressOf OnInventoryOpenClick
                End If
                If (documentId = EstimateDocumentId) Then
                    AddHandler form.btnOpen.Click, AddressOf OnEstimateOpenClick
                End If

                ' ShowDialog is modal, so the handlers stay attached for the dialog's whole
                ' lifetime and the Finally removes them only after it closes. Removing a handler
                ' that was never added has no effect.
                form.ShowDialog(View)

            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            Finally
                'Удалили перехват нажатия кнопки открытия.
                If form IsNot Nothing Then
                    RemoveHandler form.btnOpen.Click, AddressOf OnInventoryOpenClick
                    RemoveHandler form.btnOpen.Click, AddressOf OnEstimateOpenClick
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Сохраняет HTML во временный файл, конвертирует его в Excel и открывает.
        ''' </summary>
        ''' <param name="html"></param>
        ''' <remarks></remarks>
        Public Sub OpenHtmlInExcel(ByVal html As String)

            ' GetTempFileName creates an empty .tmp file, which is then overwritten because append
            ' is False; it is deleted once the conversion has finished.
            Dim tempFile As String = IO.Path.GetTempFileName()
            ' Stays Nothing if the conversion throws, which still lets the Finally delete the temp
            ' file.
            Dim excelFile As String = Nothing
            Try
                OptimizationLogger.InfoFormat("Начали запись файла {0}", tempFile)
                ' Text.Encoding.UTF8 writes a byte-order mark, and append=False overwrites the
                ' empty file that GetTempFileName created.
                Using sw As New IO.StreamWriter(tempFile, False, Text.Encoding.UTF8, 65536)
                    sw.Write(html)
                End Using
                OptimizationLogger.InfoFormat("Завершили запись файла {0}", tempFile)

                OptimizationLogger.InfoFormat("Начали конвертицию файла в Excel {0}", tempFile)
                excelFile = GALRIRIX.GARTARO.Reports.BO.ComBO.HtmlToExcel(tempFile, 56)
                OptimizationLogger.InfoFormat("Завершили конвертицию файла в Excel {0}", tempFile)
            Finally
                ' The temp file is kept only when the converter returned that same path, compared
                ' case-insensitively. Only IOExceptions from the delete are caught and logged.
                If Not String.Equals(excelFile, tempFile, StringComparison.OrdinalIgnoreCase) Then
                    Try
                        IO.File.Delete(tempFile)
                    Catch ex As IO.IOException
                        Logger.Warn("Не удалось удалить временный файл " & tempFile, ex)
                    End Try
                End If
            End Try

            OptimizationLogger.InfoFormat("Начали открытие файла в Excel {0}", excelFile)
            ' The converted file path is passed to explorer.exe, which opens it with its
            ' associated application.
            Process.Start(New ProcessStartInfo("explorer.exe", excelFile))
            OptimizationLogger.InfoFormat("Завершили открытие файла в Excel {0}", excelFile)

            SendOpenInExcelAnalytics()
        End Sub

        ''' <summary>
        ''' The procedure id is mapped to its enum type and then to that type's short display name,
        ''' which is used as the analytics label.
        ''' </summary>
        Function GetProcedureShortName(ByVal procedureId As Guid) As String
            Dim shortName As String
            'пиривод к Enum для того чтобы удобней работать
            Dim procedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(procedureId)
            'приведение  к строке с коротким названием
            shortName = DBCommon.GetShortCurrentProcedureName(procedureType)
            Return shortName
        End Function

        Function IsSpecialProcedure() As Boolean
            ' Reads the current procedure's first row and returns True when the procedure itself
            ' or its parent is the Observation type.
            Dim manProcDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            'проверяем является ли наша процедура процедурой "наблюдение"
            If manProcDs.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) OrElse manProcDs.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) Then
                Return True
            Else
                Return False
            End If

        End Function

#Region "Google Analytics"

        Private Sub OnInventoryOpenClick(ByVal sender As Object, ByVal e As EventArgs)
            'Аналитика, отправляем в GA данные о нажатии кнопки "Опись имущества"
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Опись имущества гражданина", GetProcedureShortName(GARTAROState.ProcedureID))
        End Sub

        Private Sub OnEstimateOpenClick(ByVal sender As Object, ByVal e As EventArgs)
            ' Unlike the inventory event, this one sends the fixed label "РИ" instead of looking
            ' up the current procedure's short name.
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Решение об оценке имущества гражданина", "РИ")
        End Sub

        Private Sub SendOpenInExcelAnalytics()
            'Аналитика, отправляем в GA данные об открытии списка в Excel
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Открыть список в Excel", GetProcedureShortName(GARTAROState.ProcedureID))
        End Sub

#End Region

    End Class

    Public Class ContentState
        Inherits AdapterDataView

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        ''' <summary>The procedure's inventory record (a new blank one while it has none).</summary>
        Public Overrides ReadOnly Property Adapter As GALRIRIX.GARTARO.Model.Base.BaseAdapter
            Get
                ' Each read of Adapter builds a new PersonalItemAdapter for the current ManProcId
                ' with Guid.Empty, so callers get a fresh object every time.
                Return New GALRIRIX.GARTARO.Model.PersonalItem.PersonalItemAdapter(GARTAROState.ManProcId, Guid.Empty)
            End Get
        End Property
    End Class
End Namespace
