' Shows a debtor's bank cards in a grid and passes the user's card actions to a CardController as
' named commands. The constructor stores the debtor, procedure and manager-procedure ids on a
' CardState. In enterprise mode it also looks up the project group that the permission checks use.
' On load, the grid columns are built from saved user settings or from defaults, the debtor's
' cards are fetched and bound, and the transfer-certificate button appears only for bankruptcy
' procedures. Grid selection events keep the state's current card and selected rows in step with
' which buttons are enabled and what they say.
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DataClasses
Imports GALRIRIX.GARTARO.Common.Extentions.FormExtension
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission


Namespace CreditorClaims
Public Class DebtorCardsForm
    Implements IView


    ''' <summary>
    ''' SetupCardColumns fills this and LoadCardGrid passes it to DataLoad, so the grid must be
    ''' initialised before it is loaded.
    ''' </summary>
    Public _gridSettings As GALRIRIX.Common.USettings.GridSettings = Nothing
    Public _isReady As Boolean = False
    Private m_Controller As CardController = Nothing
    Private m_State As CardState = Nothing
    Private DebtorBankCardDS As DebtorBankCardDS
    ''' <summary>
    ''' Stays Nothing outside enterprise mode. The button handlers refuse an action after a failed
    ''' permission check only when this is set.
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup = Nothing


#Region " Ctor "


    Public Sub New(ByVal debtorId As Guid, _
                   ByVal procedureID As Guid, _
                   ByVal manprocId As Guid)
        InitializeComponent()
        ' State is created and filled before the controller is built, so the controller is handed
        ' a view whose State already holds the three ids.
        Me.m_State = New CardState(Me)
        Me.m_State.DebtorID = debtorId
        Me.m_State.ProcedureID = procedureID
        Me.m_State.ManProcID = manprocId
        Me.m_Controller = New CardController(Me)
        If GALRIRIX.GARTARO.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(m_State.ManProcID)
        End If
    End Sub

#End Region

#Region " Properties "

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return Me.m_Controller
        End Get
        Set(ByVal Value As IController)
            ' CType throws InvalidCastException if the assigned controller is not a
            ' CardController.
            Me.m_Controller = CType(Value, CardController)
        End Set
    End Property

    Public Property State() As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
        Get
            Return m_State
        End Get
        Set(ByVal Value As IState)
            Me.m_State = CType(Value, CardState)
        End Set
    End Property


#End Region

#Region "Private"
    Private Sub FormDebitCards_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Columns are set up before the data is loaded, because loading needs the _gridSettings
        ' that setup creates. The DPI scaling runs last, after the button visibility is decided.
        InitCardGrid()
        LoadCardGrid()
        Dim procType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(m_State.ProcedureID)
        If procType = DBCommon.ManagerProcedureType.Bankruptcy OrElse procType = DBCommon.ManagerProcedureType.DAndGBankruptcy Then
            btnBankTransferCertificate.Visible = True
        End If
        ScaleForDpi()
    End Sub
    ''' <summary>
    ''' Scales the whole form by the screen's horizontal DPI divided by 96. At 144 DPI the factor is
    ''' 1.5, so every control grows by 1.5 in both directions. AutoScaleMode is switched off first
    ''' so the form does not apply its own scaling on top.
    ''' </summary>
    Private Sub ScaleForDpi()
        Dim scaleFactor As Single = 1.0F
        Dim baseDpi As Single = 96.0F
        Using g = Me.CreateGraphics()
            scaleFactor = g.DpiX / baseDpi
        End Using
        If scaleFactor <> 1.0F Then
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.Scale(New SizeF(scaleFactor, scaleFactor))
        End If
    End Sub

    ''' <summary>
    ''' Fetches the debtor's cards again on every call and rebinds the grid. It then reselects the
    ''' remembered card and sends "Resize" to the controller.
    ''' </summary>
    Public Sub LoadCardGrid()
        DebtorBankCardDS = DebtorBankCardBO.GetByDebtorId(m_State.DebtorID)
        Me.CardGrid.DataLoad(Me._gridSettings, Me.Controller, DebtorBankCardDS.DebtorBankCard, False)
        RefreshCardGrid()
        Me.Controller.DoCommand("Resize")
    End Sub

    ''' <summary>
    ''' With no rows, the block, delete and change buttons are disabled. Otherwise it finds the row
    ''' whose card_id equals CurrentCardID, makes it the only selected row and the current row, and
    ''' scrolls to it. If no row matches, the selection is left as it was.
    ''' </summary>
    Private Sub GridSelectCurrentRow()
        If Me.CardGrid.Grid.DataRows.Count = 0 Then
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
        Else
            For Each row As Xceed.Grid.DataRow In Me.CardGrid.Grid.DataRows
                Dim id As Guid = CType(row.Cells("card_id").Value, Guid)
                If (id = m_State.CurrentCardID) Then
                    Me.CardGrid.Grid.SelectedRows.Clear()
                    Me.CardGrid.Grid.SelectedRows.Add(row)
                    Me.CardGrid.Grid.CurrentRow = row
                    row.BringIntoView()
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub InitCardGrid()
        Me.CardGrid.StartLoading()
        ' Multi-row selection is what lets the plural block and delete commands act on several
        ' cards. The two grid handlers are attached here, and Load calls this method once per
        ' form.
        Me.CardGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        AddHandler Me.CardGrid.Grid.CurrentRowChanged, AddressOf Me.GirdCurrentRowChanged
        AddHandler Me.CardGrid.Grid.SelectedRowsChanged, AddressOf Me.GridSelectedRowsChanged
        SetupCardColumns()
        Me.CardGrid.EndLoading()
    End Sub


    Private Sub SetupCardColumns()

        ' Settings are stored under the key "GridCard". Default columns are built only when the
        ' saved settings hold none, so a saved layout always wins.
        Me._gridSettings = UserSettings.Instance.GetGridSettings("GridCard", "", "")
        If Me._gridSettings Is Nothing Then
            Me._gridSettings = New GALRIRIX.Common.USettings.GridSettings("GridCard", "", "", True)
        End If
        If Me._gridSettings.Columns.Count = 0 Then
            GridHelper.MakeColumn(Me._gridSettings, "card_num", "Номер карты", 206, True)
            GridHelper.MakeDateColumn(Me._gridSettings, "card_exp_date", "Срок действия", 100, True)
            GridHelper.MakeColumn(Me._gridSettings, "bank_name", "Банк", 130, True)
            GridHelper.MakeColumn(Me._gridSettings, "account_num", "Номер счёта", 210, True)
            GridHelper.MakeColumn(Me._gridSettings, "_card_state", "Состояние", 136, True)
            ' card_id is created with zero width. GridSelectCurrentRow reads this cell to find the
            ' current card, so the column has to stay in the settings.
            GridHelper.MakeColumn(Me._gridSettings, "card_id", "Индекс карты", 0, True, False)
            ' Makes the card state the first sort key, in descending order.
            Me._gridSettings.GetColumnSettings("_card_state").SortDirection = Xceed.Grid.SortDirection.Descending
            Me._gridSettings.GetColumnSettings("_card_state").SortIndex = 0
        End If
    End Sub

    Public Sub RefreshCardGrid()
        Me.CardGrid.RefreshView()
        GridSelectCurrentRow()
    End Sub


    Private Sub btnAddDebtorCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDebtorCard.Click
        Try
            ' In enterprise mode, adding a card needs Create permission for the project group;
            ' outside it, AndAlso skips the check. If the check throws, the click is refused only
            ' when a project group exists, otherwise the command still runs. The change, block and
            ' delete handlers follow the same pattern with Update.
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            'Nothing (if _projectGroup = nothing then просто не проверяем свойства)
            If _projectGroup IsNot Nothing Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End Try
        Me.Controller.DoCommand("NewCard")
    End Sub

    Private Sub btnChangeCardData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChangeCardData.Click
        Try
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            'Nothing (if _projectGroup = nothing then просто не проверяем свойства)
            If _projectGroup IsNot Nothing Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End Try
        Me.Controller.DoCommand("CardProperties")
    End Sub

    Private Sub btnBlockCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlockCard.Click
        Dim s As String
        Try
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            'Nothing (if _projectGroup = nothing then просто не проверяем свойства)
            If _projectGroup IsNot Nothing Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End Try
        ' The command depends on the caption that GridSelectedRowsChanged sets. The singular
        ' caption sends BlockCard, and any other caption (the plural one) sends BlockCards, so
        ' editing these captions changes which command is sent. sender.Text is resolved
        ' late-bound.
        s = If(sender.Text = "Заблокировать карту", "BlockCard", "BlockCards")
        Me.Controller.DoCommand(s)
    End Sub

    Private Sub btnDeleteCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteCard.Click
        Try
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            'Nothing (if _projectGroup = nothing then просто не проверяем свойства)
            If _projectGroup IsNot Nothing Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End Try
        Me.Controller.DoCommand("DeleteCard")
    End Sub

    Private Sub btnBankTransferCertificate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBankTransferCertificate.Click

        Try
            If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            'Nothing (if _projectGroup = nothing then просто не проверяем свойства)
            If _projectGroup IsNot Nothing Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End Try

        ' The analytics action is sent before the print command, so it is recorded even if
        ' printing then fails.
        Dim GA As New GALRIRIX.GARTARO.Analytics.GoogleAnalytics()
        GA.SendAction("Печать акта приёма-передачи банк. карты", "Click", "Печать акта приёма-передачи банк. карты")
        Controller.DoCommand("PrintTransferCertificate")
    End Sub

    ''' <summary>
    ''' With no current row it clears CurrentCard and disables the three buttons. Otherwise it maps
    ''' the grid row through its DataRowView to the typed card row. It never re-enables the buttons;
    ''' only GridSelectedRowsChanged does that.
    ''' </summary>
    Private Sub GirdCurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim row As Xceed.Grid.DataRow = CType(Me.CardGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        If row Is Nothing Then
            m_State.CurrentCard = Nothing
            btnBlockCard.Enabled = False
            btnDeleteCard.Enabled = False
            btnChangeCardData.Enabled = False
            Return
        End If
        Dim currentCard As DebtorBankCardDS.DebtorBankCardRow = CType(CType(row.SourceObject, DataRowView).Row, DebtorBankCardDS.DebtorBankCardRow)
        m_State.CurrentCard = currentCard
    End Sub

    Private Sub GridSelectedRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Returns before any data is bound. Block is enabled when at least one selected card has
        ' card_status ACTIVE, delete when at least one row is selected, and change only when
        ' exactly one is. For example, two selected cards with one of them active give plural
        ' captions, block and delete enabled, and change disabled.
        If Me.CardGrid.Grid.DataSource Is Nothing Then Return
        Dim active As Boolean = False
        Dim selectedRows As ArrayList = New ArrayList()
        For Each cardRow As Xceed.Grid.DataRow In CardGrid.Grid.SelectedRows
            ' The row is the one the grid row is bound to, whatever the grid's sorting.
            Dim row As System.Data.DataRow = CType(cardRow.SourceObject, DataRowView).Row
            selectedRows.Add(row)
            If Not active AndAlso row("card_status") = CardStatus.ACTIVE Then
                active = True
            End If
        Next
        If selectedRows.Count > 1 Then
            btnBlockCard.Text = "Заблокировать карты"
            btnDeleteCard.Text = "Удалить карты"
        Else
            btnBlockCard.Text = "Заблокировать карту"
            btnDeleteCard.Text = "Удалить карту"
        End If
        btnBlockCard.Enabled = active
        btnDeleteCard.Enabled = selectedRows.Count > 0
        btnChangeCardData.Enabled = selectedRows.Count = 1
        ' Stores the underlying DataRows, not the grid rows, so the commands get the data rows no
        ' matter how the grid is sorted.
        m_State.SelectedRows = CType(selectedRows, IList)
    End Sub

    Private Sub FormDebtorCards_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Modifiers must equal Control exactly, so Ctrl+Shift+A does not select all. The existing
        ' selection is cleared before every data row is added.
        If e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control Then
            Me.CardGrid.Grid.SelectedRows.Clear()
            For Each row As Xceed.Grid.DataRow In Me.CardGrid.Grid.DataRows
                Me.CardGrid.Grid.SelectedRows.Add(row)
            Next
        End If

    End Sub

#End Region


End Class
End Namespace
