' Shared WinForms helpers that set up file dialogs, build menus from action lists and refresh
' their state, page through forms, show a context menu, send a grid or an HTML string to report
' generation, and place toolbar controls. Menu building and refreshing work as a pair.
' PopulateMenuItems stores each Action in its item's Tag, and UpdateMenuState and the click
' handler later read it back from there. Enabled and checked state come from the SectionController
' passed in, while clicked commands run through the controller singleton.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.Reports
Imports GALRIRIX.GARTARO.Data.ItemListDS
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Reports
Imports Xceed.Grid
Imports Xceed.SmartUI.Controls.ToolBar

Namespace CreditorClaims

	''' <summary>
	''' Holds only Shared members, so callers use it without creating an instance.
	''' </summary>
	Friend NotInheritable Class WinFormsHelpers

		''' <summary>
		''' Настройки диалога сохранеиия файла Xml
		''' </summary>
		Public Shared Function CreateExportDialog(Optional title As String = "Экспорт данных по процедуре") As SaveFileDialog

			' Only the extension, filter, directory restoring and title are set; the caller shows
			' the dialog and is responsible for disposing it.
			Return New SaveFileDialog() With {
				.DefaultExt = "xml",
				.Filter = "Файл xml |*.xml",
				.RestoreDirectory = True,
				.Title = title}

		End Function

		''' <summary>
		''' Некоторые настройки диалога открытия\сохранения
		''' </summary>
		Private Shared Sub SetOpenSaveDialog(ByVal d As FileDialog, ByVal m_filter As String, ByVal m_InitialDirectory As String, ByVal m_RestoreDirectory As Boolean, ByVal m_DefaultExt As String, ByVal m_Title As String)
			' Works for both open and save dialogs because these properties belong to the
			' FileDialog base class.
			d.Filter = m_filter
			d.InitialDirectory = m_InitialDirectory
			d.RestoreDirectory = m_RestoreDirectory
			d.DefaultExt = m_DefaultExt
			d.Title = m_Title
		End Sub

		''' <summary>
		'''  Некоторые настройки диалога открытия
		''' </summary>
		Private Shared Sub SetOpenDialog(ByVal d As OpenFileDialog, ByVal m_multiselect As Boolean, ByVal m_filter As String, ByVal m_InitialDirectory As String, ByVal m_RestoreDirectory As Boolean, ByVal m_DefaultExt As String, ByVal m_Title As String)
			' Multiselect exists only on OpenFileDialog, so it is set here before the settings
			' shared with save dialogs.
			d.Multiselect = m_multiselect
			SetOpenSaveDialog(d, m_filter, m_InitialDirectory, m_RestoreDirectory, m_DefaultExt, m_Title)
		End Sub

		''' <summary>
		''' The Tag declared here hides the inherited one, so a value set through a TaggedMenuItem
		''' reference is read back only through that type.
		''' </summary>
		Public Class TaggedMenuItem
			Inherits MenuItem

			Public Sub New(Title As String)
				MyBase.New(Title)
			End Sub

			Dim _tag As Object
			Public Property Tag() As Object
				Get
					Return Me._tag
				End Get
				Set(ByVal Value As Object)
					Me._tag = Value
				End Set
			End Property

		End Class

		Public Shared Function ShowOpenFileDialog(ByVal m_multiselect As Boolean, ByVal m_filter As String, ByVal m_InitialDirectory As String, ByVal m_RestoreDirectory As Boolean, ByVal m_DefaultExt As String, ByVal m_Title As String) As String()
			' The Using block disposes the dialog on every exit path, including the early returns.
			Using d As New OpenFileDialog()

				SetOpenDialog(d, m_multiselect, m_filter, m_InitialDirectory, m_RestoreDirectory, m_DefaultExt, m_Title)

				' Cancel or any result other than OK returns Nothing, so callers must check for
				' Nothing before indexing the result.
				If d.ShowDialog() <> DialogResult.OK Then Return Nothing

				' A single selection is wrapped in a one-element array so that both branches
				' return String().
				If d.Multiselect = False Then Return {d.FileName}

				Return d.FileNames
			End Using
		End Function


		''' <summary>
		''' Настраивает контекстное меню
		''' </summary>
		Public Shared Sub PopulateMenu(ctx As ToolStripMenuItem, ctrl As SectionController)
			PopulateMenuItems(ctx, ctrl.PopupActions, ctrl)

		End Sub

		''' <summary>
		''' Настраивает контекстное меню
		''' </summary>
		Public Shared Sub PopulateMenuItems(ctx As ToolStripMenuItem, actions As IList, ctrl As SectionController)
			' Clearing first lets the same menu be rebuilt on every call without duplicating
			' items.
			ctx.DropDownItems.Clear()
			Dim converter As New KeysConverter()

			' Nothing entries are skipped, and separator actions become ToolStripSeparator items
			' with no Tag.
			For Each action As Action In actions
				If action Is Nothing Then Continue For
				If action.ActionType = ActionTypes.Separator Then
					ctx.DropDownItems.Add(New ToolStripSeparator())
					Continue For
				End If

				' The Action goes into Tag so that onActionContext and UpdateMenuState can find
				' its command later.
				Dim item = New ToolStripMenuItem(action.Title)
				item.Tag = action

				' Only leaf actions get a shortcut and a click handler; an action with sub-actions
				' becomes a submenu, built by recursing with the same controller.
				If action.SubActions.Count = 0 Then
					If CInt(action.Shortcut) <> 0 Then
						' The shortcut's integer value is turned into a string and parsed back by
						' KeysConverter; a value of 0 means no shortcut.
						item.ShortcutKeys = CType(converter.ConvertFrom(CStr(CInt(action.Shortcut))), Keys)
					End If
					AddHandler item.Click, AddressOf onActionContext
				Else
					PopulateMenuItems(item, action.SubActions, ctrl)
				End If
				item.Enabled = ctrl.EnabledCommand(action.Command)
				ctx.DropDownItems.Add(item)
			Next action

			' This final pass sets Checked as well, which the build loop does not.
			UpdateMenuState(ctx, ctrl)

		End Sub

		''' <summary>
		''' Проходится по элементам меню и включает\выключает их
		''' </summary>
		Public Shared Sub UpdateMenuState(ctx As ToolStripMenuItem, ctrl As SectionController)
			' Only ToolStripMenuItem entries are visited, so separators are passed over.
			For Each menu As ToolStripMenuItem In ctx.DropDownItems.OfType(Of ToolStripMenuItem)()


				If menu.Tag Is Nothing Then Continue For

				Dim action = CType(menu.Tag, Action)
				menu.Checked = ctrl.CheckedCommand(action.Command)
				menu.Enabled = ctrl.EnabledCommand(action.Command)

				' The recursion follows the action tree, matching the submenus built by
				' PopulateMenuItems.
				If action.SubActions.Count > 0 Then
					UpdateMenuState(menu, ctrl)
				End If

			Next menu
		End Sub

		''' <summary>
		''' предыдущая стрница
		''' </summary>
		Public Shared Sub RefreshNavigation(ctrl As GartaroState)
			' Only a FormState has a navigation panel; any other state is left unchanged.
			If TypeOf ctrl Is FormState Then
				CType(ctrl, FormState).FormActionTemplate.m_PanelNavigate.PrevPage()
			End If
		End Sub

		''' <summary>
		''' Следующая
		''' </summary>
		Public Shared Sub ActivateNavigation(ctrl As GartaroState)
			' A FormState moves its navigation panel forward; any other state refreshes the main
			' form's panels instead.
			If TypeOf ctrl Is FormState Then
				CType(ctrl, FormState).FormActionTemplate.m_PanelNavigate.NextPage()
			Else
				ctrl.MainForm.RefreshPanels()
			End If
		End Sub


		''' <summary>
		''' Отображает контекстное меню
		''' </summary>
		Public Shared Sub ShowContextMenuAt(ctx As ContextMenu, ctrl As Control, location As Point)
			' A zero-size label is added as a temporary anchor at the control's right edge. The
			' menu is shown relative to it, and then the label is removed and disposed.
			Dim la As New Label()
			la.Size = New Size(0, 0)
			ctrl.Controls.Add(la)

			' Because the label's width is 0, loc equals ctrl.Width, for example 200 for a control
			' 200 pixels wide.
			Dim loc = ctrl.Width - la.Width
			la.Location = New Point(loc, 0)
			ctx.Show(la, New Point(0, 0))
			ctrl.Controls.Remove(la)
			la.Dispose()
		End Sub


		Private Shared Sub onActionContext(sender As Object, e As EventArgs)
			' The cursor is restored in Finally, and an exception from the command is shown to the
			' user rather than escaping the Click event.
			Cursor.Current = Cursors.WaitCursor
			Try
				Dim item = CType(sender, ToolStripMenuItem)
				If item IsNot Nothing Then
					' The command runs through the controller singleton, not through the
					' SectionController that built the menu.
					GARTAROBaseController.Instance.DoCommand(CType(item.Tag, Action).Command)
				End If
			Catch ex As Exception
				Alert.Error("Ошибка при вызове команды меню", ex)
			Finally
				Cursor.Current = Cursors.Default
			End Try
		End Sub

		''' <summary>
		''' Вывод грида в репорт
		''' </summary>
		Public Shared Sub ExportGridReport(list As GridControl, Optional toWord As Boolean = False)
			Dim context As New CGridContext(list, toWord)

			Dim isView As Boolean = TypeOf list.DataSource Is ItemListDataTable
			' The toWord flag selects both the context mode and the document key passed to the
			' factory.
			Dim document As IDocument = DocumentFactory.TheInstance.Produce(CStr(IIf(toWord, "common::grid_report_word", "common::grid_report")), context)
			Dim generator As New GenerationController(document, False)

			If isView Then context = New CGridContext(list, toWord)
			generator.Generate()
		End Sub

		''' <summary>
		''' Открывается браузер с html в строке html
		''' </summary>
		Public Shared Sub ExportHtmlReport(title As String, content As String)
			' The title and raw HTML are wrapped in CRawHtml and rendered through the fixed
			' html_report_doc document.
			Dim document As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(title, content))
			Dim generator As New GenerationController(document, False)
			generator.Generate()
		End Sub

		''' <summary>
		''' Открывается браузер с html в строке html
		''' </summary>
		Public Shared Sub ExportHtmlReportExtended(title As String, content As String, type As String)
			Dim document As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(title, content))
			' Works like ExportHtmlReport, except that the type string is passed on to
			' GenerationController.
			Dim generator As New GenerationController(document, False, type)
			generator.Generate()
		End Sub

		''' <summary>
		''' Задвигает верхние контролы в зависимости от ширины ToolBar
		''' </summary>
		Public Shared Sub AlignToolBarControls(ctrl As SmartToolBar)
			' Controls are matched by Name; only ComboBoxGroup and LabelGroup are moved.
			For Each c As Control In ctrl.Controls

				Select Case c.Name
					Case "ComboBoxGroup"
						' This centers the control vertically; a 40-pixel toolbar with a 20-pixel
						' combo gives Top 10.
						c.Top = CInt((ctrl.Height - c.Height) / 2)
						c.Left = ctrl.Width - c.Width - 10
					Case "LabelGroup"
						c.Top = CInt((ctrl.Height - c.Height) / 2)
						' The label's Tag holds an Integer offset from the right edge; a toolbar
						' width of 500, label width of 60 and Tag of 130 give Left 300.
						c.Left = ctrl.Width - c.Width - 10 - CType(c.Tag, Integer)
				End Select


			Next c
		End Sub

	End Class

End Namespace
