' Base for sections that show their content in an embedded web browser and expose themselves to
' page script. The constructor makes the instance the browser's ObjectForScripting, so page script
' can call the public logging, alert, token, email and version methods. Subclasses supply the
' logger, the view name, the content and the save handling. LoadData runs InitView and then
' LoadView, which shows the browser and navigates it to the index page only when the debtor,
' procedure and managed-procedure ids are all set. RefreshView re-enables navigation before it
' reloads.
Imports System.Resources
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.Utils
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.UIBase
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.SyncData.Common

Namespace CreditorClaims
''' <summary>
''' Начальный класс описывающий поведение любого представления на форме
''' </summary>
Partial Public MustInherit Class BrowserContentView
    Inherits ArbitratorMenu

    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IView, ILog, IAlert, IBridge

    ''' <summary>
    ''' Shared by all instances; it brackets each section and interface load with start and end
    ''' entries, so load times can be compared.
    ''' </summary>
    Private Shared _optimizationLog As log4net.ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        _browser.ObjectForScripting = Me
        ' Script errors are left unsuppressed, so the browser reports them instead of hiding them.
        _browser.ScriptErrorsSuppressed = False

        HidePanel()
    End Sub

    'Отключение контекстного меню в окне броузера
    Private Sub Document_ContextMenuShowing(sender As Object, e As HtmlElementEventArgs)
        ' Finds the element under the cursor. The default menu is allowed only over INPUT or
        ' TEXTAREA elements, compared case-insensitively, so text fields keep copy and paste.
        ' Everywhere else, setting ReturnValue to False blocks the menu.
        Dim element As HtmlElement = CType(sender, HtmlDocument).GetElementFromPoint(e.ClientMousePosition)
        If element Is Nothing = False Then
            If element.TagName.ToUpper().Equals("INPUT") OrElse element.TagName.ToUpper().Equals("TEXTAREA") Then
                e.ReturnValue = True
                Return
            End If
        End If
        e.ReturnValue = False
    End Sub

    Protected Sub SubscribeContextMenu()
        If _browser.Document IsNot Nothing Then
            ' Removing the handler before adding it keeps a single subscription even when this is
            ' called after every navigation. Nothing happens while the document is not yet loaded.
            RemoveHandler _browser.Document.ContextMenuShowing, AddressOf Document_ContextMenuShowing
            AddHandler _browser.Document.ContextMenuShowing, AddressOf Document_ContextMenuShowing
        End If
    End Sub

    ''' <summary>
    ''' Обработка удаления на форме броузера
    ''' </summary>
    Private Sub Browser_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        ' Backspace disables navigation so it cannot act as a browser Back key and leave the page;
        ' RefreshView turns navigation back on.
        If e.KeyCode = Keys.Back Then
            _browser.AllowNavigation = False
        End If
    End Sub

    ''' <summary>
    ''' Загрузка данных
    ''' </summary>
    Public Overrides Sub LoadData()
        _optimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)
        InitView()
        LoadView(True)
        _optimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
    End Sub

    Protected Overrides Sub InitView()
    End Sub

    Public Overrides Sub RefreshView()
        _browser.AllowNavigation = True
        LoadView(False)
    End Sub


    Public Overridable Sub LoadView(fn_CanInit As Boolean)

        _optimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)

        ' Guid.Empty in any of the three ids means no procedure is selected, so the browser is
        ' hidden and the toolbar is not initialised.
        If GARTAROState.DebtorID <> Guid.Empty AndAlso GARTAROState.ManProcId <> Guid.Empty AndAlso GARTAROState.ProcedureID <> Guid.Empty Then
            _browser.Visible = True

            _browser.Navigate(PathHelper.Index)
            InitToolbar()
        Else
            _browser.Visible = False
        End If
        _optimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)

    End Sub


    ''' <summary>
    ''' Сохранение настроек формы
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SaveSettings()

    End Sub

    ''' <summary>
    ''' Метод скрывает верхнюю служебную панель с кнопками ПИ ФО
    ''' чтобы не показывалась на старых страницах веб-хостинга
    ''' </summary>
    Private Sub HidePanel()
        pnlTop.Visible = False
    End Sub

    Public Function IsGARTARO() As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IView.IsGARTARO
        Return True
    End Function

    ''' <summary>
    ''' Script passes the exception text as a string, so it is wrapped in a new Exception for the
    ''' logger.
    ''' </summary>
    Public Sub LogError(message As String, Ex As String) Implements IBridge.LogError, ILog.LogError
        Log.[Error](message, New Exception(Ex))
    End Sub

    Public Sub LogDebug(message As String) Implements IBridge.LogDebug, ILog.LogDebug
        Log.Debug(message)
    End Sub

    Public Sub LogInfo(message As String) Implements ILog.LogInfo
        Log.Info(message)
    End Sub

    Public Sub AlertInfo(message As String) Implements IBridge.AlertInfo, IAlert.AlertInfo
        GALRIRIX.GARTARO.Common.Alert.Info(Me, message)
    End Sub

    Public Sub AlertWarning(message As String) Implements IBridge.AlertWarning, IAlert.AlertWarning
        GALRIRIX.GARTARO.Common.Alert.Warning(Me, message)
    End Sub

    Public Function AlertYesNo(message As String) As Boolean Implements IBridge.AlertYesNo, IAlert.AlertYesNo
        Return GALRIRIX.GARTARO.Common.Alert.YesNo(Me, message)
    End Function

    Public Sub AlertError(message As String, Ex As String) Implements IBridge.AlertError, IAlert.AlertError
        GALRIRIX.GARTARO.Common.Alert.Error(message, New Exception(Ex))
    End Sub

    ''' <summary>
    ''' The license id is what page script receives as its token.
    ''' </summary>
    Public Function GetToken() As String Implements IBridge.GetToken
        Return LicenseService.License.license_id
    End Function

    Public Function GetSupportEmail() As String Implements IBridge.GetSupportEmail
        Return Settings.Instance.SupportEmail
    End Function

    Public Function GetInfoEmail() As String Implements IBridge.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function

    Public Function GetVersion() As String Implements IBridge.GetVersion
        Return Settings.Instance.PRODUCT_VERSION_FULL
    End Function

    ''' <summary>
    ''' Each subclass provides the logger that the bridge logging methods write to.
    ''' </summary>
    Protected MustOverride Property Log As log4net.ILog

    Public MustOverride Function GetViewName() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IView.GetViewName

    Public MustOverride Sub SaveToGARTARO(json As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IView.SaveToGARTARO

    Public MustOverride Function GetViewContent() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.IView.GetViewContent
End Class
End Namespace
