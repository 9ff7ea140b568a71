' Event handlers and helpers for the item edit form. They keep the attachment list's preview in
' step with the selection and a checkbox. They rebuild and owner-draw the debtor bank account
' list, whose trailing create entry opens an account dialog. They size and wrap long entries in
' two owner-drawn combo boxes and refill the appointment combo from the selected group. They also
' select or default the price text boxes on focus. Pending attachment edits held by _attachedFile
' are committed in RefreshPreview or rolled back on a cancelled close, and files that could not be
' deleted are reported to the user; Boolean fields pass state between paired Click and LostFocus
' handlers and make two usage statistics fire once.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS.UI
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Debtor.Forms

Namespace CreditorClaims
    Partial Public Class ItemEditForm
        Inherits System.Windows.Forms.Form

#Region "Properties"
#End Region

        ''' <summary>
        ''' Rebuilds the preview area from scratch. It clears the image, disposes the old preview
        ''' host and commits pending attachment changes. It then creates a new host with fixed
        ''' bounds and puts both preview controls back on TabPage1.
        ''' </summary>
        Private Sub RefreshPreview()
            Me.newPreview.Image = Nothing
            ' Disposing a WinForms control also removes it from its parent's Controls, so the old
            ' host leaves the tab before a fresh instance is created below.
            Me.previewHandlerHost.Dispose()

            'To delete files that marked for removal
            If _attachedFile.HaveChanges Then
                ' ApplyChanges returns one message per file it could not handle. An empty list
                ' means no alert is shown.
                Dim err As List(Of String) = _attachedFile.ApplyChanges()
                ' Any failure only informs the user; the refresh still goes on and the new preview
                ' host is created either way.
                If err.Count > 0 Then
                    Dim sbFiles As New StringBuilder
                    For Each fileErr As String In err
                        ' Each failed file becomes its own line: a newline, a dash, a non-breaking
                        ' space and the message. For example, two failures give two lines, each
                        ' starting with a dash.
                        sbFiles.AppendFormat("{0}-{1}{2}", vbNewLine, ChrW(160), fileErr)
                    Next
                    ' In the format string, {1} is the built list and {0} is a line break. The
                    ' list follows the first sentence, and the hint about an open file starts on a
                    ' new line.
                    Alert.Info(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.", vbNewLine, sbFiles.ToString()))

                End If
            End If

            ' The new host gets the same fixed position (206, 48), size 424 by 342 and tab index 1
            ' on every refresh, so its layout does not come from the designer-created instance it
            ' replaces.
            Me.previewHandlerHost = New DocumentPreview.PreviewHandlerHost()
            Me.previewHandlerHost.Location = New System.Drawing.Point(206, 48)
            Me.previewHandlerHost.Name = "previewHandlerHost"
            Me.previewHandlerHost.Size = New System.Drawing.Size(424, 342)
            Me.previewHandlerHost.TabIndex = 1
            ' Both controls are added back because OnPreviewToggled removes them from the tab when
            ' the preview is switched off.
            Me.TabPage1.Controls.Add(Me.newPreview)
            Me.TabPage1.Controls.Add(Me.previewHandlerHost)

        End Sub
#Region "Events"

        ''' <summary>
        ''' Any change of the selected attachment asks UpdatePreviewState to show the newly selected
        ''' file.
        ''' </summary>
        Private Sub RequestPreviewRefresh(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAttachedFiles.SelectedIndexChanged
            Me.UpdatePreviewState()
        End Sub

        ''' <summary>
        ''' Double-clicking an attachment opens it through OpenAttachment.
        ''' </summary>
        Private Sub ValidateSumOnLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAttachedFiles.DoubleClick
            Me.OpenAttachment()
        End Sub

        ''' <summary>
        ''' The checkbox decides whether the preview controls are on the tab. Checking asks
        ''' UpdatePreviewState to show the current selection. Unchecking only removes both controls
        ''' from the tab and does not dispose them, so RefreshPreview can add them again later.
        ''' </summary>
        Private Sub OnPreviewToggled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPredprosmotr.Click
            If cbPredprosmotr.Checked Then
                Me.UpdatePreviewState()
            Else
                TabPage1.Controls.Remove(newPreview)
                TabPage1.Controls.Remove(previewHandlerHost)
            End If
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts on the attachment list, handled when the key is released. The arrow
        ''' keys refresh the preview, Insert adds an attachment and Delete removes one. Every other
        ''' key is ignored.
        ''' </summary>
        Private Sub HandleAccountKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstAttachedFiles.KeyUp
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down
                    Me.UpdatePreviewState()
                Case Keys.Insert
                    Me.AddAttachment()
                Case Keys.Delete
                    Me.RemoveAttachment()
            End Select
        End Sub

        ''' <summary>
        ''' Reacts to a selection in the account combo. The trailing create entry opens the debtor
        ''' account dialog, and any other entry copies its bank name and account number into
        ''' txtName. A Nothing selection does nothing.
        ''' </summary>
        Private Sub EditSelectedAccount(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAccount.SelectedValueChanged
            If Not lstAccount.SelectedItem Is Nothing Then
                ' Only the entry added last by ReloadAccounts has IsCreate set; it carries no data
                ' row, so it must be caught here before the DebtorAccount branch below reads one.
                If DirectCast(lstAccount.SelectedItem, AccountChoice).IsCreate Then

                    Dim bridge As New DebtorAccountBridge
                    ' The dialog gets DebtorAccountData, the same data set whose DeptorAccount
                    ' table is searched below for the account the dialog returns, and it is shown
                    ' modally.
                    Dim accountForm As New FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, _
                                                      bridge, Me.DebtorAccountData, GARTAROState.ManProcId, _
                                                      Me.ProcessId, False)
                    If accountForm.ShowDialog() = DialogResult.OK Then
                        ' The matcher first finds the data row that has the new account's bank
                        ' account id. This must happen before ReloadAccounts replaces every
                        ' AccountChoice, so that the new list entry can then be found by that row.
                        Dim matcher As New BankAccountMatcher
                        matcher.Account = accountForm.DebtorBankAccount
                        matcher.SelectedAccount = Linq.Enumerable.FirstOrDefault(Me.DebtorAccountData.DeptorAccount, AddressOf matcher.MatchesBankAccountId)
                        ReloadAccounts()
                        ' Setting SelectedItem raises SelectedValueChanged again; that nested call
                        ' takes the non-create branch and fills txtName. If no entry matches,
                        ' FirstOrDefault yields Nothing.
                        lstAccount.SelectedItem = Linq.Enumerable.FirstOrDefault(Me._accountItems, AddressOf matcher.MatchesSelectedAccount)
                    Else
                        ' A count above 1 means at least one real account exists besides the
                        ' create entry. Selecting the first one fills txtName through the nested
                        ' event. With only the create entry, the selection stays where it is.
                        If Me.lstAccount.Items.Count > 1 Then Me.lstAccount.SelectedIndex = 0
                    End If
                    ' The dialog is disposed on both outcomes, because a form shown with
                    ' ShowDialog is not disposed when it closes.
                    accountForm.Dispose()

                Else
                    Dim selectedDebtorAccount As DeptorAccountDS.DeptorAccountRow = (DirectCast(Me.lstAccount.SelectedItem, AccountChoice)).DebtorAccount
                    ' The display text is the bank full name, then "р/с", then the account number.
                    ' For example, bank X with account 123 gives "X р/с 123".
                    Me.txtName.Text = String.Format("{0} р/с {1}", selectedDebtorAccount.bank_fullname, selectedDebtorAccount.account)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds _accountItems and the combo from DebtorAccountData.DeptorAccount. It adds one
        ''' entry per row in table order, then a single create entry with no row, so the create
        ''' entry is always last. _accountItems mirrors the combo so that its entries can be
        ''' searched after a reload.
        ''' </summary>
        Private Sub ReloadAccounts()
            Me._accountItems.Clear()
            ' Every row becomes a plain entry with IsCreate False. For example, three accounts
            ' give items 0 to 2, and the create entry lands at index 3.
            For Each dAccount As DeptorAccountDS.DeptorAccountRow In Me.DebtorAccountData.DeptorAccount
                Me._accountItems.Add(New AccountChoice(dAccount, False))
            Next
            Me._accountItems.Add(New AccountChoice(Nothing, True))
            ' The combo is cleared and refilled from _accountItems, so both hold the same objects
            ' in the same order.
            Me.lstAccount.Items.Clear()
            For Each item As AccountChoice In Me._accountItems
                Me.lstAccount.Items.Add(item)
            Next
            ' Index 0 is selected automatically only when a real account exists. Otherwise the
            ' only entry is the create entry, and selecting it would open the account dialog on
            ' its own.
            If Me.SelectFirstOnLoad AndAlso Me.lstAccount.Items.Count > 1 Then Me.lstAccount.SelectedIndex = 0
        End Sub


#End Region

#Region "comboBox"

        ''' <summary>
        ''' Owner-draws account entries. The selected entry is bold and the create entry is blue and
        ''' underlined. Any other entry that is wider than the row is shortened with "..." until it
        ''' fits.
        ''' </summary>
        Private Sub DrawAccountItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstAccount.DrawItem
            e.DrawBackground()
            ' font starts as the event's own font. A bold copy is made only for a selected row,
            ' and the check at the end disposes font only when it is such a copy, never e.Font
            ' itself.
            Dim font As Font = e.Font
            ' A negative index means there is no item to draw, so only the background and focus
            ' rectangle are painted.
            If e.Index >= 0 Then
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    font = New Font(e.Font, FontStyle.Bold)
                End If
                ' The create entry is drawn in full without shortening. Its temporary underlined
                ' font is disposed by the Using block.
                If DirectCast(Me.lstAccount.Items(e.Index), AccountChoice).IsCreate Then
                    Using underlineFont As New Font(font, font.Style Or FontStyle.Underline)
                        e.Graphics.DrawString(Me.lstAccount.Items(e.Index).ToString(), underlineFont, Brushes.Blue, e.Bounds)
                    End Using
                Else
                    ' A separate Graphics from the combo is used for measuring and is disposed
                    ' once drawing is done.
                    Dim graphicsObject As Graphics = Me.lstAccount.CreateGraphics()
                    Dim itemSize As SizeF = graphicsObject.MeasureString(Me.lstAccount.Items(e.Index).ToString(), font)
                    If itemSize.Width > e.Bounds.Width Then
                        Dim itemString As String = Me.lstAccount.Items(e.Index).ToString()
                        ' Each pass keeps all but the last four characters and appends "...".
                        ' After the first pass the text shrinks by one character per pass:
                        ' "ABCDEFGH" becomes "ABCD...", then "ABC...", until the width fits
                        ' e.Bounds.
                        Do While graphicsObject.MeasureString(itemString, font).Width > e.Bounds.Width
                            itemString = Mid(itemString, 1, itemString.Length - 4) & "..."
                        Loop
                        ' Normal entries use e.ForeColor, which the event sets to suit the
                        ' selected or unselected state.
                        Using textBrush As New SolidBrush(e.ForeColor)
                            e.Graphics.DrawString(itemString, font, textBrush, e.Bounds)
                        End Using
                    Else
                        Using textBrush As New SolidBrush(e.ForeColor)
                            e.Graphics.DrawString(Me.lstAccount.Items(e.Index).ToString(), font, textBrush, e.Bounds)
                        End Using
                    End If
                    graphicsObject.Dispose()
                End If
            End If
            If Not font Is e.Font Then font.Dispose()
            ' The focus rectangle is drawn last so it sits on top of the text.
            e.DrawFocusRectangle()
        End Sub

        ''' <summary>
        ''' Draws restriction entries with word wrap. The row is filled with InactiveCaption when
        ''' focused and with Window otherwise. The text goes into a rectangle whose height follows
        ''' the same length bands as MeasureRestrictionItem, so the wrapped lines fill the rows
        ''' reserved for them.
        ''' </summary>
        Private Sub DrawRestrictionItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles comboRestrictionRight.DrawItem
            If e.Index > -1 Then
                Dim text As String = comboRestrictionRight.Items.Item(e.Index).ToString()
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
                Else
                    e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                End If
                ' Bands count characters, not pixels: up to 70 characters gets one row, 71 to 140
                ' two, 141 to 210 three, 211 to 280 four, 281 to 350 five, and anything longer
                ' six. For example, a 150-character entry with ItemHeight 15 is drawn in a
                ' 45-pixel rectangle.
                If text.Length <= 70 Then
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight))
                ElseIf text.Length > 70 AndAlso text.Length <= 140 Then 'все что больше 70 но меньше 140
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 2))
                ElseIf text.Length > 140 AndAlso text.Length <= 210 Then 'все что больше 140 но меньше 210
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 3))
                ElseIf text.Length > 210 AndAlso text.Length <= 280 Then 'все что больше 210 но меньше 280
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 4))
                ElseIf text.Length > 280 AndAlso text.Length <= 350 Then 'все что больше 280 но меньше 350
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 5))
                Else
                    ' Entries longer than 350 characters all share the six-row height, whatever
                    ' their length.
                    e.Graphics.DrawString(text, New Font(Me.comboRestrictionRight.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboRestrictionRight.ItemHeight * 6))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets each entry's height before it is drawn, using the same bands as
        ''' DrawRestrictionItem. WinForms raises this event only when the combo's DrawMode is
        ''' OwnerDrawVariable. For example, a 300-character entry gets five times ItemHeight.
        ''' </summary>
        Private Sub MeasureRestrictionItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles comboRestrictionRight.MeasureItem
            Dim text As String = comboRestrictionRight.Items.Item(e.Index).ToString()
            If text.Length <= 70 Then
                e.ItemHeight = comboRestrictionRight.ItemHeight
            ElseIf text.Length > 70 AndAlso text.Length <= 140 Then 'все что больше 70 но меньше 140
                e.ItemHeight = comboRestrictionRight.ItemHeight * 2
            ElseIf text.Length > 140 AndAlso text.Length <= 210 Then 'все что больше 140 но меньше 210
                e.ItemHeight = comboRestrictionRight.ItemHeight * 3
            ElseIf text.Length > 210 AndAlso text.Length <= 280 Then 'все что больше 210 но меньше 280
                e.ItemHeight = comboRestrictionRight.ItemHeight * 4
            ElseIf text.Length > 280 AndAlso text.Length <= 350 Then 'все что больше 280 но меньше 350
                e.ItemHeight = comboRestrictionRight.ItemHeight * 5
            Else
                ' This height must stay equal to the rectangle used in DrawRestrictionItem, or
                ' wrapped text and row height will differ.
                e.ItemHeight = comboRestrictionRight.ItemHeight * 6
            End If
        End Sub

        ''' <summary>
        ''' Draws appointment entries the same way as DrawRestrictionItem, but with only four bands.
        ''' Any entry over 210 characters gets four rows, whatever its length.
        ''' </summary>
        Private Sub DrawAppointmentItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles comboAppointmentObject.DrawItem
            If e.Index > -1 Then
                Dim text As String = comboAppointmentObject.Items.Item(e.Index).ToString()
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    e.Graphics.FillRectangle(SystemBrushes.InactiveCaption, e.Bounds)
                Else
                    e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                End If
                If text.Length <= 70 Then
                    e.Graphics.DrawString(text, New Font(Me.comboAppointmentObject.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight))
                ElseIf text.Length > 70 AndAlso text.Length <= 140 Then 'все что больше 70 но меньше 140
                    e.Graphics.DrawString(text, New Font(Me.comboAppointmentObject.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 2))
                ElseIf text.Length > 140 AndAlso text.Length <= 210 Then 'все что больше 140 но меньше 210
                    e.Graphics.DrawString(text, New Font(Me.comboAppointmentObject.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 3))
                Else
                    e.Graphics.DrawString(text, New Font(Me.comboAppointmentObject.Font, FontStyle.Regular), Brushes.Black, New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, comboAppointmentObject.ItemHeight * 4))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Heights for appointment entries, matching DrawAppointmentItem: up to 70 characters gets
        ''' one row, 71 to 140 two, 141 to 210 three, and more than that four. For example, a
        ''' 180-character name with ItemHeight 16 gets 48 pixels.
        ''' </summary>
        Private Sub MeasureAppointmentItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles comboAppointmentObject.MeasureItem
            Dim text As String = comboAppointmentObject.Items.Item(e.Index).ToString()
            If text.Length <= 70 Then
                e.ItemHeight = comboAppointmentObject.ItemHeight
            ElseIf text.Length > 70 AndAlso text.Length <= 140 Then 'все что больше 70 но меньше 140
                e.ItemHeight = comboAppointmentObject.ItemHeight * 2
            ElseIf text.Length > 140 AndAlso text.Length <= 210 Then 'все что больше 140 но меньше 210
                e.ItemHeight = comboAppointmentObject.ItemHeight * 3
            Else
                e.ItemHeight = comboAppointmentObject.ItemHeight * 4
            End If
        End Sub

        ''' <summary>
        ''' Refills comboAppointmentObject with the list of object types for the group currently
        ''' selected in comboGroups.
        ''' </summary>
        Public Sub UpdateAppointmentOptions()
            ' Variable mode makes MeasureAppointmentItem run, so long type names get rows of
            ' several lines.
            comboAppointmentObject.DrawMode = DrawMode.OwnerDrawVariable

            ' Leading spaces are trimmed before matching. Only four group texts are matched, and
            ' any other group leaves the current list as it is. Each list starts with an empty
            ' string as a blank choice.
            Dim s As String = LTrim(comboGroups.SelectedItem.ToString)
            Select Case s
                Case "Земельный участок"
                    ' The land-plot and isolated-premises groups disable cmbAssestTag. The
                    ' buildings and structures cases leave it unchanged.
                    Me.cmbAssestTag.Enabled = False
                    comboAppointmentObject.Items.Clear()
                    comboAppointmentObject.Items.AddRange(New Object() {"", "Земельный участок", "Земельный участок сельскохозяйственного назначения", "Земельный участок для ведения товарного сельского хозяйства", "Земельный участок для ведения подсобного сельского хозяйства", "Земельный участок для ведения сельского хозяйства в исследовательских целях", "Земельный участок для ведения сельского хозяйства в учебных целях", "Земельный участок для ведения крестьянского (фермерского) хозяйства", "Земельный участок для огородничества", "Земельный участок для сенокошения и выпаса скота", "Земельный участок под служебный надел", "Земельный участок для иных сельскохозяйственных целей", "Земельный участок для ведения личного подсобного хозяйства", "Земельный участок для садоводства", "Земельный участок для индивидуального садоводства", "Земельный участок для коллективного садоводства", "Земельный участок для дачного строительства", "Земельный участок для традиционных народных промыслов", "Земельный участок для ведения охотничьего хозяйства", "Земельный участок для разведения диких животных", "Земельный участок для рыбоводства", "Земельный участок для размещения объектов жилой застройки", "Земельный участок для размещения объектов многоквартирной жилой застройки", "Земельный участок для размещения объектов усадебной застройки", "Земельный участок для размещения объектов многоквартирной жилой застройки с объектами обслуживания", "Земельный участок для размещения объектов усадебной застройки (строительства и обслуживания жилого дома) с объектами обслуживания", "Земельный участок для размещения объектов улично-дорожной сети общего пользования", "Земельный участок для размещения объектов промышленности", "Земельный участок для размещения объектов горнодобывающей промышленности", "Земельный участок для размещения объектов обрабатывающей промышленности", "Земельный участок для размещения объектов транспорта", "Земельный участок для размещения объектов железнодорожного транспорта", "Земельный участок для размещения объектов автомобильного транспорта", "Земельный участок для размещения объектов городского электрического транспорта", "Земельный участок для размещения объектов трубопроводного транспорта", "Земельный участок для размещения объектов внутреннего водного транспорта", "Земельный участок для размещения объектов воздушного транспорта", "Земельный участок для размещения объектов связи", "Земельный участок для размещения объектов энергетики", "Земельный участок для размещения объектов обороны и государственной безопасности", "Земельный участок для размещения объектов иного назначения", "Земельный участок для размещения объектов административного назначения", "Земельный участок для размещения объектов финансового назначения", "Земельный участок для размещения объектов розничной торговли", "Земельный участок для размещения объектов по ремонту и обслуживанию автомобилей (в том числе автомобильных заправочных и газонаполнительных станций)", "Земельный участок для размещения автостоянок и гаражей", "Земельный участок для размещения объектов оптовой торговли, материально-технического и продовольственного снабжения, заготовок и сбыта продукции", "Земельный участок для размещения объектов общественного питания", "Земельный участок для размещения объектов гостиничного назначения", "Земельный участок для размещения объектов здравоохранения и предоставления социальных услуг", "Земельный участок для размещения объектов образования и воспитания", "Земельный участок для размещения объектов научного назначения и научного обслуживания", "Земельный участок для размещения объектов религиозного (культового) назначения", "Земельный участок для размещения мест погребения", "Земельный участок для размещения объектов физкультурно-оздоровительного и спортивного назначения", "Земельный участок для размещения объектов культурно-просветительного и зрелищного назначения", "Земельный участок для размещения объектов бытового обслуживания населения", "Земельный участок для размещения объектов коммунального хозяйства", "Земельный участок для размещения объектов экстерриториального назначения", "Земельный участок для размещения объектов гидрометеорологического назначения", "Земельный участок для размещения объектов неустановленного назначения", "Земельный участок природоохранного назначения", "Земельный участок оздоровительного назначения", "Земельный участок рекреационного назначения", "Земельный участок историко-культурного назначения", "Земельный участок лесохозяйственного назначения", "Земельный участок водохозяйственного назначения", "Земельный участок запаса", "Земельный участок неустановленного назначения"})

                Case "Здания"
                    comboAppointmentObject.Items.Clear()
                    comboAppointmentObject.Items.AddRange(New Object() {"", "Здание", "Здание жилое", "Здание жилое общего назначения", "Здание многоквартирного жилого дома", "Здание блокированного жилого дома", "Здание одноквартирного жилого дома", "Здание жилое специального назначения", "Здание общежития", "Здание спального корпуса школ-интернатов, детских домов", "Здание дома для престарелых и инвалидов", "Памятник исторический, идентифицированный в основном как жилой дом", "Здание нежилое", "Здание специализированное сельскохозяйственного назначения", "Здание специализированное растениеводства", "Здание специализированное животноводства", "Здание специализированное лесохозяйственного назначения", "Здание специализированное для рыбоводства", "Здание специализированное горнодобывающей промышленности", "Здание специализированное для добычи и переработки торфа", "Здание специализированное для добычи нефти и газа", "Здание горнодобывающей промышленности иного назначения", "Здание специализированное обрабатывающей промышленности", "Здание специализированное для производства продуктов питания, включая напитки, и табака", "Здание специализированное для производства текстильных, швейных и кожаных изделий", "Здание специализированное для обработки древесины и производства изделий из дерева, включая мебель", "Здание специализированное для переработки нефти и газа, производства химических веществ, резиновых и пластмассовых изделий, прочих неметаллических минеральных продуктов", "Здание специализированное для производства строительных материалов", "Здание специализированное для металлургического производства и металлообработки", "Здание специализированное для производства машин и оборудования (машиностроения)", "Здание специализированное для производства электротехнического, электронного и оптического оборудования", "Здание специализированное для производства транспортных средств и оборудования", "Здание обрабатывающей промышленности иного назначения", "Здание специализированное транспорта", "Здание специализированное железнодорожного транспорта", "Здание специализированное автомобильного транспорта", "Здание специализированное городского электрического транспорта", "Здание специализированное трубопроводного транспорта", "Здание специализированное внутреннего водного транспорта", "Здание специализированное воздушного транспорта", "Здание специализированное связи", "Здание специализированное энергетики", "Здание специализированное иного назначения", "Здание специализированное для ремонта и технического обслуживания автомобилей (в том числе автомобильные заправочные и газонаполнительные станции)", "Здание специализированное организаций оптовой торговли, материально-технического снабжения и сбыта продукции", "Здание специализированное розничной торговли", "Здание гостиниц, мотелей, кемпингов", "Здание специализированное здравоохранения и предоставления социальных услуг", "Здание специализированное лечебно-санитарного назначения (морг)", "Здание специализированное для общественного питания", "Здание специализированное складов, торговых баз, баз материально-технического снабжения, хранилищ", "Здание специализированное научно-исследовательских, проектных, конструкторских организаций, информационных центров, общественных организаций и государственных архивов", "Здание административно-хозяйственное", "Здание специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Здание специализированное для размещения представительств иностранных государств", "Здание специализированное финансового назначения", "Здание специализированное для образования и воспитания", "Здание специализированное для лечебно-профилактических и санаторно-курортных целей", "Здание специализированное коммунального хозяйства", "Здание специализированное культурно-просветительного и зрелищного назначения", "Здание специализированное религиозного (культового) назначения", "Здание специализированное для ритуально-похоронного обслуживания", "Здание специализированное физкультурно-оздоровительного и спортивного назначения", "Здание специализированное для бытового обслуживания населения", "Здание специализированное для оказания ветеринарных услуг", "Здание специализированное для размещения подразделений по чрезвычайным ситуациям", "Здание специализированное для организации азартных игр", "Здание многофункциональное", "Памятник исторический, идентифицированный в основном как нежилой дом", "Садовый, дачный домик (дача)", "Здание неустановленного назначения"})

                Case "Сооружения"
                    comboAppointmentObject.Items.Clear()
                    comboAppointmentObject.Items.AddRange(New Object() {"", "Сооружение", "Сооружение специализированное сельскохозяйственного назначения", "Сооружение специализированное лесохозяйственного назначения", "Сооружение специализированное для рыбоводства", "Сооружение специализированное горнодобывающей промышленности", "Сооружение специализированное обрабатывающей промышленности", "Сооружение специализированное транспорта", "Сооружение специализированное железнодорожного транспорта", "Сооружение специализированное автомобильного транспорта и автодорожного хозяйства", "Сооружение специализированное городского электрического транспорта", "Сооружение специализированное трубопроводного транспорта", "Сооружение специализированное внутреннего водного транспорта", "Сооружение специализированное воздушного транспорта", "Сооружение специализированное связи", "Сооружение специализированное энергетики", "Сооружение специализированное водохозяйственного назначения", "Сооружение специализированное коммунального хозяйства", "Сооружение специализированное складов, хранилищ", "Сооружение специализированное природоохранного назначения", "Сооружение специализированное оздоровительного назначения", "Сооружение специализированное рекреационного назначения", "Сооружение специализированное историко-культурного назначения", "Сооружение специализированное для культурно-просветительного и зрелищного назначения", "Сооружение специализированное религиозного (культового) назначения", "Сооружение специализированное физкультурно-оздоровительного и спортивного назначения", "Сооружение специализированное научного назначения", "Сооружение специализированное геодезического назначения", "Сооружение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Сооружение специализированное для размещения подразделений по чрезвычайным ситуациям", "Сооружение специализированное гражданской обороны", "Сооружение многофункциональное", "Сооружение неустановленного назначения"})

                Case "Изолированное помещение"
                    Me.cmbAssestTag.Enabled = False
                    comboAppointmentObject.Items.Clear()
                    comboAppointmentObject.Items.AddRange(New Object() {"", "Изолированное помещение", "Помещение, относящееся к жилищному фонду", "Квартира", "Секция (ячейка жилая) общежития", "Жилая комната", "Вспомогательное помещение жилого дома", "Специальное жилое помещение", "Помещение, не относящееся к жилищному фонду", "Производственное помещение", "Административное помещение", "Торговое помещение", "Административно-торговое помещение", "Складское помещение", "Помещение образовательного, воспитательного и научного назначения", "Помещение санитарно-бытового назначения", "Помещение здравоохранения", "Помещение общественного питания", "Помещение коммунального хозяйства", "Помещение для оказания ветеринарных услуг", "Помещение культурно-просветительного и зрелищного назначения", "Помещение физкультурно-оздоровительного и спортивного назначения", "Помещение транспортного назначения", "Вспомогательное (подсобное) помещение, не относящееся к жилищному фонду", "Помещение связи", "Помещение для размещения представительств иностранных государств", "Помещение финансового назначения", "Помещение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел", "Помещение для ритуально-похоронного обслуживания", "Помещение бытового обслуживания населения", "Помещение для размещения подразделений по чрезвычайным ситуациям", "Помещение гражданской обороны", "Помещение для организации азартных игр", "Помещение многофункциональное", "Машино-место", "Помещение неустановленного назначения"})

            End Select

        End Sub

        ''' <summary>
        ''' Returns shortname when it has a value. When it is null or empty, returns ContactFullName
        ''' instead.
        ''' </summary>
        Private Function GetContactDisplayName(ByVal contact As ContactDS.ContactRow) As String
            Dim shortname As String 'ФИО или Наименование полностью
            ' IsshortnameNull is tested first because reading a null column through a typed
            ' DataSet property throws. OrElse keeps the second test from running in that case.
            If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then

                shortname = contact.ContactFullName

            Else
                shortname = contact.shortname

            End If
            GetContactDisplayName = shortname
        End Function

        'показать все форматированные данные при получении-потере фокуса textBox'a
        Private Sub SelectSumOnEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSum.Click
            ' The first click after entering selects all the text, so typing replaces the amount.
            ' _isValidating then stays True, so later clicks place the caret normally until
            ' FormatSumOnLeave clears it.
            If Not _isValidating Then
                Me.txtSum.SelectAll()
            End If
            _isValidating = True
        End Sub

        Private Sub FormatSumOnLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSum.LostFocus
            ' Clearing the flag makes the next click select all again. An empty or all-whitespace
            ' field is reset to zero as formatted by Util.FormatCurrency.
            _isValidating = False
            If Me.txtSum.Text.Trim() = "" Then Me.txtSum.Text = Util.FormatCurrency(0.0)
        End Sub

        Private Sub SelectBalanceOnEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceBalance.Click
            ' Same select-once pattern as txtSum, with _isPhotoLoaded as the flag shared with
            ' FormatBalanceOnLeave.
            If Not _isPhotoLoaded Then
                Me.txtPriceBalance.SelectAll()
            End If
            _isPhotoLoaded = True
        End Sub

        Private Sub FormatBalanceOnLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceBalance.LostFocus
            ' Clears _isPhotoLoaded for the next visit and writes the formatted zero when the box
            ' was left blank.
            _isPhotoLoaded = False
            If Me.txtPriceBalance.Text.Trim() = "" Then Me.txtPriceBalance.Text = Util.FormatCurrency(0.0)
        End Sub

        Private Sub SelectPermanentPriceOnEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPricePermanent.Click
            ' Same select-once pattern, with _isGroupChanged shared with
            ' FormatPermanentPriceOnLeave.
            If Not _isGroupChanged Then
                Me.txtPricePermanent.SelectAll()
            End If
            _isGroupChanged = True
        End Sub

        Private Sub FormatPermanentPriceOnLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPricePermanent.LostFocus
            ' Clears _isGroupChanged for the next visit and writes the formatted zero when the box
            ' was left blank.
            _isGroupChanged = False
            If Me.txtPricePermanent.Text.Trim() = "" Then Me.txtPricePermanent.Text = Util.FormatCurrency(0.0)
        End Sub

        Private Sub SelectEstimationPriceOnEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceEstimation.Click
            ' Same select-once pattern, with _estimationPriceSelected shared with
            ' FormatEstimationPriceOnLeave.
            If Not _estimationPriceSelected Then
                Me.txtPriceEstimation.SelectAll()
            End If
            _estimationPriceSelected = True
        End Sub

        Private Sub FormatEstimationPriceOnLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPriceEstimation.LostFocus
            ' Clears _estimationPriceSelected for the next visit and writes the formatted zero
            ' when the box was left blank.
            _estimationPriceSelected = False
            If Me.txtPriceEstimation.Text.Trim() = "" Then Me.txtPriceEstimation.Text = Util.FormatCurrency(0.0)
        End Sub


        ''' <summary>
        ''' Sends a usage statistic the first time the bidding preparation tab is selected.
        ''' _biddingTabTracked is set before sending and nothing here clears it, so later visits to
        ''' the tab send nothing.
        ''' </summary>
        Private Sub RecordBiddingTabStatistic(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
            If TabControl1.SelectedTab.Equals(TabBiddingPreparation) AndAlso Not Me._biddingTabTracked Then
                Me._biddingTabTracked = True
                ' DirectCast throws if the controller instance is not a MainMenuController.
                DirectCast(GARTAROBaseController.Instance, MainMenuController) _
                    .SendDatamartStatistic(Interop.Datamart.DMStatisticSections.GARTARO_UI_PROPERTIES_ORIGIN_BIDDING_TAB)
            End If
        End Sub

        ''' <summary>
        ''' Entering or clicking the write-off date box both pass it, cast as MaskedTextBox, to
        ''' OnDateMaskChanged.
        ''' </summary>
        Private Sub OnWriteOffDateEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbWriteOffDate.Enter
            OnDateMaskChanged(DirectCast(sender, MaskedTextBox), e)
        End Sub

        Private Sub OnWriteOffDateClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtbWriteOffDate.Click
            OnDateMaskChanged(DirectCast(sender, MaskedTextBox), e)
        End Sub

        ''' <summary>
        ''' Sends the photo checkbox statistic only while _isEditing is False, then sets the flag.
        ''' Further calls send nothing while it stays True.
        ''' </summary>
        Private Sub RecordPhotoStatistic(ByVal action As String)
            If (Not _isEditing) Then
                _isEditing = True
                Dim controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)
                controller.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.GARTARO_UI_PROPERTIES_PHOTO_CHECKBOX)
            End If
        End Sub

        ''' <summary>
        ''' On a cancelled close with pending attachment changes, asks whether to discard them.
        ''' Answering No keeps the form open with the changes intact.
        ''' </summary>
        Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Closing with any other DialogResult, such as OK, skips this check entirely.
            If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
                If _attachedFile.HaveChanges Then
                    If Alert.YesNo(Me, "Изменения на вкладке ""Фотографии"" будут утеряны, продолжить?") Then
                        ' CancelChanges rolls back the pending edits and returns one message per
                        ' file it could not delete.
                        Dim err As List(Of String) = _attachedFile.CancelChanges()
                        ' With no errors the close simply goes ahead.
                        If err.Any Then
                            Dim sbFiles As New StringBuilder
                            For Each fileErr As String In err
                                sbFiles.AppendFormat("{0}-{1}{2}", vbNewLine, ChrW(160), fileErr)
                            Next

                            ' The same one-line-per-file list is shown. Yes closes despite the
                            ' leftover files, and No keeps the form open.
                            Dim answer As Boolean = Alert.YesNo(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.{0}{0}Оставить и закрыть окно?", vbNewLine, sbFiles.ToString()))
                            If Not answer Then
                                ' Because the form stays open, the photo list is rebound first so
                                ' it shows the files as they are after the partial rollback.
                                BindAttachedFiles()
                                e.Cancel = True
                            End If
                        End If
                    Else
                        ' Declining the first question cancels the close, so nothing is rolled
                        ' back.
                        e.Cancel = True
                    End If
                End If
            End If
        End Sub


#End Region

    End Class
End Namespace
