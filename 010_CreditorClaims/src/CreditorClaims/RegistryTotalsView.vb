' Rebuilds the bottom panel of a registry grid section after each interface load: a totals row
' from the queue item named "Всего:", then an icon legend. When settings are saved, it copies a
' queue or registry filter onto the counterpart grid's saved settings. Before data loads, it
' installs a comparer so the default group column sorts in legal queue order instead of
' alphabetically. The shared helpers add left-docked controls, and WinForms lays the last-added
' one leftmost, so rows are built from right to left. Each AddTotalsRow call overwrites the shared
' tooltip text, so hovering any totals label shows the most recent row.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.UIBase
Imports Interop.Datamart

Namespace CreditorClaims
Public Class RegistryTotalsView

	Inherits GridSectionControl

	''' <summary>
	''' Returns the base State as RegistryQueueBase; ShowTotals reads its DataQueues.
	''' </summary>
	Private ReadOnly Property QueueState As RegistryQueueBase
		Get
			Return State
		End Get
	End Property

	''' <summary>
	''' Sets initialization so that only the first BuildLegend call grows the bottom panel.
	''' </summary>
	Sub New()
		pnlBodyBottom.Visible = True
		initialization = True
	End Sub

	Private initialization As Boolean
	''' <summary>
	''' Shared by every instance. It holds the summary for the last totals row built and is read by
	''' ShowTooltip.
	''' </summary>
	Private Shared tooltip_text As String = String.Empty
	''' <summary>
	''' One ToolTip shared by all totals labels, created lazily on the first hover.
	''' </summary>
	Private Shared m_tooltip As ToolTip

	''' <summary>
	''' ShowTotals runs after the base load, so it reads the grid groups as they stand afterwards.
	''' </summary>
	Public Overrides Sub LoadInterface(grid_for_sum As Boolean)
		MyBase.LoadInterface(grid_for_sum)
		ShowTotals()
	End Sub

	Private Sub ShowTotals()
		SuspendLayout()
		' Controls are copied to an array and the panel is cleared before disposing them, so the
		' loop never walks a collection that disposal changes. Disposal fires the Disposed
		' handlers that free the fonts created in AddLegendItem and AddTotalsRow.
		Dim oldControls As Control() = pnlBodyBottom.Controls.Cast(Of Control)().ToArray()
		pnlBodyBottom.Controls.Clear()
		For Each oldControl As Control In oldControls
			oldControl.Dispose()
		Next

		' The total is found by exact name. If no item matches, only the legend is rebuilt.
		Dim iTotal As QueueItem = QueueState.DataQueues.FirstOrDefault(Function(i) i.Name = "Всего:")
		If iTotal IsNot Nothing Then
			AddTotalsRow(pnlBodyBottom, iTotal.Sum, iTotal.Cancel, iTotal.Percent, iTotal.Rest, iTotal.RestPercent, ViewUtils.GetCopyAllGroupText(ContentViewGrid.Grid.Groups))
		End If
		BuildLegend(pnlBodyBottom)
		ResumeLayout()
	End Sub

	Public Overrides Sub OnSettingsSaved()
		' Picks the counterpart grid: "RegistryClaim grid" maps to "RegistryCreditor grid", and
		' any other GridName, including "RegistryCreditor grid", maps to "RegistryClaim grid".
		Dim avaiableGridName As String = IIf(GridName = "RegistryClaim grid", "RegistryCreditor grid", "RegistryClaim grid")
		Dim currentGridSetting = USettings.UserSettings.Instance.GetSafeSectionSettings(GridName, CreditorClaims.GartaroState.UserName)
		Dim avaiableGridSetting = USettings.UserSettings.Instance.GetSafeSectionSettings(avaiableGridName, CreditorClaims.GartaroState.UserName)
		' Runs only when the view has an active filter and the current grid's saved settings hold
		' one.
		If ContentViewState.CurrentFilter IsNot Nothing AndAlso currentGridSetting.Filter IsNot Nothing Then
			' Copies only a filter whose name contains "очеред" or "за реестром", and only if the
			' counterpart has no filter or one of the same kind. A counterpart with any other
			' filter is left as it is.
			If (currentGridSetting.Filter.Name.Contains("очеред") OrElse currentGridSetting.Filter.Name.Contains("за реестром")) AndAlso (avaiableGridSetting.Filter Is Nothing OrElse avaiableGridSetting.Filter.Name.Contains("очеред") OrElse avaiableGridSetting.Filter.Name.Contains("за реестром")) Then
				If avaiableGridSetting.Filter IsNot Nothing Then
					' The counterpart's old filter is deleted before a new one is fetched under
					' the current filter's name.
					USettings.UserSettings.Instance.DeleteFilterSettings(avaiableGridSetting.Filter.Key)
				End If
				Dim avaiableFilter = USettings.UserSettings.Instance.GetSafeFilterSettings(avaiableGridName, ContentViewState.CurrentFilter.Name, CreditorClaims.GartaroState.UserName)
				avaiableGridSetting.Filter = avaiableFilter
				' Emptied so that only the copied parameters remain.
				avaiableGridSetting.Filter.FilterParams.Clear()
				Dim i As Integer = 0
				For Each FilterParamSettings As USettings.FilterParamSettings In currentGridSetting.Filter.FilterParams
					' At most the first two parameters are copied. With three, i reaches 2 on the
					' third pass and the loop exits.
					If i >= 2 Then Exit For
					Dim AvailableFilterParamSettings = avaiableGridSetting.Filter.AddFilterParamSettings(FilterParamSettings.Id)
					AvailableFilterParamSettings.CompareVariant = FilterParamSettings.CompareVariant
					AvailableFilterParamSettings.Value2ToCompare = FilterParamSettings.Value2ToCompare
					AvailableFilterParamSettings.ValueToCompare = FilterParamSettings.ValueToCompare
					i += 1
				Next
			End If
		End If
	End Sub

	Protected Overrides Sub OnBeforeDataLoad()
		' Replaces the default group column's comparer before loading, so groups sort by queue
		' position for the current debtor kind.
		ContentViewGrid.Grid.Columns(DefaultGroupColumn).DataComparer = New QueueOrderComparer(GARTAROState.IsBuilderDeptor)
	End Sub

	''' <summary>
	''' Orders group values by their index in a fixed list of queue names. Values shaped "name –
	''' suffix" are ordered by the part before the separator. Anything else falls back to text
	''' comparison.
	''' </summary>
	Public Class QueueOrderComparer
		Implements IComparer

		Private _isBuilder As Boolean = False

		Public Sub New(isBuilder As Boolean)
			Me._isBuilder = isBuilder
		End Sub

		Private _creditorQueueNames As ArrayList
		''' <summary>
		''' Builds the group names in legal queue order: 1, 2, 10.1–10.4, 3.1–3.4, 41, 42,
		''' 43.1–43.4, 44.1–44.4, 50.1–50.4. The list index is the sort key. It is built once per
		''' comparer, so isBuilder is fixed by the constructor.
		''' </summary>
		Private Function GetCreditorQueueNames(isBuilder As Boolean) As ArrayList
			If _creditorQueueNames Is Nothing Then

				Dim queueNames As New ArrayList
				queueNames.Add(StringUtils.RegistryQueueName(1, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(2, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(10, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(10, 2, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(10, 3, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(10, 4, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(3, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(3, 2, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(3, 3, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(3, 4, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(41, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(42, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(43, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(43, 2, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(43, 3, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(43, 4, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(44, 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(44, 2, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(44, 3, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(44, 4, isBuilder))
				' The 50.1–50.4 names pass the order through CByte, unlike the literal orders
				' above.
				Dim newOrder As Integer = 50
				queueNames.Add(StringUtils.RegistryQueueName(CByte(newOrder), 1, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(CByte(newOrder), 2, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(CByte(newOrder), 3, isBuilder))
				queueNames.Add(StringUtils.RegistryQueueName(CByte(newOrder), 4, isBuilder))
				_creditorQueueNames = queueNames

			End If
			Return _creditorQueueNames

		End Function


		Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
			' Reuses the cached list, so every comparison sees the same order.
			Dim l As ArrayList = GetCreditorQueueNames(_isBuilder)
			' When both values are queue names, their list indexes decide. For example, the name
			' for (10,1) is at index 2 and the one for (3,1) at index 6, so 2.CompareTo(6) is -1
			' and 10.1 sorts before 3.1.
			If l.Contains(x) AndAlso l.Contains(y) Then
				Return l.IndexOf(x).CompareTo(l.IndexOf(y))
			ElseIf (x.ToString.IndexOf(" – ") <> -1) And (y.ToString.IndexOf(" – ") <> -1) Then
				Dim xKey As String = x.ToString.Substring(0, x.ToString.IndexOf(" – "))
				Dim yKey As String = y.ToString.Substring(0, y.ToString.IndexOf(" – "))
				If l.Contains(xKey) AndAlso l.Contains(yKey) Then
					Return l.IndexOf(xKey).CompareTo(l.IndexOf(yKey))
				End If
			End If
			' Used when either value is unknown, when only one has the separator, or when a prefix
			' is not in the list.
			Return String.Compare(CStr(x), CStr(y))
		End Function

	End Class

	''' <summary>
	''' Hands the path to WinAPIWrapper.ShellExecute. Any exception reaches the caller.
	''' </summary>
	Public Shared Sub ShellOpen(path As String)
		Try
			WinAPIWrapper.ShellExecute(path)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub


	''' <summary>
	''' Adds a label and then its icon. Because later left-docked controls sit further left, each
	''' icon shows before its text and each new item shows left of the earlier ones.
	''' </summary>
	Public Shared Sub AddLegendItem(targetPanel As Panel, icon As Image, text As String)
		Dim lHint As Label = New Label() With {.Text = text, .Dock = DockStyle.Left, .Font = New Font("Segoe UI", 9), .ForeColor = System.Drawing.Color.FromArgb(109, 109, 138), .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(0, 0, 6, 0)}
		' Width is fitted to the text. The panel then grows to the tallest item, since BuildLegend
		' creates it at height 0.
		lHint.Width = lHint.PreferredSize.Width
		' The label's Font is created here, so it is freed when the label is disposed.
		AddHandler lHint.Disposed, Sub(s, e) lHint.Font.Dispose()
		targetPanel.Controls.Add(lHint)
		If targetPanel.Height < lHint.PreferredSize.Height Then
			targetPanel.Height = lHint.PreferredSize.Height
		End If
		Dim lImage As New PictureBox() With {.Image = icon, .Dock = DockStyle.Left, .SizeMode = PictureBoxSizeMode.CenterImage}
		lImage.Width = lImage.PreferredSize.Width
		targetPanel.Controls.Add(lImage)
		If targetPanel.Height < lImage.PreferredSize.Height Then
			targetPanel.Height = lImage.PreferredSize.Height
		End If
	End Sub

	''' <summary>
	''' total is the sum, repaid the repaid sum and repaidPercent its percent, outstanding the
	''' outstanding sum and outstandingPercent its percent. groupText is the group text that "Скопировать всё" copies. The totals line is appended to
	''' it after a line break.
	''' </summary>
	Public Shared Sub AddTotalsRow(targetPanel As Panel, total As Decimal, repaid As Decimal, repaidPercent As Decimal, outstanding As Decimal, outstandingPercent As Decimal, groupText As String)
		' Tooltip shown on the total and repaid labels. It leaves out the outstanding part that
		' the copied text includes.
		tooltip_text = String.Format("Итого: {0} руб., погашено {1} руб. ({2}%)", total.ToString("n"), repaid.ToString("n"), StringUtils.GetPercentString(repaidPercent))
		' groupText gains the full totals line and is passed to the "Скопировать всё" link, so the
		' copied text is the groups followed by the totals.
		groupText += vbCrLf & String.Format("Итого: {0} руб., погашено {1} руб. ({2}), не погашено {3} руб. ({4})", total.ToString("n"), repaid.ToString("n"), StringUtils.GetPercentString(repaidPercent), outstanding.ToString("n"), StringUtils.GetPercentString(outstandingPercent))
		Dim lblValue As Label
		Dim pbImage As PictureBox
		Dim lnkLabel As LinkLabel
		Dim lblColor = System.Drawing.Color.FromArgb(199, 77, 76)

		' Added first, so it ends up rightmost. Its click goes to ViewUtils.CopySum_Click and also
		' to OpenStatistics.
		lnkLabel = ViewUtils.GetNewLinkLabel("Скопировать всё", DockStyle.Left, Nothing, lblColor, lblColor, lblColor, 0, ContentAlignment.MiddleLeft, groupText)
		AddHandler lnkLabel.Click, AddressOf ViewUtils.CopySum_Click
		AddHandler lnkLabel.DoubleClick, AddressOf ViewUtils.LinkLabel_DoubleClick
		AddHandler lnkLabel.Click, AddressOf OpenStatistics
		targetPanel.Controls.Add(lnkLabel)

		' Each copy icon carries its amount formatted with "n" (group separators, two decimals)
		' and sits right of the text it belongs to.
		pbImage = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, outstanding.ToString("n"), 0, New Padding(2, 0, 2, 0))
		AddHandler pbImage.Click, AddressOf ViewUtils.CopySum_Click
		AddHandler pbImage.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
		AddHandler pbImage.Click, AddressOf OpenStatistics
		targetPanel.Controls.Add(pbImage)

		' Parentheses and labels are added in reverse, so the row reads "Итого: X руб. , погашено
		' Y руб. (p) , не погашено Z руб. (q)" from left to right.
		lblValue = ViewUtils.GetNewLable(")", DockStyle.Left, Nothing, ContentAlignment.MiddleLeft)
		targetPanel.Controls.Add(lblValue)

		lblValue = ViewUtils.GetNewLable(StringUtils.GetPercentString(outstandingPercent), DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, True)
		targetPanel.Controls.Add(lblValue)

		lblValue = ViewUtils.GetNewLable(String.Format(", не погашено {0} руб. (", outstanding.ToString("n")), DockStyle.Left, Nothing, ContentAlignment.MiddleLeft)
		targetPanel.Controls.Add(lblValue)

		pbImage = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, repaid.ToString("n"), 0, New Padding(2, 0, 2, 0))
		AddHandler pbImage.Click, AddressOf ViewUtils.CopySum_Click
		AddHandler pbImage.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
		AddHandler pbImage.Click, AddressOf OpenStatistics
		targetPanel.Controls.Add(pbImage)

		lblValue = ViewUtils.GetNewLable(")", DockStyle.Left, Nothing, ContentAlignment.MiddleLeft)
		targetPanel.Controls.Add(lblValue)

		lblValue = ViewUtils.GetNewLable(StringUtils.GetPercentString(repaidPercent), DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, True)
		' Only the repaid labels and the total label show the tooltip, matching tooltip_text's
		' content.
		AddHandler lblValue.MouseHover, AddressOf ShowTooltip
		targetPanel.Controls.Add(lblValue)

		lblValue = ViewUtils.GetNewLable(String.Format(", погашено {0} руб. (", repaid.ToString("n")), DockStyle.Left, Nothing, ContentAlignment.MiddleLeft)
		AddHandler lblValue.MouseHover, AddressOf ShowTooltip
		targetPanel.Controls.Add(lblValue)

		pbImage = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, total.ToString("n"), 0, New Padding(2, 0, 2, 0))
		AddHandler pbImage.Click, AddressOf ViewUtils.CopySum_Click
		AddHandler pbImage.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
		AddHandler pbImage.Click, AddressOf OpenStatistics
		targetPanel.Controls.Add(pbImage)

		' This font belongs to the total label alone and is disposed when that label is disposed.
		Dim totalFont As New Font("Segoe UI", 13.25F, FontStyle.Bold)
		lblValue = ViewUtils.GetNewLable(String.Format("Итого: {0} руб.", total.ToString("n")), DockStyle.Left, totalFont, ContentAlignment.MiddleLeft)
		AddHandler lblValue.Disposed, Sub(s, e) totalFont.Dispose()
		AddHandler lblValue.MouseHover, AddressOf ShowTooltip
		targetPanel.Controls.Add(lblValue)
	End Sub

	Private Shared Sub OpenStatistics(sender As Control, e As EventArgs)
		' Each click on the copy link or a copy icon reports a fixed statistics section through
		' the main menu controller.
		DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(CType(238, DMStatisticSections))
	End Sub

	Public Sub BuildLegend(bottomPanel As Panel)
		' Height starts at 0 so that AddLegendItem raises it to the tallest item. The bottom
		' padding adds 3 pixels below.
		Dim legendPanel As Panel = New Panel With {.Dock = DockStyle.Bottom, .Height = 0, .Padding = New Padding(0, 0, 0, 3)}
		AddLegendItem(legendPanel, IconList.GetImage("moved.png"), " – перенесенное")
		AddLegendItem(legendPanel, IconList.GetImage("deleted.png"), " – исключенное")
		AddLegendItem(legendPanel, IconList.GetImage("stoped.png"), " – невключенное")
		AddLegendItem(legendPanel, IconList.GetImage("archive.png"), " – архивное")
		AddLegendItem(legendPanel, IconList.GetImage("linked.png"), " – совместное")

		' The flag is set by the view's constructor and cleared here. The bottom panel therefore grows by
		' the legend height only once per view, not on every ShowTotals reload.
		If initialization Then
			bottomPanel.Height += legendPanel.Height
			initialization = False
		End If
		bottomPanel.Controls.Add(legendPanel)
	End Sub

	''' <summary>
	''' Attaches the current shared tooltip_text to the hovered label. Every label reuses the one
	''' ToolTip instance.
	''' </summary>
	Private Shared Sub ShowTooltip(sender As Label, e As EventArgs)
		If m_tooltip Is Nothing Then
			m_tooltip = New ToolTip()
		End If
		m_tooltip.SetToolTip(sender, tooltip_text)
	End Sub

End Class
End Namespace
