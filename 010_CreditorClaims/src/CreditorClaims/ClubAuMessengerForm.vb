' Hosts an embedded web browser for a chat site and signs the current user in with credentials
' kept in that user's database row; the form either sits docked in the host's right panel or
' floats over the main form. On load it marks the chat as open in the database, restores its size
' from Settings, and then either runs auto-login or logs out. Login goes DoAutoLogin →
' LoadAuthData → LoadUrl (which logs out first) → the page's login form is filled in. Page script
' can call back ExternalAuthIsSuccess through ObjectForScripting, which saves or clears the stored
' credentials. Dragging, minimizing and resizing keep the form inside the main form's bounds. The
' resize handler is detached while the code changes the size itself.
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
Public Partial Class ClubAuMessengerForm
	Implements IClubAU

	''' <summary>
	''' Read once for the type. A missing key returns Nothing, which VB compares equal to
	''' String.Empty, so siteUri falls back to its built-in base in that case too.
	''' </summary>
	Private Shared ReadOnly configuredClubAUUrl As String = System.Configuration.ConfigurationManager.AppSettings.Get("ClubAUUrl")

#Region "Events"

	''' <summary>
	''' The host handles the actual docking and undocking. These events only report requests and the
	''' final close.
	''' </summary>
	Public Delegate Sub RemoveFormFromRightPanelHandler(sender As ClubAuMessengerForm, point As Point)
	Public Delegate Sub CloseFormHandler(sender As ClubAuMessengerForm, withAction As Boolean)
	Public Delegate Sub AddFormToRightPanelHandler(sender As ClubAuMessengerForm)

	Public Event RemoveFormFromRightPanelEvent As RemoveFormFromRightPanelHandler
	Public Event AddFormToRightPanelEvent As AddFormToRightPanelHandler

	Public Event CloseFormEvent As CloseFormHandler

#End Region

#Region "Private Fields"

	''' <summary>
	''' Drag state. is_mousedown is set only while the form floats, so a docked form never moves.
	''' </summary>
	Private is_mousedown As Boolean = False
	Private mouse_offset As Point = New Point()
	Private clickPoint As Point = New Point()

	''' <summary>
	''' The expanded size that minimize and restore return to. It is loaded from Settings on Load
	''' and rewritten by Me_ResizeEnd.
	''' </summary>
	Private initialHeight As Integer
	Private initialWidth As Integer

	''' <summary>
	''' Despite its name, this holds the width difference between a Sizable and a borderless frame,
	''' as measured by IncreaseControlBoxSize.
	''' </summary>
	Private verticalScrollBarWidth As Integer

	''' <summary>
	''' True while the form is docked in the right panel. It is set by the constructor and toggled
	''' by btnFormViewType_Click.
	''' </summary>
	Private withActions As Boolean = False

	''' <summary>
	''' Assigned once in the constructor. It is used as the form height whenever the form loads
	''' docked.
	''' </summary>
	Private ReadOnly rightPanelHeight As Integer = 0

	''' <summary>
	''' 122 wide by the header height. SetMinimumFormSize adds the border allowance to both
	''' dimensions before applying it.
	''' </summary>
	Private ReadOnly minimumFormSize As Size

	Private ReadOnly iconCloseForm As Image = IconList.GetImage("CloseIcon.png")
	Private ReadOnly iconMinimizeForm As Image = IconList.GetImage("MinimizeIcon.png")
	Private ReadOnly iconExpandForm As Image = IconList.GetImage("ExpandIcon.png")
	Private ReadOnly iconUnpinForm As Image = IconList.GetImage("UnpinIcon.png")
	Private ReadOnly iconPinForm As Image = IconList.GetImage("PinIcon.png")

	Private ReadOnly iconAuthData As Image = IconList.GetImage("AuthIcon.png")
	Private ReadOnly iconClubAULogo As Image = IconList.GetImage("ClubAUBrandIcon.png")

	Private toolTipBtnFormViewType As New ToolTip()
	Private toolTipChangeAuthData As New ToolTip()

	''' <summary>
	''' Page names are appended directly to siteUri.ToString, so a configured base that has a path
	''' needs a trailing slash.
	''' </summary>
	Private ReadOnly siteUri As Uri = New Uri(CStr(IIf(configuredClubAUUrl = String.Empty, "https://club-au.ru/", configuredClubAUUrl)))

	'Данные о том, как логиниться через запрос.Нужны, если автозаполнение не было успешным.
	Private ReadOnly autoLoginParams As String = "?auth_token=<AUTH_TOKEN>"

	Private ReadOnly authPageName As String = "site/login"

	Private ReadOnly logoutPageName As String = "site/logout"

	'Данные об авторизации
	Private eMail As String
	''' <summary>
	''' Credentials cached in memory by SaveAuthData or DoAutoLogin, and persisted by
	''' ExternalAuthIsSuccess.
	''' </summary>
	Private pass As String
	Private autoLogin As Boolean
	Private remember As Boolean
	''' <summary>
	''' authOk makes ExternalAuthIsSuccess persist at most once per login attempt. Load, LoadUrl and
	''' Logout reset it.
	''' </summary>
	Private authOk As Boolean = False
	''' <summary>
	''' Set by the Navigated handler and cleared by Logout. It lets Logout's wait loop accept
	''' whatever page a redirect ends on.
	''' </summary>
	Private navigatedSinceLogout As Boolean = False

#End Region

	''' <summary>
	''' Casts the shared controller. If the instance is not a MainMenuController, the cast throws
	''' InvalidCastException.
	''' </summary>
	Private ReadOnly Property CurrentState As GartaroState
		Get
			Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
		End Get
	End Property

	Public Sub New(docked As Boolean, panelHeight As Integer)

		' Этот вызов является обязательным для конструктора.
		InitializeComponent()

		' Добавьте все инициализирующие действия после вызова InitializeComponent().
		Me.minimumFormSize = New Size(122, pnlTop.Height)

		' DPI scaling is set after InitializeComponent so that it applies to the controls already
		' built.
		Me.AutoScaleDimensions = New SizeF(96.0F, 96.0F)
		Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi

		withActions = docked

		btnMinimize.BackgroundImage = iconMinimizeForm
		btnClose.BackgroundImage = iconCloseForm

		btnFormViewType.BackgroundImage = IIf(withActions, iconUnpinForm, iconPinForm)
		btnChangeAuthData.BackgroundImage = iconAuthData

		pictureLogo.Image = iconClubAULogo

		toolTipChangeAuthData.SetToolTip(btnChangeAuthData, "Изменить логин/пароль")

		Me.rightPanelHeight = panelHeight
		' Exposes this form's public members, such as SaveAuthData and ExternalAuthIsSuccess, to
		' script running in the page.
		browserClubAU.ObjectForScripting = Me

		GoogleAnalytics.Instance.SendScreen(Me.Text)

	End Sub


#Region "IChat"
	''' <summary>
	''' Only updates the in-memory fields. Nothing reaches the database until ExternalAuthIsSuccess
	''' runs.
	''' </summary>
	Public Sub SaveAuthData(eMailChanged As String, passChanged As String, autoLoginChanged As Boolean, rememberChanged As Boolean) Implements IClubAU.SaveAuthData
		eMail = eMailChanged
		pass = passChanged
		autoLogin = autoLoginChanged
		remember = rememberChanged
	End Sub

	''' <summary>
	''' Runs only while authOk is false and both email and password are set. Otherwise it does
	''' nothing and leaves authOk false, so a later call can still persist.
	''' </summary>
	Public Sub ExternalAuthIsSuccess() Implements IClubAU.ExternalAuthIsSuccess
		If Not authOk Then
			If Not (String.IsNullOrEmpty(eMail) OrElse String.IsNullOrEmpty(pass)) Then
				authOk = True

				'Сохранение информации об авторизации в бд
				Dim dataTable As UserDS = UserBO.GetById(GartaroState.CurrentUser.Id)
				' Assumes the current user's row exists. User(0) throws on an empty table.
				Dim changedUser As UserDS.UserRow = dataTable.User(0)
				' remember decides between two paths: store the credentials, with the password
				' encrypted in both state and row, or wipe all three columns. Either way the
				' change is saved with UserBO.Update.
				If (remember) Then
					GartaroState.ClubAuLogin = eMail
					GartaroState.ClubAuAutoLogin = autoLogin
					'пароль сохраняем зашифрованным
					GartaroState.ClubAuPassword = Util.EncriptString(pass)

					changedUser.club_au_login = GartaroState.ClubAuLogin
					changedUser.club_au_password = GartaroState.ClubAuPassword
					changedUser.club_au_auto_login = GartaroState.ClubAuAutoLogin

					UserBO.Update(dataTable)
				Else
					GartaroState.ClubAuLogin = String.Empty
					GartaroState.ClubAuPassword = String.Empty
					GartaroState.ClubAuAutoLogin = False

					changedUser.club_au_login = String.Empty
					changedUser.club_au_password = String.Empty
					changedUser.club_au_auto_login = False

					UserBO.Update(dataTable)
				End If
			End If
		End If
	End Sub
#End Region

#Region "Form"

	''' <summary>
	''' The order matters: mark the chat open, restore the size with Resize detached, then sign in
	''' or log out.
	''' </summary>
	Private Sub FormClubAUMessenger_Load(sender As Object, e As EventArgs) Handles MyBase.Load

		Me.Cursor = Cursors.WaitCursor
		authOk = False
		SetOpenState(True)

		initialWidth = Settings.Instance.AMessengerClubAUWidth
		initialHeight = Settings.Instance.AMessengerClubAUHeight

		' A docked form takes the panel's height and has no minimize button.
		If withActions Then
			initialHeight = rightPanelHeight
			btnMinimize.Visible = False
		End If

		' Detached so that setting Width and Height below does not trigger Me_ResizeEnd and
		' overwrite Settings.
		UnsubscribeResize()
		' Must run before SetMinimumFormSize, which adds the width measured here.
		IncreaseControlBoxSize()
		SetMinimumFormSize()

		Me.Width = initialWidth
		Me.Height = initialHeight

		' If a floating form is restored at exactly its minimum size, it is shown as collapsed
		' with the expand icon.
		If Not withActions AndAlso Me.Size = Me.MinimumSize Then
			btnMinimize.BackgroundImage = iconExpandForm
		End If

		SubscribeResize()

		toolTipBtnFormViewType.SetToolTip(btnFormViewType, IIf(withActions, "Вынести в отдельное окно", "Закрепить в правой панели"))

		' These locals shadow the fields. LoadAuthData still sets the remember and autoLogin
		' fields directly.
		Dim eMail As String = String.Empty
		Dim pass As String = String.Empty
		LoadAuthData(eMail, pass)

		If (Not String.IsNullOrEmpty(eMail) AndAlso Not String.IsNullOrEmpty(pass)) Then
			' Empty arguments make DoAutoLogin reload the credentials from the database itself.
			DoAutoLogin("", "", False)

		Else
			' Without saved credentials, the browser is only sent to the logout page.
			Logout()

		End If

		Me.Cursor = Cursors.Default

	End Sub

	''' <summary>
	''' The password is decrypted only when its column is non-null and non-empty. Otherwise
	''' passChanged stays empty. remember is forced True so that credentials loaded from the
	''' database stay saved after a successful login.
	''' </summary>
	Private Sub LoadAuthData(ByRef eMailChanged As String, ByRef passChanged As String)

		Dim Row As UserDS.UserRow = UserBO.GetById(GartaroState.CurrentUser.Id).User(0)
		eMailChanged = Row.club_au_login
		passChanged = String.Empty
		If Not Row.Isclub_au_passwordNull() AndAlso Not String.IsNullOrEmpty(Row.club_au_password) Then
			passChanged = Util.DecriptString(DBCommon.StringDBValue(Row, "club_au_password", DBCommon.DBTypeEnum.Text))
		End If

		remember = True
		autoLogin = Row.club_au_auto_login

	End Sub

	''' <summary>
	''' The user is loaded twice. The flag is written to both copies, but only dataTable is passed
	''' to UserBO.Update.
	''' </summary>
	Private Sub SetOpenState(openState As Boolean)

		Dim row As UserDS.UserRow = UserBO.GetById(GartaroState.CurrentUser.Id).User(0)
		Dim dataTable As UserDS = UserBO.GetById(row.user_id)

		dataTable.User(0).club_au_is_opened = openState
		row.club_au_is_opened = openState
		UserBO.Update(dataTable)

	End Sub

	''' <summary>
	''' Logs out first so the login page is loaded fresh, then navigates to it with autoLoginParams
	''' appended. The browser stays hidden while this happens.
	''' </summary>
	Private Sub LoadUrl()

		'Иногда страница не загружается. 
		'Видимо, это связано с тем, что если страница УЖЕ находится в кэше, 
		'то она не обновляется при повторном переходе. Дабы устранить это 
		'приходится переходить на некую страницу, с которой нужно уходить и 
		'заходить заново.
		'Наиболее подходящий вариант - туда-сюда переходить на страницу входа (site/login)
		Me.authOk = False
		Dim URLString As String = siteUri.ToString & authPageName
		Dim Url As New Uri(URLString)

		'Перейдём куда нужно, все подобные проблемы решаются в Logout'e. 
		Logout()
		'Скрываем окно на время всей этой суеты, иначе неэстетично
		browserClubAU.Visible = False
		Try
			browserClubAU.Navigate(URLString & autoLoginParams)

			' The loop ends as soon as any one test fails. For example, reaching Interactive ends
			' the wait even before the URL matches the login page.
			While browserClubAU.ReadyState <> WebBrowserReadyState.Complete AndAlso
				  browserClubAU.ReadyState <> WebBrowserReadyState.Interactive AndAlso
				  browserClubAU.Url.ToString().Contains(Url.ToString) = False

				' DoEvents pumps messages so the browser and its event handlers can run. Other UI
				' input is also processed during the wait.
				Application.DoEvents()

			End While

		Catch ex As Exception

			Throw New Exception("Ошибка при переходе на страницу входа в чат", ex)

		End Try

		' Not reached when navigation throws, so the browser stays hidden in that case.
		' DoAutoLogin swallows the wrapped exception.
		browserClubAU.Visible = True

	End Sub

	''' <summary>
	''' Leaves authOk false and the browser visible on whatever page the logout ends on.
	''' </summary>
	Private Sub Logout()
		Me.authOk = False
		Dim URLString As String = siteUri.ToString & logoutPageName
		browserClubAU.Visible = False
		' Cleared before navigating, so only a Navigated event from this logout can relax the
		' loop's URL check.
		navigatedSinceLogout = False

		Try
			browserClubAU.Navigate(URLString)

			' Logout may end on the site root or on the logout page, so both count as finished,
			' as does any page that completes once a navigation has happened.
			' The loop also waits for Url to be set.
			While browserClubAU.ReadyState <> WebBrowserReadyState.Complete OrElse
				  browserClubAU.Url Is Nothing OrElse
				  (Not navigatedSinceLogout AndAlso browserClubAU.Url.ToString <> siteUri.ToString AndAlso browserClubAU.Url.ToString <> URLString)

				' Pumping messages is what lets ReadyState, Url and navigatedSinceLogout change
				' while the loop waits.
				Application.DoEvents()

			End While
		Catch ex As Exception
			Throw New Exception("Ошибка при выходе из чата", ex)
		End Try

		browserClubAU.Visible = True

	End Sub

	Private Sub DoAutoLogin(Optional eMailChanged As String = "", Optional passChanged As String = "", Optional uRemember As Boolean = False)

		Me.Cursor = Cursors.WaitCursor
		Application.UseWaitCursor = True

		Try
			' Loads from the database only when both values are empty. If one is supplied, both
			' are used exactly as given.
			If String.IsNullOrEmpty(eMailChanged) AndAlso String.IsNullOrEmpty(passChanged) Then
				LoadAuthData(eMailChanged, passChanged)

			End If

			' Used after LoadUrl to check whether the browser actually stayed on the login page.
			Dim authURL As String = siteUri.ToString & authPageName

			'Инициируем повторную авторизацию, это всё равно явно должно делаться постоянно
			LoadUrl()
			Dim user As UserDS.UserRow = UserBO.GetById(GartaroState.CurrentUser.Id).User(0)

			' With no email, nothing is filled in and the cached credentials are left unchanged.
			If Not String.IsNullOrEmpty(eMailChanged) Then

				If browserClubAU.Url.ToString.Contains(authURL) Then

					' These element ids must match the site's login form. If GetElementById
					' returns Nothing, the resulting exception lands in the Catch below.
					browserClubAU.Document.GetElementById("loginformama-username").InnerText = eMailChanged
					browserClubAU.Document.GetElementById("loginformama-password").InnerText = passChanged

					' The form is submitted automatically only when the stored auto-login flag or
					' uRemember is set. Otherwise the user presses the button.
					If user.club_au_auto_login OrElse uRemember Then

						browserClubAU.Document.All("login-button").InvokeMember("click")

					End If

				End If

				' Cached so that a later ExternalAuthIsSuccess call has both values to persist.
				eMail = eMailChanged
				pass = passChanged

			End If
			Me.Cursor = Cursors.Default
			Application.UseWaitCursor = False

		Catch ex As Exception

			' Every failure, including those wrapped by LoadUrl and Logout, ends here: the cursor
			' is restored and nothing is reported.
			Me.Cursor = Cursors.Default
			Application.UseWaitCursor = False

		End Try
	End Sub

#Region "Drag&Drop"

	''' <summary>
	''' Левая кнопка мышки над формой:
	''' запоминаем координаты курсора относительно левого верхнего угла формы.
	''' </summary>
	Private Sub lblHeader_MouseDown(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseDown, pnlTop.MouseDown
		' Dragging is allowed only while the form floats.
		is_mousedown = Not withActions
		' Keeps the grab point fixed under the cursor while dragging.
		mouse_offset = New Point(Cursor.Position.X - Me.Location.X, Cursor.Position.Y - Me.Location.Y)
		clickPoint = New Point(Cursor.Position.X, Cursor.Position.Y)
	End Sub

	''' <summary>
	''' X is clamped to the main form here and Y inside SetLocation. For example, with the main form
	''' at X=100 and 800 wide and this form 300 wide, newX=650 gives 950&gt;900, so X becomes 600.
	''' </summary>
	Private Sub lblHeader_MouseMove(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseMove, pnlTop.MouseMove
		If is_mousedown Then
			' Despite its name, this is the main form's left edge.
			Dim screenWidth As Integer = CurrentState.MainForm.Location.X
			Dim newX As Integer = Cursor.Position.X - mouse_offset.X
			Dim newY As Integer = Cursor.Position.Y - mouse_offset.Y

			If newX < screenWidth Then
				SetLocation(screenWidth, newY)
			ElseIf newX + Me.Width > screenWidth + CurrentState.MainForm.Width Then
				SetLocation(screenWidth + CurrentState.MainForm.Width - Me.Width, newY)
			Else
				SetLocation(newX, newY)
			End If
		End If
	End Sub

	''' <summary>
	''' Левая кнопкка мышки отпущена над формой: отменяем Drag&Drop.
	''' </summary>
	Private Sub pnlTop_MouseUp(sender As Object, e As MouseEventArgs) Handles lblHeader.MouseUp, pnlTop.MouseUp
		is_mousedown = False
	End Sub

#End Region

#Region "Closing"

	Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

		' The database is marked closed before closing. The Closed handler then notifies the host.
		SetOpenState(False)

		Me.Cursor = Cursors.Default
		Application.UseWaitCursor = False

		Me.Close()

	End Sub

	Private Sub FormClubAUMessenger_Closed() Handles MyBase.Closed
		Me.Cursor = Cursors.Default
		Application.UseWaitCursor = False

		' withActions tells the host whether the form was docked when it closed.
		RaiseEvent CloseFormEvent(Me, withActions)
	End Sub

#End Region

#Region "Minimalization"

	Private Sub minimizeBtn_Click(sender As Object, e As EventArgs) Handles btnMinimize.Click

		' Toggles between collapsed and expanded. Size equal to MinimumSize is what marks the
		' collapsed state.
		If Me.Size = Me.MinimumSize Then
			MaximizeFormToStandartSize()
		Else
			MinimizeFormWObottomPanel()
		End If

	End Sub

	Private Sub lblHeader_DoubleClick(sender As Object, e As EventArgs) Handles lblHeader.DoubleClick, pnlTop.DoubleClick

		' Double-clicking only expands a collapsed form. It never collapses one.
		If Me.Size = Me.MinimumSize Then
			MaximizeFormToStandartSize()
		End If

	End Sub

	''' <summary>
	''' Keeps the bottom-right corner in place. For example, with initialWidth=400 and a minimum
	''' width of 140, X moves right by 260 before the form shrinks.
	''' </summary>
	Private Sub MinimizeFormWObottomPanel()

		UnsubscribeResize()

		Dim loc As Point = Me.Location
		loc.X += initialWidth - Me.MinimumSize.Width
		loc.Y += initialHeight - Me.MinimumSize.Height

		SetLocation(loc.X, loc.Y)

		Me.Size = Me.MinimumSize

		SubscribeResize()

		btnMinimize.BackgroundImage = iconExpandForm
		btnFormViewType.Visible = False
		btnChangeAuthData.Visible = False

	End Sub

	''' <summary>
	''' The exact inverse of MinimizeFormWObottomPanel: it moves the form back up and left, then
	''' restores initialWidth and initialHeight.
	''' </summary>
	Private Sub MaximizeFormToStandartSize()

		UnsubscribeResize()

		Dim loc As Point = Me.Location
		loc.X -= initialWidth - Me.MinimumSize.Width
		loc.Y -= initialHeight - Me.MinimumSize.Height

		SetLocation(loc.X, loc.Y)

		Me.Size = New Size(initialWidth, initialHeight)

		SubscribeResize()

		btnMinimize.BackgroundImage = iconMinimizeForm
		btnFormViewType.Visible = True
		btnChangeAuthData.Visible = True

	End Sub

	''' <summary>
	''' Attached to Resize, so it runs on every size change while subscribed. It detaches itself
	''' while it adjusts width and location.
	''' </summary>
	Private Sub Me_ResizeEnd(sender As Object, e As EventArgs)
		If Me.Size = Me.MinimumSize Then
			btnMinimize.BackgroundImage = iconExpandForm
			Return
		End If

		UnsubscribeResize()

		' A floating form is trimmed to the main form's width, and its height is saved.
		If Not withActions Then
			ResizeWidth()
			Settings.Instance.AMessengerClubAUHeight = Me.Height
			initialHeight = Settings.Instance.AMessengerClubAUHeight
		End If

		' Docked width 400 with allowance 16 saves 384 and sets initialWidth to 384. Floating
		' width 400 saves 400 and sets initialWidth to 416.
		Settings.Instance.AMessengerClubAUWidth = Me.Width
		If (withActions) Then
			Settings.Instance.AMessengerClubAUWidth -= verticalScrollBarWidth
		End If
		initialWidth = Settings.Instance.AMessengerClubAUWidth

		If Not withActions Then
			initialWidth += verticalScrollBarWidth
		End If

		SubscribeResize()

	End Sub

#End Region

	''' <summary>
	''' Public, so the host can re-clamp the form after the main form moves or resizes. X is clamped
	''' as in dragging, and Y through SetLocation.
	''' </summary>
	Public Sub SnapToMainForm()
		Dim screenWidth As Integer = CurrentState.MainForm.Location.X
		Dim newX As Integer = Me.Location.X
		Dim newY As Integer = Me.Location.Y

		If newX < screenWidth Then
			SetLocation(screenWidth, newY)
		ElseIf newX + Me.Width > screenWidth + CurrentState.MainForm.Width Then
			SetLocation(screenWidth + CurrentState.MainForm.Width - Me.Width, newY)
		Else
			SetLocation(newX, newY)
		End If

		' Re-runs SetLocation at the new position, which applies the vertical clamp again.
		SetLocation(Me.Location.X, Me.Location.Y)
	End Sub

	''' <summary>
	''' Задать Location, убедиться, что всё окно находится на экране
	''' </summary>
	Private Sub SetLocation(x As Integer, y As Integer)

		' Only y is clamped here, so callers clamp x first. With the main form at Y=50 and 600
		' high and this form 200 high, y=500 becomes 450.
		Dim screenHeight As Integer = CurrentState.MainForm.Location.Y
		If y < screenHeight Then

			Me.Location = New Point(x, screenHeight)

		ElseIf y + Me.Height > screenHeight + CurrentState.MainForm.Height Then

			Me.Location = New Point(x, screenHeight + CurrentState.MainForm.Height - Me.Height)

		Else

			Me.Location = New Point(x, y)

		End If

	End Sub

	''' <summary>
	''' Shrinks rather than moves. With the main form at X=100 and 800 wide, a form at X=50 and 300
	''' wide becomes 250 wide at X=100. The width is then capped at the main form's width.
	''' </summary>
	Private Sub ResizeWidth()

		Dim screenWidth As Integer = CurrentState.MainForm.Location.X
		Dim screenWidthSize As Integer = CurrentState.MainForm.Width

		Dim formLeft As Integer = Me.Location.X

		Dim newWidth As Integer
		If formLeft < screenWidth Then
			newWidth = Me.Width - (screenWidth - formLeft)
			' The one-argument overload also trims the height to fit.
			SetLocation(screenWidth)
		ElseIf formLeft + Me.Width > screenWidth + screenWidthSize Then
			newWidth = screenWidth + screenWidthSize - formLeft
			SetLocation(formLeft)
		Else
			newWidth = Me.Width
			SetLocation(formLeft)

		End If

		If newWidth > screenWidthSize Then
			newWidth = screenWidthSize
		End If

		Me.Width = newWidth

	End Sub

	''' <summary>
	''' The vertical counterpart of ResizeWidth: it cuts the height to the main form's bounds and
	''' caps it at the main form's height.
	''' </summary>
	Private Sub SetLocation(x As Integer)

		Dim screenHeight As Integer = CurrentState.MainForm.Location.Y
		Dim screenHeightSize As Integer = CurrentState.MainForm.Height
		Dim formTop As Integer = Me.Location.Y

		Dim newHeight As Integer
		If formTop < screenHeight Then
			newHeight = Me.Height - (screenHeight - formTop)
			Me.Location = New Point(x, screenHeight)
		ElseIf formTop + Me.Height > screenHeight + screenHeightSize Then
			newHeight = screenHeight + screenHeightSize - formTop
			Me.Location = New Point(x, formTop)
		Else
			newHeight = Me.Height
			Me.Location = New Point(x, formTop)

		End If

		If newHeight > screenHeightSize Then
			newHeight = screenHeightSize
		End If

		Me.Height = newHeight

	End Sub

	Private Sub SetMinimumFormSize()

		Dim minimumWidth As Integer = minimumFormSize.Width + verticalScrollBarWidth
		Dim minimumHeight As Integer = minimumFormSize.Height + verticalScrollBarWidth
		Me.MinimumSize = New Size(minimumWidth, minimumHeight)

	End Sub

	''' <summary>
	''' Size converts to Point with Width as X and Height as Y.
	''' </summary>
	Public Function GetMinimumSizeAsPoint() As Point Implements IClubAU.GetMinimumFormSize
		Return CType(Me.MinimumSize, Point)
	End Function

	''' <summary>
	''' Measures the frame by switching the border to Sizable and then None, and takes the
	''' difference in Width. The original style is restored afterwards.
	''' </summary>
	Private Sub IncreaseControlBoxSize()
		Dim prevFormBorderStyle As BorderStyle = Me.FormBorderStyle
		Me.FormBorderStyle = FormBorderStyle.Sizable
		verticalScrollBarWidth = Me.Width
		Me.FormBorderStyle = FormBorderStyle.None
		verticalScrollBarWidth -= Me.Width
		Me.FormBorderStyle = prevFormBorderStyle
	End Sub

	''' <summary>
	''' Public so the host can suspend the handler around its own size changes. Calls must be
	''' paired, because a second AddHandler attaches the handler twice.
	''' </summary>
	Public Sub UnsubscribeResize() Implements IClubAU.UnsubscribeOnStandartResize
		RemoveHandler Me.Resize, AddressOf Me_ResizeEnd
	End Sub

	Public Sub SubscribeResize() Implements IClubAU.SubscribeOnStandartResize
		AddHandler Me.Resize, AddressOf Me_ResizeEnd
	End Sub

	''' <summary>
	''' When undocking, the host is told first and the form is then clamped into the main form. When
	''' docking, the host is told to add it. The new mode is saved to Settings.
	''' </summary>
	Private Sub btnFormViewType_Click(sender As Object, e As EventArgs) Handles btnFormViewType.Click
		If withActions Then
			Dim xWithWindowEdge As Integer = CurrentState.MainForm.Location.X
			RaiseEvent RemoveFormFromRightPanelEvent(Me, New Point(0, 0))

			btnMinimize.Visible = True

			withActions = False

			If Me.Location.X < xWithWindowEdge Then
				SetLocation(xWithWindowEdge, Me.Location.Y)
			ElseIf Me.Location.X + Me.Width > xWithWindowEdge + CurrentState.MainForm.Width Then
				SetLocation(xWithWindowEdge + CurrentState.MainForm.Width - Me.Width, Me.Location.Y)
			Else
				SetLocation(Me.Location.X, Me.Location.Y)
			End If
		Else
			RaiseEvent AddFormToRightPanelEvent(Me)

			btnMinimize.Visible = False
			withActions = True

		End If

		Settings.Instance.AMessengerClubAUOnRightPanel = withActions

		btnFormViewType.BackgroundImage = IIf(withActions, iconUnpinForm, iconPinForm)

		' hide tooltips
		toolTipBtnFormViewType.Hide(btnFormViewType)
		toolTipChangeAuthData.Hide(btnChangeAuthData)

		' The tooltip text is reset to describe the new mode.
		toolTipBtnFormViewType.SetToolTip(btnFormViewType, IIf(withActions, "Вынести в отдельное окно", "Закрепить в правой панели"))
		toolTipChangeAuthData.SetToolTip(btnChangeAuthData, "Изменить логин/пароль")
	End Sub

	''' <summary>
	''' Opens the credential dialog modally. When docked, it is placed next to the button using the
	''' parent's screen coordinates, because Location is then relative to the parent.
	''' </summary>
	Private Sub btnChangeAuthData_Click(sender As Object, e As EventArgs) Handles btnChangeAuthData.Click
		Using changeDataForm As New ClubAuthForm
		If withActions Then
			changeDataForm.StartPosition = FormStartPosition.Manual
			Dim formOnScreenPoint As Point = Me.Parent.PointToScreen(Me.Location)

			changeDataForm.Location = New Point(formOnScreenPoint.X + btnChangeAuthData.Width, formOnScreenPoint.Y + btnChangeAuthData.Location.Y + btnChangeAuthData.Height * 2)
		Else
			changeDataForm.StartPosition = FormStartPosition.CenterParent
		End If
		changeDataForm.ShowDialog()
		End Using
	End Sub

#Region "WebBrowser"

	Private Sub browserClubAU_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles browserClubAU.Navigating
		Me.Cursor = Cursors.WaitCursor
		Application.UseWaitCursor = True
	End Sub

	Private Sub browserClubAU_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs) Handles browserClubAU.Navigated
		' Marks that a navigation finished, which lets Logout's wait loop end on any completed
		' page.
		navigatedSinceLogout = True
		Me.Cursor = Cursors.Default
		Application.UseWaitCursor = False
	End Sub

#End Region

#End Region

End Class

End Namespace
