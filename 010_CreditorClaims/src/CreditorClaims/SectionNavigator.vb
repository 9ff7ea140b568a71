' Opens the screen for whichever work section the main menu currently points at, and keeps single
' reusable instances of two template windows. It also supplies two Xceed grid cell viewers that
' turn string cell values into icons. SetController must store a controller whose view is
' MainForm2 before NavigateToSection runs, because NavigateToSection reads both the section name
' and the host view from that stored controller. Both viewers size cells from one reference image
' and stretch each icon to the row height. TemplateStatusViewer also attaches mouse handlers to
' cells so a shared tooltip explains each status.
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
    ''' <summary>
    ''' Shared singleton reached through Instance. It holds the menu controller that drives section
    ''' navigation and the two lazily created template windows.
    ''' </summary>
    Public Class SectionNavigator
        ''' <summary>
        ''' Stays Nothing until ShowListWindow first creates the form. Later calls reuse this
        ''' reference instead of opening a second window.
        ''' </summary>
        Friend _listWindow As ProcedureTemplateForm = Nothing
        Friend _detailWindow As TemplateListForm = Nothing
        ''' <summary>
        ''' Read by NavigateToSection for the section name and the view passed to every controller
        ''' factory. It stays Nothing until SetController accepts a controller, and dereferencing it
        ''' then throws.
        ''' </summary>
        Public _currentController As MainMenuController
        ''' <summary>
        ''' Created once when the type initializes, so every caller of Instance shares the same
        ''' window references and controller.
        ''' </summary>
        Private Shared _instance As New SectionNavigator

        Public Shared ReadOnly Property Instance() As SectionNavigator
            Get
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Accepts only controllers whose View is a MainForm2. Any other controller is silently
        ''' ignored, and the previously stored one stays in effect.
        ''' </summary>
        Public Sub SetController(ByVal controller As MainMenuController)
            If TypeOf (controller.View) Is MainForm2 Then
                Me._currentController = controller
            End If
        End Sub

        ''' <summary>
        ''' Acts only when the global GARTAROState is a FormState. The section name comes from the
        ''' stored menu controller's state, while the global state supplies ManProcId for the
        ''' MassaSection case.
        ''' </summary>
        Public Sub NavigateToSection()
            Dim am As GartaroState = GARTAROBaseController.Instance.GARTAROState

            If TypeOf am Is FormState Then
                Dim currentStateSection As String = Me._currentController.GARTAROState.CurrentSection
                ' Several section names share one factory. For example, all three Contact names
                ' open ContactLogger and all Assembly names call
                ' AssemblyController.InitializeInstance. A name with no matching Case does
                ' nothing.
                Select Case currentStateSection
                    Case "ActionSection"
                        ActionController.Create(Me._currentController.View)
                    Case "ContactSection"
                        ContactLogger.CreateInstance(Me._currentController.View)
                    Case "ContactSectionByType"
                        ContactLogger.CreateInstance(Me._currentController.View)
                    Case "ContactSectionByProcedure"
                        ContactLogger.CreateInstance(Me._currentController.View)
                    Case "ActionNameSection"
                        ActionController.Create(Me._currentController.View)
                    Case "ActionGroupSection"
                        ActionController.Create(Me._currentController.View)
                    Case "RegistrySection"
                        RegistryClaimController.CreateInstance(Me._currentController.View)
                    Case "RegistryClaimSection"
                        RegistryClaimController.CreateInstance(Me._currentController.View)
                    Case "RegistryCreditorSection"
                        RegistryCreditorController.Create(Me._currentController.View)
                    Case "MailSection"
                        MailController.CreateInstance(Me._currentController.View)
                    Case "MailInSection"
                        MailInControllerHolder.CreateInstance(Me._currentController.View)
                    Case "MailOutSection"
                        Global.Cases.MailOutController.CreateInstance(Me._currentController.View)
                    Case "MailRegistrySection"
                        Global.App.Mail.MailRegistryController.CreateInstance(Me._currentController.View)
                    Case "MailAgreementSection"
                        MailAgreementController.CreateInstance(Me._currentController.View)
                    Case "MailOrderSection"
                        MailOrderController.CreateInstance(Me._currentController.View)
                    Case "MailOtherSection"
                        MailOtherController.CreateInstance(Me._currentController.View)
                    ' Loads the manager procedure for am.ManProcId and inspects only its first
                    ' row. If procedure_id or p_parent_id equals the Stages or PublicPropertySale
                    ' GUID, the personal-item screen opens instead. Example: a procedure whose
                    ' parent is Stages opens PersonalItemController.
                    Case "MassaSection"
                        Dim manProcDs As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(am.ManProcId)
                        If manProcDs.ManagerProcedure.Count > 0 Then
                            If manProcDs.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Stages)) OrElse
                                manProcDs.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Stages)) OrElse
                                manProcDs.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PublicPropertySale)) OrElse
                                manProcDs.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PublicPropertySale)) Then
                                PersonalItemController.Create(Me._currentController.View)
                                ' Leaves the method so the ItemController call below is not also
                                ' made for the same section.
                                Return
                            End If
                        End If
                        ' Reached when the lookup returns no rows or when neither ID matches
                        ' either procedure type.
                        ItemController.CreateInstance(Me._currentController.View)
                    Case "MassaAllSectionByGroup"
                        ItemController.CreateInstance(Me._currentController.View)
                    Case "MassaAllSectionByList"
                        ItemController.CreateInstance(Me._currentController.View)
                    Case "MassaDeptorsPropertySection"
                        MassaDeptorsPropertyController.CreateInstance(Me._currentController.View)
                    Case "FASection"
                        FinancialAnalysisHost.CreateInstance(Me._currentController.View)
                    Case "AccountingSection"
                        AccountingSectionHost.CreateInstance(Me._currentController.View)
                    Case "AccountingSummarySection"
                        AccountingAllController.CreateInstance(Me._currentController.View)
                    Case "AccountingAllSection"
                        AccountingListController.CreateInstance(Me._currentController.View)
                    Case "AccountingIncomeSection"
                        AccountingIncomeController.CreateInstance(Me._currentController.View)
                    Case "AccountingOutcomeSection"
                        AccountingOutcomeController.CreateInstance(Me._currentController.View)
                    Case "AssemblySection"
                        AssemblyController.InitializeInstance(Me._currentController.View)
                    Case "AnalyticsSection"
                        AnalyticsController.CreateInstance(Me._currentController.View)
                    Case "AnalyticsCardIndex"
                        AnalyticsController.CreateInstance(Me._currentController.View)
                    Case "AnalyticsRequestHistory"
                        Global.App.ClipboardParsing.LegalPersonControllerType.CreateInstance(Me._currentController.View)
                    Case "AnalyticsProfile"
                        AnalyticsController.CreateInstance(Me._currentController.View)
                    Case "AnalyticsRequestHistoryWEB"
                        AnalyticsController.CreateInstance(Me._currentController.View)
                    Case "PersonalItemList"
                        PersonalItemController.Create(Me._currentController.View)
                    Case "Auction"
                        AuctionController.CreateInstance(Me._currentController.View)
                    Case "CashOperationsSection"
                        AccountingSectionHost.CreateInstance(Me._currentController.View)
                    Case "AssemblyCreditorSection"
                        AssemblyController.InitializeInstance(Me._currentController.View)
                    Case "AssemblyCommitteeCreditorSection"
                        AssemblyController.InitializeInstance(Me._currentController.View)
                    Case "AssemblyDevelopers"
                        AssemblyController.InitializeInstance(Me._currentController.View)
                    Case "AssemblyWorkerSection"
                        AssemblyController.InitializeInstance(Me._currentController.View)
                    Case "Scheduller"
                        Global.Cases.SchedullerController.CreateInstance(Me._currentController.View)
                    Case "RegistryClaimCurSection"
                        CreditorClaimController.Initialize(Me._currentController.View)
                    Case "RegistryCreditorCurSection"
                        CreditorRegistryController.CreateInstance(Me._currentController.View)
                    Case "RegistryClaimBuildingsSection"
                        RegistryClaimBuildingsController.CreateInstance(Me._currentController.View)
                    Case "RegistryCreditorBuildingsSection"
                        RegistryCreditorBuildingsController.CreateInstance(Me._currentController.View)
                    Case "RegistryObjectBuildingsSection"
                        RegistryObjectBuildingsControllers.CreateInstance(Me._currentController.View)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Creates and shows the form on first use. On later calls it restores a minimized window
        ''' and brings it to the front, so only one list window exists.
        ''' </summary>
        Public Sub ShowListWindow()
            If _listWindow Is Nothing Then
                _listWindow = New ProcedureTemplateForm
                _listWindow.Show()
            Else
                ' Restores a minimized window before selecting it, because selecting alone would
                ' leave it minimized on the taskbar.
                If _listWindow.WindowState = FormWindowState.Minimized Then
                    _listWindow.WindowState = FormWindowState.Normal
                End If
                _listWindow.Select()
            End If

        End Sub
        ''' <summary>
        ''' Same lazy create-or-activate pattern as ShowListWindow, applied to the detail window
        ''' field.
        ''' </summary>
        Public Sub ShowDetailWindow()
            If _detailWindow Is Nothing Then
                _detailWindow = New TemplateListForm
                _detailWindow.Show()
            Else
                If _detailWindow.WindowState = FormWindowState.Minimized Then
                    _detailWindow.WindowState = FormWindowState.Normal
                End If
                _detailWindow.Select()
            End If

        End Sub

        ''' <summary>
        ''' Closes whichever windows have been created. The fields keep their references after
        ''' Close, so the Show methods see them as existing.
        ''' </summary>
        Public Sub CloseWindows()
            If Not _detailWindow Is Nothing Then
                _detailWindow.Close()
            End If
            If Not _listWindow Is Nothing Then
                _listWindow.Close()
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Draws one of three caller-supplied images chosen by a string cell value of "word", "excel"
    ''' or "system".
    ''' </summary>
    Public Class DocumentIconViewer
        Implements ICellViewer

        Private BitListWord As Image = Nothing
        Private BitListExcel As Image = Nothing
        Private BitListApp As Image = Nothing

        Public Sub New(ByVal bitWord As Image, ByVal bitExcel As Image, ByVal bitApp As Image)
            BitListWord = bitWord
            BitListExcel = bitExcel
            BitListApp = bitApp
        End Sub

        ''' <summary>
        ''' Height comes from the Word image whatever the cell holds, so all three icons get the
        ''' same fitted cell size.
        ''' </summary>
        Public Function GetFittedHeight(ByVal cell As Cell, ByVal mode As AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
            Return BitListWord.Height
        End Function

        Public Function GetFittedWidth(ByVal cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
            Return BitListWord.Width
        End Function

        ''' <summary>
        ''' Each icon is drawn at x = 2 with its own width and the full display height. Any string
        ''' returns True even when it matches none of the three names and nothing is drawn.
        ''' Non-string values, including Nothing, return False.
        ''' </summary>
        Public Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean Implements ICellViewer.PaintCellValue
            If TypeOf cell.Value Is String Then

                If cell.Value.ToString = "word" Then
                    e.Graphics.DrawImage(BitListWord, 2, e.DisplayRectangle.Y, BitListWord.Width, e.DisplayRectangle.Height)
                End If

                If cell.Value.ToString = "excel" Then
                    e.Graphics.DrawImage(BitListExcel, 2, e.DisplayRectangle.Y, BitListExcel.Width, e.DisplayRectangle.Height)
                End If

                If cell.Value.ToString = "system" Then
                    e.Graphics.DrawImage(BitListApp, 2, e.DisplayRectangle.Y, BitListApp.Width, e.DisplayRectangle.Height)
                End If

                Return True
            Else
                Return False
            End If
        End Function
    End Class
    ''' <summary>
    ''' Shows a single status icon per cell and a tooltip explaining which template files are
    ''' missing.
    ''' </summary>
    Public Class TemplateStatusViewer
        Implements Xceed.Grid.ICellViewer

        ''' <summary>
        ''' One ToolTip serves every cell this viewer handles. Its text is attached to the whole
        ''' grid control, so it is rewritten each time the pointer enters a cell.
        ''' </summary>
        Private tip As New ToolTip
        Private BitListExp As Image = Nothing
        Private BitListErr As Image = Nothing


        ''' <summary>
        ''' Loads the found and failed icons by file name from IconList once per viewer instance.
        ''' </summary>
        Public Sub New()
            BitListExp = IconList.GetImage("file-D.gif")
            BitListErr = IconList.GetImage("file-F.gif")
        End Sub


        ''' <summary>
        ''' Wires the tooltip handlers here because the grid asks for a fitted height per cell.
        ''' Removing the handlers before adding them keeps exactly one subscription per cell, even
        ''' though this method is called repeatedly.
        ''' </summary>
        Public Function GetFittedHeight(cell As Xceed.Grid.Cell, mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            RemoveHandler CType(cell, VisualGridElement).MouseEnter, AddressOf OpenHandle
            RemoveHandler CType(cell, VisualGridElement).MouseLeave, AddressOf CloseHandle
            AddHandler CType(cell, VisualGridElement).MouseEnter, AddressOf OpenHandle
            AddHandler CType(cell, VisualGridElement).MouseLeave, AddressOf CloseHandle
            Return BitListExp.Height
        End Function


        ''' <summary>
        ''' Width, like height, comes from the found icon, so both status icons share one cell size.
        ''' </summary>
        Public Function GetFittedWidth(cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return BitListExp.Width
        End Function

        Public Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
            If TypeOf cell.Value Is String Then

                If cell.Value.ToString = "ok" Then
                    e.Graphics.DrawImage(BitListExp, 2, e.DisplayRectangle.Y, BitListExp.Width, e.DisplayRectangle.Height)
                End If
                ' The three error states share one icon and differ only in the tooltip text set by
                ' OpenHandle.
                If cell.Value.ToString = "error" Or cell.Value.ToString = "blankerror" Or cell.Value.ToString = "doubleerror" Then
                    e.Graphics.DrawImage(BitListErr, 2, e.DisplayRectangle.Y, BitListErr.Width, e.DisplayRectangle.Height)
                End If
                ' Returns True for every string, including ones that match no status and so draw
                ' nothing. Non-string values return False.
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Sets the grid's tooltip for the entered cell: template found, template missing on disk,
        ''' document blank missing, or both missing. Any other value leaves the previous text and
        ''' active state unchanged.
        ''' </summary>
        Private Sub OpenHandle(sender As Object, e As EventArgs)
            If CType(sender, Cell).Value.ToString = "ok" Then
                tip.SetToolTip(CType(sender, Cell).GridControl, "Шаблон найден")
                tip.Active = True
            End If
            If CType(sender, Cell).Value.ToString = "error" Then
                tip.SetToolTip(CType(sender, Cell).GridControl, "Шаблон не найден на диске")
                tip.Active = True
            End If
            If CType(sender, Cell).Value.ToString = "blankerror" Then
                tip.SetToolTip(CType(sender, Cell).GridControl, "Шаблон бланка документа не найден на диске")
                tip.Active = True
            End If
            If CType(sender, Cell).Value.ToString = "doubleerror" Then
                tip.SetToolTip(CType(sender, Cell).GridControl, "Шаблоны документа и его бланка не найдены на диске")
                tip.Active = True
            End If
        End Sub

        ''' <summary>
        ''' Deactivates the shared tooltip on leave, so a status message does not linger over other
        ''' cells of the same grid.
        ''' </summary>
        Private Sub CloseHandle(sender As Object, e As EventArgs)
            tip.Active = False

        End Sub

    End Class
End Namespace
