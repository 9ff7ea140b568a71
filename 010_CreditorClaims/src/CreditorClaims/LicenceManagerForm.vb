' A Windows Forms dialog that lists the licence keys and registration requests returned by
' LicenseService, marks each with an icon for its state, and lets the user add, view, delete,
' renew or attach a support key to one. Each action opens a modal form and then rebuilds the list
' through ShowListOfKeys. Settings.Instance.AStartUpMode decides when the database check and key
' check in FormLicenceManager_Shown runs: at once on Load, or on the first Timer1 tick. It also
' decides what happens on close. SQL tracing is switched off on Load and, depending on the mode,
' switched back on when the form closes.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Partial Class LicenceManagerForm
    Inherits System.Windows.Forms.Form

#Region " Private Members "

    ''' <summary>
    ''' Values are positions in the list view's image list, so their order must match the images;
    ''' ShowListOfKeys picks one per item.
    ''' </summary>
    Private Enum KeyImageIndex As Integer
        Key
        WaitForKey
        PartialKey
    End Enum

    ''' <summary>
    ''' When True, the form is in key-update mode: the new button's wording changes, the compound
    ''' key button is disabled, the first column is narrowed, and only one key may be added.
    ''' </summary>
    Private zIsUpdate As Boolean = False
    ''' <summary>
    ''' Remembers the item last under the pointer so that onMouseMove rebuilds the tooltip only when
    ''' the pointer reaches a different item.
    ''' </summary>
    Private zHoverItem As System.Windows.Forms.ListViewItem

#End Region

#Region " Constructor "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub FormLicenceManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        If Me.zIsUpdate Then
            btnNew.Text = "Новый ключ регистрации..."
        Else
            btnNew.Text = "Новый управляющий..."
        End If

        ' In these two modes the check runs at once, and the timer is stopped so Timer1_Tick
        ' cannot run it a second time.
        If Settings.Instance.AStartUpMode = StartUpMode.ShowManagerAndShowHelp OrElse _
            Settings.Instance.AStartUpMode = StartUpMode.ShowHelpButNotManager Then
            Timer1.Enabled = False
            FormLicenceManager_Shown()
        End If

        GartaroState.SqlTracerOff()

    End Sub

    Private Sub FormLicenceManager_Closed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Closed

        ' Closing leads to one of three outcomes: in ShowHelpButNotManager tracing is turned back
        ' on and the method returns, in ShowManagerButNotHelp the application exits, and in any
        ' other mode tracing is turned back on.
        Me.Dispose()

        If Settings.Instance.AStartUpMode = StartUpMode.ShowHelpButNotManager Then
            GartaroState.SqlTracerOn()
            Exit Sub
        End If

        If Settings.Instance.AStartUpMode = StartUpMode.ShowManagerButNotHelp Then
            Application.Exit()
        Else
            GartaroState.SqlTracerOn()
        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Timer1.Tick

        ' The timer is stopped before anything else, so the check runs at most once even if the
        ' tick handler takes a while.
        Timer1.Enabled = False

        If Settings.Instance.AStartUpMode = StartUpMode.ShowManagerButNotHelp Then
            Me.FormLicenceManager_Shown()
        End If

    End Sub

    ''' <summary>
    ''' Not an event handler: Load or Timer1_Tick calls it, depending on the startup mode.
    ''' </summary>
    Private Sub FormLicenceManager_Shown()

        Me.Cursor = Cursors.WaitCursor
        Try

            ' If the database check fails, the form stays open only when the status is WorkDB or
            ' NeefRollback; any other status closes it before keys are read.
            If Not GALRIRIX.GARTARO.Data.DB.CheckDatabase() Then
                If GartaroState.GetDBStatus(True) <> GALRIRIX.GARTARO.Data.DB.StatusDB.WorkDB AndAlso _
                    GartaroState.GetDBStatus(True) <> GALRIRIX.GARTARO.Data.DB.StatusDB.NeefRollback Then
                    Me.Close()
                    Exit Sub
                End If
            End If

            ShowListOfKeys()

            If Me.zIsUpdate Then
                btnCompoundKey.Enabled = False
                ColumnHeader1.Text = ""
                ColumnHeader1.Width = 20
                ColumnHeader2.Width = Me.lbLicence.Width - ColumnHeader1.Width - 25
            End If

            ' Or evaluates both sides. An empty list or inactive support opens the registration
            ' wizard straight away.
            If lbLicence.Items.Count = 0 Or Not LicenseService.IsSupportActive Then
                btnNew_Click(btnNew, EventArgs.Empty)
            End If

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub SetButtonsEnabled()

        ' In update mode New is disabled as soon as one key is listed. Outside WorkDB, New is
        ' always disabled.
        If GartaroState.GetDBStatus(True) <> GALRIRIX.GARTARO.Data.DB.StatusDB.WorkDB OrElse (Me.zIsUpdate AndAlso lbLicence.Items.Count > 0) Then
            btnNew.Enabled = False
        Else
            btnNew.Enabled = True
        End If

        btnDelete.Enabled = GartaroState.GetDBStatus(True) = GALRIRIX.GARTARO.Data.DB.StatusDB.WorkDB
        bttnApplySupportKey.Enabled = (lbLicence.Items.Count > 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. Each item's Tag holds its LicenseInfo, which the button
    ''' handlers and the tooltip read back.
    ''' </summary>
    Private Sub ShowListOfKeys()

        lbLicence.BeginUpdate()
        lbLicence.Items.Clear()

        Dim aKeys As ArrayList = LicenseService.GetLicenseList(True)

        For Each key As LicenseInfo In aKeys
            Dim lItem As ListViewItem = lbLicence.Items.Add(key.FullName)
            lItem.Tag = key
            lItem.SubItems.Add(key.KeyState)
            ' Index 1 (WaitForKey) is the default and stays for keys that are not registered.
            lItem.ImageIndex = 1
            ' A registered trial shows PartialKey while unexpired and WaitForKey once expired. A
            ' registered full key shows Key while support is current and PartialKey once support
            ' has expired.
            If key.IsRegistered AndAlso key.IsTrial Then
                lItem.ImageIndex = CInt(IIf(Not key.IsExpired, KeyImageIndex.PartialKey, KeyImageIndex.WaitForKey))
            End If
            If key.IsRegistered AndAlso Not key.IsTrial Then
                lItem.ImageIndex = CInt(IIf(Not key.IsSupportExpired, KeyImageIndex.Key, KeyImageIndex.PartialKey))
            End If
        Next key

        ' Selecting the first item gives the selection-based buttons and the tooltip a target.
        If lbLicence.Items.Count > 0 Then
            lbLicence.Items(0).Selected = True
        End If

        lbLicence.EndUpdate()

        SetButtonsEnabled()

    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnNew.Click

        ' Shows the wizard repeatedly. Activation closes this form. If support is still inactive,
        ' OK shows the wizard again and Cancel ends the application. Otherwise the loop ends and
        ' the list is reloaded.
        Do

            ' ReSharper disable RedundantObjectCreation
            Dim regWizard As New ManagerSearchForm2(ManagerSearchForm2.SearchPage.Full, False)
            ' ReSharper restore RedundantObjectCreation
            regWizard.ShowDialog()

            If LicenseService.IsActivated Then
                Me.Close()
                Exit Sub
            End If

            If Not LicenseService.IsSupportActive Then
                If Alert.OkCancel(Nothing, _
                    "Для продолжения работы необходимо активировать рабочее место. Нажмите ОК для продолжения, " & _
                    "либо Отменить для завершения работы.") Then

                    Continue Do

                Else
                    ' Application.Exit returns to this method, so control still falls through to
                    ' Exit Do and the list reload.
                    Application.Exit()
                End If
            End If

            Exit Do

        Loop

        ShowListOfKeys()

    End Sub

    Private Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnView.Click

        ' Details open only for exactly one selected item.
        If lbLicence.SelectedItems.Count = 1 Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Try
                ' ReSharper disable RedundantObjectCreation
                Dim appUser As New LicenceDetailsForm(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
                ' ReSharper restore RedundantObjectCreation
                appUser.ShowDialog()
            Finally
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        End If

    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnDelete.Click

        If lbLicence.SelectedItems.Count = 1 AndAlso _
           Alert.YesNo(Me, "Вы действительно хотите удалить этот регистрационный запрос?") Then

            ' The request is removed by the selected key's FullName.
            LicenseService.DeleteManager(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo).FullName)

            ShowListOfKeys()

        End If

    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnApply.Click

        If lbLicence.SelectedItems.Count > 0 Then
            ' ReSharper disable RedundantObjectCreation
            Dim wForm As New KeyRenewalForm(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
            ' ReSharper restore RedundantObjectCreation
            wForm.ShowDialog()
            ShowListOfKeys()
        End If

    End Sub

    Private Sub lbLicence_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim selectedItemsCount As Integer = lbLicence.SelectedItems.Count
        ' AndAlso keeps SelectedItems(0) from being read when nothing is selected. Delete is
        ' allowed only for a single unregistered entry.
        btnDelete.Enabled = selectedItemsCount = 1 AndAlso Not CType(lbLicence.SelectedItems(0).Tag, LicenseInfo).IsRegistered
        btnView.Enabled = selectedItemsCount = 1
        btnApply.Enabled = lbLicence.Items.Count > 0

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnClose.Click

        ' In other modes this handler does nothing.
        If Settings.Instance.AStartUpMode = StartUpMode.ShowManagerButNotHelp Then
            Me.Close()
        End If

    End Sub

    Private Sub onClickView(ByVal sender As Object, ByVal e As EventArgs)

        ' Routes through the View button's enabled state, so it keeps the same single-selection
        ' rule.
        If btnView.Enabled Then
            btnView_Click(btnView, EventArgs.Empty)
        End If

    End Sub

    Private Sub btnCompoundKey_Click(sender As Object, e As EventArgs) Handles btnCompoundKey.Click

        Dim licenseManager As New LicenseRequestForm()
        licenseManager.ShowDialog(Me)

        ShowListOfKeys()

    End Sub

    Private Sub onClickApplySpportKey(ByVal sender As Object, ByVal e As EventArgs) _
        Handles bttnApplySupportKey.Click

        If lbLicence.SelectedItems.Count > 0 Then
            Dim wForm As New SupportActivationForm(CType(lbLicence.SelectedItems(0).Tag, LicenseInfo))
            wForm.ShowDialog()
            ShowListOfKeys()
        End If

    End Sub

    Private Sub onMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lbLicence.MouseMove
        Dim item As ListViewItem = lbLicence.GetItemAt(e.X, e.Y)
        ' The tooltip is hidden and rebuilt only on entering a new item or empty space; on empty
        ' space its text is cleared.
        If Not item Is zHoverItem Then
            toolTipKeyInfo.Hide(lbLicence)
            zHoverItem = item
            If item Is Nothing Then
                toolTipKeyInfo.SetToolTip(lbLicence, "")
            Else
                ' The text describes the first selected key, not the hovered item. With nothing
                ' selected, the previous text stays.
                If lbLicence.SelectedItems.Count > 0 Then
                    Dim currDate As New Date(1900, 1, 1)
                    Dim ak As LicenseInfo = DirectCast(lbLicence.SelectedItems(0).Tag, LicenseInfo)
                    Dim auStr As String = String.Format("АУ: {0}{1}", ak.FullName, Environment.NewLine)
                    ' A support date in year 1900 or earlier counts as never activated, so a
                    ' default Date (year 1) shows "не активирована". Otherwise the date is shown
                    ' after "ЗАКОНЧЕНА" if support has expired, or after "до".
                    Dim supportDateExpValue As String = CStr(IIf(ak.SupportKeyDate.Year <= currDate.Year, _
                                                        "не активирована", _
                                                        String.Format("{0} {1}", CStr(IIf(ak.IsSupportExpired, "ЗАКОНЧЕНА", "до")), ak.SupportKeyDate.Date.ToShortDateString())))
                    Dim supportStr As String = String.Format("Техподдержка: {0}{1}", supportDateExpValue, Environment.NewLine)
                    ' A limit of zero or less is shown as unlimited.
                    Dim napavStr As String = String.Format("Количество предприятий: {0}", CStr(IIf(ak.MaxDeptors > 0, ak.MaxDeptors, "НЕОГРАНИЧЕНО")))
                    toolTipKeyInfo.SetToolTip(lbLicence, String.Format("{0}{1}{2}", auStr, supportStr, napavStr))
                End If
            End If
        End If
    End Sub

    Private Sub onClickSupportEmail(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkSupportEmail.LinkClicked
        ' Starts the system's default handler for a mailto link addressed to the configured
        ' support email.
        Process.Start("mailto:" + Settings.Instance.SupportEmail)
    End Sub

#End Region

End Class
End Namespace
