' Runs the analytics section of the main form. It reacts to pages shown in the shared embedded
' browser, opens query results and contact requests in the bottom-right panel, and routes toolbar
' commands. The shared _instance field holds one controller at a time: the constructor disposes
' the previous one, which removes its browser and API handlers, before the new one subscribes.
' Query results are downloaded on a background worker, saved to a local cache folder and written
' back to their database row, then shown in a RequestBrowserPage that is tracked for disposal.
' Login and registration pages are filled from the current manager's record.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports log4net
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.API
Imports GALRIRIX.GARTARO.Analytics.Forms
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.DataMap
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class AnalyticsController
	Inherits SectionController
	Implements IDisposable
	Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(AnalyticsController))
	''' <summary>
	''' The single live controller. The constructor and CreateInstance replace it, and Dispose
	''' reaches the handlers and the disposable list through it.
	''' </summary>
	Private Shared _instance As AnalyticsController = Nothing
	''' <summary>
	''' Result pages made by CreateResultPage are collected here so that Dispose releases them
	''' together with the controller.
	''' </summary>
	Private _disposables As New List(Of IDisposable)
	''' <summary>
	''' The auto-input link found on the main page is kept so that RegistryFromWebBrowser can detach
	''' its click handler before navigating away.
	''' </summary>
	Private _autoInputLink As HtmlElement = Nothing
	Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
		Get
			' The popup menu offers only the browser refresh action.
			Return New GALRIRIX.Common.UI.Base.Action() {AnalyticsActions.RefreshAction}
		End Get
	End Property
	''' <summary>
	''' Shared toolbar and menu actions. Their command names are the strings that DoCommand and
	''' CheckedCommand compare against.
	''' </summary>
	Public Class AnalyticsActions
		Public Shared ReadOnly RefreshAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RefreshWebBrowser", "Обновить", "TExportExcel.png")
		Public Shared ReadOnly NewQueryAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("NewAnalyticsQuery", "Новый запрос", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
		Public Shared ReadOnly OpenFileStoreAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("OpenAnalyticsFM", "Файловое хранилище Аналитикс", String.Empty) With {.IsVisibleText = True}
		Public Shared ReadOnly RequestHistoryAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AnalyticsRequestHistory", "История запросов", String.Empty)
		Public Shared ReadOnly RequestHistoryWebAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AnalyticsRequestHistoryWEB", "История запросов WEB", String.Empty)
		Public Shared ReadOnly ProfileAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AnalyticsProfile", "Профиль", String.Empty)
		Public Shared ReadOnly CardIndexAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AnalyticsCardIndex", "Картотека", String.Empty)
	End Class
	Public Overrides ReadOnly Property PrintActions As GALRIRIX.Common.UI.Base.Action()
		Get
			Return New GALRIRIX.Common.UI.Base.Action() {SectionController.PrintActionSet.PrintList}
		End Get
	End Property
	''' <summary>
	''' Detaches every handler the constructor attached, so the shared browser and API objects stop
	''' calling into a replaced controller. It then disposes the tracked result pages.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		RemoveHandler Browser.BrowserInstance.IsPersonalPage, AddressOf _instance.OnPersonalPage
		RemoveHandler Browser.BrowserInstance.DocumentCompleted, AddressOf _instance.OnDocumentCompleted
		RemoveHandler Browser.BrowserInstance.IsMainPage, AddressOf OnMainPage
		RemoveHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf OnMainPage
		RemoveHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf OnUserLoginPage
		RemoveHandler AnalyticsAPI.Instance.OnError, AddressOf HandleApiError
		RemoveHandler Browser.BrowserInstance.OnLogout, AddressOf HandleLogout
		For Each item As IDisposable In _instance._disposables
			item.Dispose()
		Next
	End Sub
	''' <summary>
	''' The order matters. The previous controller is disposed before this one becomes the instance
	''' and subscribes, so each browser event reaches one controller rather than two. The
	''' constructor ends by checking whether the browser already holds a signed-in session.
	''' </summary>
	Public Sub New(view As IView)
		MyBase.New(view)
		If _instance IsNot Nothing Then
			_instance.Dispose()
		End If
		_instance = Me
		AddHandler Browser.BrowserInstance.IsPersonalPage, AddressOf OnPersonalPage
		AddHandler Browser.BrowserInstance.DocumentCompleted, AddressOf OnDocumentCompleted
		AddHandler Browser.BrowserInstance.IsMainPage, AddressOf OnMainPage
		AddHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf OnMainPage
		AddHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf OnUserLoginPage
		AddHandler AnalyticsAPI.Instance.OnError, AddressOf HandleApiError
		AddHandler Browser.BrowserInstance.OnLogout, AddressOf HandleLogout
		VerifyingAuthentificationFromBrowser()
	End Sub
	''' <summary>
	''' When the access check passes, the email the service reports becomes the last user email.
	''' ActionSimple is shown only if that email is non-empty, and navigation is re-activated to
	''' reflect the new state.
	''' </summary>
	Private Sub VerifyingAuthentificationFromBrowser()
		If Settings.VerifyingAccessLink("") Then
			Settings.Instance.ALastUserEmail = AnalyticsAPI.Instance.GetCurrentEmail()
			ActionSimple.Visibility = Not String.IsNullOrEmpty(Settings.Instance.ALastUserEmail)
			WinFormsHelpers.ActivateNavigation(GARTAROState)
		End If
	End Sub
	''' <summary>
	''' Reverses a successful verification: it clears the stored email, hides ActionSimple and
	''' re-activates navigation.
	''' </summary>
	Public Sub HandleLogout(sender As Object, e As EventArgs)
		_log.InfoFormat("OnLogout. Пользователь {0} вышел", Settings.Instance.ALastUserEmail)
		Settings.Instance.ALastUserEmail = String.Empty
		ActionSimple.Visibility = False
		WinFormsHelpers.ActivateNavigation(GARTAROState)
	End Sub
	''' <summary>
	''' Any error raised by the API replaces the browser content with the disconnected page.
	''' </summary>
	Public Sub HandleApiError(sender As BaseAPI, e As APIEventArgs)
		Browser.BrowserInstance.ShowDisconnectedHtml()
	End Sub
	''' <summary>
	''' Runs after each page load, and also from RefreshWebBrowser with both arguments Nothing,
	''' which this code never reads. It shows the not-print block and wires the save button.
	''' </summary>
	Private Sub OnDocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
		Dim notPrintBlock = Browser.BrowserInstance.Document.GetElementById("not-print")
		If notPrintBlock IsNot Nothing Then
			notPrintBlock.Style = "display: block;"
		End If
		Dim saveDocumentButton = Browser.BrowserInstance.Document.GetElementById("pau-save-document")
		If saveDocumentButton IsNot Nothing Then
			' Removing the handler before adding it keeps one subscription, even when the same
			' element comes through several load events.
			RemoveHandler saveDocumentButton.Click, AddressOf OnSaveDocumentClick
			AddHandler saveDocumentButton.Click, AddressOf OnSaveDocumentClick
		End If
	End Sub
	''' <summary>
	''' Сохранение документа в html-файл
	''' </summary>
	Private Sub OnSaveDocumentClick(sender As Object, e As HtmlElementEventArgs)
		' Only the request wrapper's inner HTML is saved, after AnalyticsFM.PrepareHtml processes
		' it. If the wrapper is absent, the click does nothing.
		Dim contentDocument = Browser.BrowserInstance.Document.GetElementById("pau-openreq-wrapper")
		If contentDocument IsNot Nothing Then
			Dim result = AnalyticsFM.PrepareHtml(contentDocument.InnerHtml)
			Dim saveFileDialog1 = New SaveFileDialog()
			saveFileDialog1.FileName = "Бизнес-справка"
			saveFileDialog1.Filter = "Веб-страница (*.html) | *.html"
			saveFileDialog1.InitialDirectory = AnalyticsFM.CacheFolder
			If saveFileDialog1.ShowDialog() = DialogResult.OK Then
				' The third argument is False, so choosing an existing file replaces its content.
				My.Computer.FileSystem.WriteAllText(saveFileDialog1.FileName, result, False)
			End If
		End If
	End Sub
	''' <summary>
	''' The personal page re-runs verification, so the stored email and ActionSimple follow the
	''' current login state.
	''' </summary>
	Private Sub OnPersonalPage(sender As Object, e As EventArgs)
		VerifyingAuthentificationFromBrowser()
	End Sub
	''' <summary>
	''' Starts the file named by fileName from the application's base directory. A failure is shown
	''' as a warning and logged instead of being thrown.
	''' </summary>
	Private Sub OpenProgramFile(path As String, fileName As String)
		Try
			Process.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName))
		Catch ex As Exception
			Alert.Warning(Nothing, ex.Message)
			_log.Error(ex)
		End Try
	End Sub
	''' <summary>
	''' Construction disposes any previous controller and subscribes the new one; the result is also
	''' stored as the shared instance.
	''' </summary>
	Public Shared Sub CreateInstance(view As IView)
		_instance = New AnalyticsController(view)
	End Sub
	''' <summary>
	''' Disabled commands are ignored. The wait cursor covers the whole command, and Finally
	''' restores it even when a handler throws; exceptions go to an error box instead of the caller.
	''' </summary>
	Public Overrides Sub DoCommand(command As String)
		If Me.EnabledCommand(command) Then
			GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
			Try
				Select Case command
					Case "Refresh"
						MyBase.DoCommand("Refresh")
						' After the base refresh, a login page is reloaded at its own URL and
						' processing stops there. Every other page goes through ProcessCurrentUrl.
						If Browser.BrowserInstance.Url.ToString.IndexOf("/user/login/", StringComparison.OrdinalIgnoreCase) >= 0 Then
							Browser.BrowserInstance.Navigate(Browser.BrowserInstance.Url)
							Return
						End If
						Me.ProcessCurrentUrl()
					Case "RefreshWebBrowser"
						Me.RefreshWebBrowser()
					Case "SendRegistrationData"
						Me.SubscribeRegistrationData()
					Case "NewAnalyticsQuery"
						Me.OpenContactRequest(Nothing, False)
					' The Enter key and a double-click both open the query on the grid's current
					' row.
					Case "BEnter", "DClick"
						Me.OpenAnalyticsQuery(GARTAROState.CurrentRow)
					Case "OpenAnalyticsFM"
						Me.OpenFileStore()
					Case Else
						' Any other command is compared with the public static fields of
						' GARTAROSectionCommands. Switching to a different section makes ActionSimple
						' visible before the base class handles the command.
						Dim fiArr As System.Reflection.FieldInfo() = GetType(GARTAROSectionCommands).GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
						For Each fi As System.Reflection.FieldInfo In fiArr
							If fi.GetValue(Nothing).ToString() = command AndAlso command <> Settings.Instance.ASection Then
								ActionSimple.Visibility = True
								Exit For
							End If
						Next
						MyBase.DoCommand(command)
				End Select
			Catch ex As Exception
				Alert.ShowErrorBox(ex)
			Finally
				GAppContext.Instance.MainForm.Cursor = Cursors.Default
			End Try
		End If
	End Sub
	''' <summary>
	''' A registration page triggers the automatic registration. The site root with a trailing slash
	''' first subscribes a one-time handler, then navigates to the address without the slash, so
	''' OnMainPage runs once that page has loaded. For example, with LinkUrl X, the URL "X/" matches
	''' and the browser goes to X.
	''' </summary>
	Private Sub ProcessCurrentUrl()
		If Browser.BrowserInstance.Url IsNot Nothing Then
			If Browser.BrowserInstance.Url.ToString.IndexOf("/user/registration/", StringComparison.OrdinalIgnoreCase) >= 0 Then
				Me.RegistryFromWebBrowser()
			ElseIf Browser.BrowserInstance.Url.ToString = String.Concat(APIStorageLinks.LinkUrl, "/") Then
				DoCommand("SendRegistrationData")
				Browser.BrowserInstance.Navigate(APIStorageLinks.LinkUrl)
			End If
		End If
	End Sub
	''' <summary>
	''' Hides the first control of the bottom-right panel, which holds the current content, and adds
	''' the new page next to it. OnRequestHasBeenSent reverses this, so the panel must already
	''' contain at least one control.
	''' </summary>
	Private Sub ShowInRightPanel(panelContent As Control)
		GARTAROState.MainForm.pnlRightBottom.Controls(0).Hide()
		GARTAROState.MainForm.pnlRightBottom.Controls.Add(panelContent)
	End Sub
	''' <summary>
	''' Pages fill the panel and are tracked so that the controller's Dispose releases them.
	''' </summary>
	Private Function CreateResultPage(url As String) As RequestBrowserPage
		Dim result = New RequestBrowserPage(url)
		result.Dock = DockStyle.Fill
		_disposables.Add(result)
		Return result
	End Function
	''' <summary>
	''' Returns False for a missing row. Otherwise it returns True only if the cache file exists in
	''' the folder derived from the row's access value and user email.
	''' </summary>
	Public Function HasCachedResult(queryRow As AnalyticsQueryDS.AnalyticsQueryRow) As Boolean
		If queryRow IsNot Nothing Then
			Return File.Exists(Path.Combine(AnalyticsFM.GetCacheFolder(queryRow.access, queryRow.user_email), queryRow.cache_file))
		End If
		Return False
	End Function
	''' <summary>
	''' Takes the request's result from the service and keeps it in the cache folder; the request
	''' gets its completion date and cache file. The cached file's path comes back.
	''' </summary>
	Public Shared Function CacheResult(row As AnalyticsQueryDS.AnalyticsQueryRow) As String
		' The human-readable description of the request type is passed as the label for the saved
		' result.
		Dim paramType = CodeAndDescriptionAttribute.GetDescriptionByCode(row.type, GetType(TypeRequest))
		Dim apiThread = AnalyticsAPI.Instance.GetCurrentId()
		' Requests the result in text form for the request code, under the session id the API
		' currently reports.
		Dim response = AnalyticsAPI.Instance.GetRequestResult(row.code.ToString, apiThread, row.type, "text")
		Dim a_Fm_BO = New AnalyticsQueryBO()
		' The row is reloaded by id, and the completion date and cache file are written through
		' that reloaded dataset, not through row itself. This expects the lookup to return at
		' least one row.
		Dim b_dS = AnalyticsQueryBO.GetById(row.analytics_query_id)
		Dim b_dateProgress = DateTime.Now
		Dim b_subject = String.Empty
		If Not row.IsnameNull() Then
			b_subject = row.name
		End If
		' The subject is capped at 100 characters; a 130-character name keeps its first 100.
		If b_subject.Length > 100 Then
			b_subject = b_subject.Substring(0, 100)
		End If
		Dim b_user_email = String.Empty
		If Not row.Isuser_emailNull() Then
			b_user_email = row.user_email
		End If
		Dim b_ogrn = String.Empty
		If Not row.IscodeNull() Then
			b_ogrn = row.code.ToString()
		End If
		Dim b_access = row.access
		' The same timestamp is stored as the completion date and passed as text to
		' SaveRequestResult, so both agree.
		b_dS.AnalyticsQuery(0).date_complete = b_dateProgress
		' The message is HTML-decoded before it is saved. The file name returned becomes
		' cache_file and is joined with the cache folder to give the path returned by this
		' function.
		b_dS.AnalyticsQuery(0).cache_file = AnalyticsFM.SaveRequestResult(b_subject, b_access, paramType, Browser.HtmlDecode(response.data.message), b_user_email, b_ogrn, row.type, b_dateProgress.ToString)
		Dim localResult = Path.Combine(AnalyticsFM.GetCacheFolder(b_dS.AnalyticsQuery(0).access, b_dS.AnalyticsQuery(0).user_email), b_dS.AnalyticsQuery(0).cache_file)
		a_Fm_BO.Update(b_dS, Nothing)
		Return localResult
	End Function
	Public Sub OpenAnalyticsQuery(sourceRow As DataRow)
		Dim row = CType(sourceRow, AnalyticsQueryDS.AnalyticsQueryRow)
		' Status 2 stops with a not-ready warning and status 3 with a not-found warning, before
		' any file or network work starts.
		If row.status = 2 Then
			Alert.Warning(Nothing, "Запрос ещё не готов!")
			Exit Sub
		End If
		If row.status = 3 Then
			Alert.Warning(Nothing, "Не найдено!")
			Exit Sub
		End If
		' The path stays empty when the row has no cache file, and File.Exists then reports False,
		' so the checks below require a connection and sign-in.
		Dim localResult = String.Empty
		If Not row.Iscache_fileNull() Then
			localResult = Path.Combine(AnalyticsFM.GetCacheFolder(row.access, row.user_email), row.cache_file)
		End If
		' Both checks give way to an existing cached file, so a cached result opens even offline
		' or signed out.
		If Not Settings.VerifyingAccessLink("") AndAlso Not File.Exists(localResult) Then
			Alert.Warning(Nothing, "Нет соединения с сервером")
			Exit Sub
		End If
		If Not AnalyticsAPI.Instance.CheckAuth() And Not File.Exists(localResult) Then
			Alert.Warning(Nothing, "Чтобы открыть документ вы должны авторизироваться")
			Exit Sub
		End If
		' The page starts with no URL and shows its progress bar while the result is located or
		' downloaded.
		Dim result = Me.CreateResultPage(String.Empty)
		AddHandler result.RequestHasBeenSent, AddressOf OnRequestHasBeenSent
		AddHandler result.OpenDocument, AddressOf OnOpenDocument
		Me.ShowInRightPanel(result)
		result.SetProgressVisible(True)
		result.CenterProgressBar()
		Dim backgroundWorker = New BackgroundWorker()
		backgroundWorker.WorkerReportsProgress = True
		' Runs off the UI thread. It downloads and caches only when the file is missing, and it
		' reports success or failure as the UserState flag. Page updates wait for ProgressChanged,
		' which the worker raises on the thread that started it. localResult is captured by both
		' lambdas and reassigned here before the report, so the handler reads the new path.
		AddHandler backgroundWorker.DoWork, Sub(sender As Object, e As DoWorkEventArgs)
												If Not File.Exists(localResult) Then
													Try
														localResult = CacheResult(row)
														backgroundWorker.ReportProgress(0, True)
													Catch ex As Exception
														backgroundWorker.ReportProgress(0, False)
													End Try
												Else
													backgroundWorker.ReportProgress(0, True)
												End If
											End Sub
		AddHandler backgroundWorker.ProgressChanged, Sub(sender As Object, e As ProgressChangedEventArgs)
														 ' A failed download stops the page's browser and
														 ' shows its reconnect error. The exception itself is
														 ' not shown or logged.
														 If Not Convert.ToBoolean(e.UserState) Then
															 CType(result.Browser, WebBrowser).Stop()
															 result.Browser.SetEventHtmlErrorReconnect()
															 Exit Sub
														 End If
														 _log.InfoFormat("DoShowResultRequest. Открываем результат запроса. URL = {0}", localResult)
														 result.URL = localResult
														 result.LoadData()
													 End Sub
		backgroundWorker.RunWorkerAsync()
	End Sub
	''' <summary>
	''' Exports the displayed result to Word. It writes the wrapper's HTML to a temporary .html file
	''' named from the type description and the query name, with invalid characters replaced by
	''' spaces, then converts and opens that file on a background worker.
	''' </summary>
	Private Sub OnOpenDocument(page As Object)
		Try
			Dim tmp = CType(page, RequestBrowserPage)
			tmp.ProgressBar.Location = New Point(CInt(tmp.Width / 2 - tmp.ProgressBar.Image.Width / 2), CInt(tmp.Height / 2 - tmp.ProgressBar.Image.Height / 2))
			tmp.SetProgressVisible(True)
			Dim contentDocument = CType(tmp.Browser, WebBrowser).Document.GetElementById("pau-openreq-wrapper")
			Dim queryRow = CType(GARTAROState.CurrentRow, AnalyticsQueryDS.AnalyticsQueryRow)
			Dim baseName = String.Format("{0} ({1})", FolderPathHelper.ReplaceInvalidChars(CodeAndDescriptionAttribute.GetDescriptionByCode(queryRow.type, GetType(TypeRequest)), " "c).Trim, FolderPathHelper.ReplaceInvalidChars(queryRow.name, " "c).Trim)
			Dim a_fileName = Path.Combine(Path.GetTempPath(), $"{baseName}.html")
			' Picks an unused name. If "T (N).html" exists, there is no numeric suffix, so it
			' becomes "T (N)_1.html"; if that also exists, the suffix 1 is matched and increased
			' to give "T (N)_2.html".
			While IO.File.Exists(a_fileName)
				Dim b_match = Text.RegularExpressions.Regex.Match(a_fileName, "_(\d+).html$")
				If b_match.Success Then
					Dim b_number = Convert.ToInt32(b_match.Value.Replace("_", String.Empty).Replace(".html", String.Empty))
					a_fileName = a_fileName.Replace(b_match.Value, $"_{b_number + 1}.html")
				Else
					a_fileName = a_fileName.Replace(".html", "_1.html")
				End If
			End While
			Dim reportWord As New BackgroundWorker
			' The HTML is read here, before the worker starts, so the worker handles only a string
			' and never the browser's document.
			Dim html = contentDocument.InnerHtml
			AddHandler reportWord.DoWork, Sub(sender As Object, e As DoWorkEventArgs)
											  ' The file is overwritten, encoded as UTF-8 and
											  ' wrapped in html tags before the Word conversion
											  ' reads it.
											  Using writer As New StreamWriter(a_fileName, False, Encoding.UTF8)
												  writer.Write("<html>")
												  writer.Write(html)
												  writer.Write("</html>")
											  End Using
											  Dim tempFileW = ComBO.HtmlToWord(a_fileName, False)
											  ComBO.OpenWordDocument(tempFileW, False, False, False, False, False, "")
										  End Sub
			' Errors thrown inside DoWork arrive here as e.Error. The surrounding Try covers only
			' the setup on the calling thread.
			AddHandler reportWord.RunWorkerCompleted, Sub(sender As Object, e As RunWorkerCompletedEventArgs)
														  tmp.SetProgressVisible(False)
														  If e.Error IsNot Nothing Then
															  Alert.Warning(Nothing, "Не удалось открыть документ")
															  _log.Error(e.Error)
														  End If
													  End Sub
			reportWord.RunWorkerAsync()
		Catch ex As Exception
			Alert.Warning(Nothing, "Не удалось открыть документ")
			_log.Error(ex)
		End Try
	End Sub
	''' <summary>
	''' When isAuth is False, the request-history section gets the request URL. A contact then adds
	''' its INN, or its OGRN when the INN is empty. When isAuth is True, a card-index link is built
	''' from the contact's HTML-escaped INN, name, director and full address, so contact must not be
	''' Nothing.
	''' </summary>
	Public Sub OpenContactRequest(contact As ContactDS.ContactRow, isAuth As Boolean)
		Dim a_url = String.Empty
		If Not isAuth Then
			Select Case GARTAROState.CurrentSection
				Case "AnalyticsRequestHistory"
					a_url = APIStorageLinks.ServerAddressPlusCustomPath("/request/?request_ac=1")
			End Select
			If contact IsNot Nothing Then
				If Not String.IsNullOrEmpty(contact.inn) Then
					a_url += $"&inn={contact.inn}"
				Else
					a_url += $"&ogrn={contact.ogrn}"
				End If
			End If
		Else
			a_url = APIStorageLinks.GetLinkToLinkCardIndex(Browser.GetInHtmlSpecial(contact.inn),
															Browser.GetInHtmlSpecial(contact.ContactFullName),
															Browser.GetInHtmlSpecial(contact.director),
															Browser.GetInHtmlSpecial(StringUtils.Address(contact.post_index,
																										 contact.region1,
																										 contact.city,
																										 contact.a_address,
																										 StringUtils.AddressForm.Full)))
		End If
		Dim resultLocal = CreateResultPage(a_url)
		resultLocal.LoadData()
		AddHandler resultLocal.RequestHasBeenSent, AddressOf OnRequestHasBeenSent
		Me.ShowInRightPanel(resultLocal)
	End Sub
	''' <summary>
	''' Sending a request runs the query-check task at once, then removes and disposes the page and
	''' shows the panel's previous content again.
	''' </summary>
	Private Sub OnRequestHasBeenSent(sender As Object, e As Integer)
		TaskScheduler.Instance.TaskCheckQueries.RunNow()
		Dim childControl = CType(sender, RequestBrowserPage)
		GARTAROState.MainForm.pnlRightBottom.Controls.Remove(childControl)
		GARTAROState.MainForm.pnlRightBottom.Controls(0).Show()
		GARTAROState.MainForm.Refresh()
		childControl.Dispose()
	End Sub
	''' <summary>
	''' Reloads the browser view when the content is an external browser, then re-applies the page
	''' tweaks from OnDocumentCompleted.
	''' </summary>
	Private Sub RefreshWebBrowser()
		Dim browserHTML = TryCast(GARTAROState.ContentView, ExternalBrowserControl)
		If browserHTML IsNot Nothing Then
			CType(browserHTML.Browser, WebBrowser).Refresh()
		End If
		Me.OnDocumentCompleted(Nothing, Nothing)
	End Sub
	''' <summary>
	''' Prints the rows selected in the grid.
	''' </summary>
	Protected Overrides Sub DoPrint()
		ReportBO.PrintAnalyticsList(GARTAROState.SelectedRows)
	End Sub
	Public Shared Property AnalyticsControllerInstance As AnalyticsController
		Get
			Return _instance
		End Get
		Set(value As AnalyticsController)
			_instance = value
		End Set
	End Property
	''' <summary>
	''' Each of the four analytics section commands shows as checked while its section is current;
	''' every other command goes to the base class.
	''' </summary>
	Public Overrides Function CheckedCommand(command As String) As Boolean
		Select Case command
			Case "AnalyticsCardIndex"
				Return GARTAROState.CurrentSection = "AnalyticsCardIndex"
			Case "AnalyticsRequestHistory"
				Return GARTAROState.CurrentSection = "AnalyticsRequestHistory"
			Case "AnalyticsRequestHistoryWEB"
				Return GARTAROState.CurrentSection = "AnalyticsRequestHistoryWEB"
			Case "AnalyticsProfile"
				Return GARTAROState.CurrentSection = "AnalyticsProfile"
			Case Else
				Return MyBase.CheckedCommand(command)
		End Select
	End Function
	''' <summary>
	''' Builds a copy of the grid with string columns only and without image_status, replacing
	''' status and type codes with their descriptions. newColumnIndex advances only for copied
	''' cells, so source and copy columns stay aligned when a cell is skipped.
	''' </summary>
	Private Sub ExportGrid()
		Dim newGrid = New Xceed.Grid.GridControl()
		For Each newColumn As Xceed.Grid.Column In GARTAROState.GridContentView.ContentViewGrid.Grid.Columns
			Dim newXceedColumn = New Xceed.Grid.Column(newColumn.FieldName, GetType(String))
			If newColumn.FieldName = "image_status" Then
				Continue For
			End If
			newXceedColumn.Title = newColumn.Title
			newGrid.Columns.Add(newXceedColumn)
		Next
		For Each a_row As Xceed.Grid.DataRow In GARTAROState.GridContentView.ContentViewGrid.Grid.DataRows
			Dim addrow As Xceed.Grid.DataRow = newGrid.DataRows.AddNew
			Dim newColumnIndex = 0
			For i As Integer = 0 To a_row.Cells.Count - 1
				If a_row.Cells(i).FieldName = "image_status" Then
					Continue For
				End If
				If a_row.Cells(i).FieldName = "status" Then
					addrow.Cells(newColumnIndex).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(a_row.Cells(i).Value.ToString, GetType(StatusRequest))
				ElseIf a_row.Cells(i).FieldName = "type" Then
					addrow.Cells(newColumnIndex).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(a_row.Cells(i).Value.ToString, GetType(TypeRequest))
				Else
					addrow.Cells(newColumnIndex).Value = a_row.Cells(i).Value.ToString
				End If
				newColumnIndex += 1
			Next
		Next
		WinFormsHelpers.ExportGridReport(newGrid, False)
	End Sub
	''' <summary>
	''' Subscribes once; OnRegistrationDocumentCompleted removes itself after the first page load,
	''' so OnMainPage runs a single time.
	''' </summary>
	Private Sub SubscribeRegistrationData()
		AddHandler Browser.BrowserInstance.DocumentCompleted, AddressOf OnRegistrationDocumentCompleted
	End Sub
	Private Sub OnRegistrationDocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
		Me.OnMainPage(Nothing, Nothing)
		RemoveHandler Browser.BrowserInstance.DocumentCompleted, AddressOf OnRegistrationDocumentCompleted
	End Sub
	''' <summary>
	''' Attaches OnAutoInputClick to every link with id pau-action-autoinput. When there are
	''' several, the last one found is kept in _autoInputLink.
	''' </summary>
	Private Sub OnMainPage(sender As Object, e As EventArgs)
		Dim links = New List(Of HtmlElement)()
		Dim find As New List(Of String)
		For Each linkElement As HtmlElement In Browser.BrowserInstance.Document.Links
			If linkElement.Id = "pau-action-autoinput" Then
				links.Add(linkElement)
			End If
			If linkElement.Id IsNot Nothing Then
				find.Add(linkElement.Id.ToString)
			End If
		Next
		For Each linkElement As HtmlElement In Browser.BrowserInstance.Document.Links
			If linkElement.Id = "pau-action-autoinput" Then
				_autoInputLink = linkElement
				AddHandler linkElement.Click, AddressOf OnAutoInputClick
			End If
		Next
	End Sub
	Private Sub OnUserLoginPage(sender As Object, e As EventArgs)
		AutorizationFromWebBrowser()
	End Sub
	''' <summary>
	''' Fills the login form from the current manager's record, decrypting the stored password. Both
	''' fields are cleared when no stored password exists, and both form elements are expected to be
	''' present.
	''' </summary>
	Private Sub AutorizationFromWebBrowser()
		Dim managerDS = ManagerBO.GetById(GartaroState.Manager_ID)
		If managerDS.Manager.Count > 0 Then
			Dim row = managerDS.Manager(0)
			Dim login = Browser.BrowserInstance.Document.GetElementById("LoginForm_email")
			Dim pwd = Browser.BrowserInstance.Document.GetElementById("LoginForm_pass")
			If row.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(row.analitics_pswd) Then
				login.SetAttribute("value", String.Empty)
			Else
				login.SetAttribute("value", row.analitics_login)
			End If
			If row.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(row.analitics_pswd) Then
				pwd.SetAttribute("value", String.Empty)
			Else
				pwd.SetAttribute("value", Util.DecriptString(row.analitics_pswd))
			End If
		End If
	End Sub
	Private Sub OnAutoInputClick(sender As Object, e As HtmlElementEventArgs)
		RegistryFromWebBrowser()
	End Sub
	''' <summary>
	''' Builds the registration address from the manager's record. Missing fields become empty
	''' strings, and the three name parts are HTML-escaped and joined with spaces. The auto-input
	''' click handler is detached before navigating, so a later click on the same link does not
	''' start registration again.
	''' </summary>
	Private Sub RegistryFromWebBrowser()
		Dim managerDS = ManagerBO.GetById(GartaroState.Manager_ID)
		If managerDS.Manager.Count > 0 Then
			Dim row = managerDS.Manager(0)
			Dim email = If(row.IsemailNull, String.Empty, row.email)
			Dim cellphone = If(row.IscelphoneNull, String.Empty, row.celphone)
			Dim lastname = If(row.IslastnameNull, String.Empty, row.lastname)
			Dim firstname = If(row.IsfirstnameNull, String.Empty, row.firstname)
			Dim middlename = If(row.IsmiddlenameNull, String.Empty, row.middlename)
			Dim nav = APIStorageLinks.ServerAddressPlusCustomPath($"/user/registration/?USER_NAME={Browser.GetInHtmlSpecial(lastname)} {Browser.GetInHtmlSpecial(firstname)} {Browser.GetInHtmlSpecial(middlename)} &USER_EMAIL={email}&USER_PHONE={cellphone}")
			If _autoInputLink IsNot Nothing Then
				RemoveHandler _autoInputLink.Click, AddressOf OnAutoInputClick
			End If
			Browser.BrowserInstance.Navigate(nav)
		End If
	End Sub
	''' <summary>
	''' Opens the documents folder for the last user email. mm is 1 when the content view's type is
	''' RequestHistoryView or one of its bases, and 0 otherwise.
	''' </summary>
	Private Sub OpenFileStore()
		Dim userEmail As String = Settings.Instance.ALastUserEmail
		Dim mm As Integer
		If GARTAROState.ContentView.GetType.IsAssignableFrom(GetType(Bankruptcy.RequestHistoryView)) Then
			mm = 1
		End If
		AnalyticsFM.OpenDocsFolder(userEmail, mm)
	End Sub
End Class
End Namespace
