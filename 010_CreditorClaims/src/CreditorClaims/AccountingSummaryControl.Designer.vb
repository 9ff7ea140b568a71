Imports System.Drawing.Drawing2D
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
    Partial Class AccountingSummaryControl
        Inherits BaseRegistryContentView

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                RemoveHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf OnCurrentDateChanged

                RemoveHandler pnlChangeBalanceDate.ToFirstDayClick, AddressOf OnDateArrowClick
                RemoveHandler pnlChangeBalanceDate.ToLastDayClick, AddressOf OnDateArrowClick

                RemoveHandler pnlChangeBalanceDate.PreviousMonthClick, AddressOf OnDateArrowClick
                RemoveHandler pnlChangeBalanceDate.NextMonthClick, AddressOf OnDateArrowClick

                RemoveHandler pnlChangeBalanceDate.PreviousDayClick, AddressOf OnDateArrowClick
                RemoveHandler pnlChangeBalanceDate.NextDayClick, AddressOf OnDateArrowClick

                RemoveHandler pnlChangeBalanceDate.ToDateClick, AddressOf OnCalendarClick

                RemoveHandler BalanceViewGrid.Grid.DataSourceChanged, AddressOf OnBalanceDataSourceChanged

                If BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
                    Dim head As ColumnManagerRow = DirectCast(BalanceViewGrid.Grid.FixedHeaderRows(0), ColumnManagerRow)
                    For Each headerCell As Cell In head.Cells
                        RemoveHandler headerCell.MouseEnter, AddressOf OnHeaderCellMouseEnter
                        RemoveHandler headerCell.MouseLeave, AddressOf OnHeaderCellMouseLeave
                        RemoveHandler headerCell.Click, AddressOf OnHeaderCellClick
                    Next
                End If

                filterableGrid.Filter = Nothing
                If (Me.filterableGrid.Grid.Columns("transaction_date") IsNot Nothing) Then
                    RemoveHandler Me.filterableGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf OnDocDateSortDirectionChanged
                End If

                RemoveHandler lnkAccountSummaryFilters.LinkClicked, AddressOf OnFiltersLinkClicked

                RemoveHandler Me.Resize, AddressOf OnControlResize
            End If
            MyBase.Dispose(disposing)
        End Sub


        Private Sub InitializeComponent()

            Me.SuspendLayout()

            AutoScaleMode = AutoScaleMode.Dpi
            AutoScaleDimensions = New Size(96, 96)

            Panel2.Controls.Remove(Me.ContentViewGrid)
            filterableGrid = New FilterableXceedListControl()
            Me.ContentViewGrid = filterableGrid

            Me.PanelBalance = New Panel()
            Me.BalanceViewGrid = New BaseXceedListControl()
            Me.PanelAccountsAllDescriptionLink = New Panel()
            Me.lnkAccountSummaryFilters = New LinkLabel()
            Me.BalanceBorder = New Panel()
            Me.tblBottomHint = New TableLayoutPanel()
            Me.lblStar = New Label()
            Me.lblTblMarkers = New Label()
            Me.linkLabelInstruction = New LinkLabel()
            Me.pnlChangeBalanceDate = New DateNavigator()

            'Panel Grid/Border
            Me.BalanceBorder.Visible = True
            Me.BalanceBorder.Size = New Size(0, 1)
            Me.BalanceBorder.Margin = New Padding(0)
            Me.BalanceBorder.Dock = DockStyle.Bottom
            Me.BalanceBorder.BackColor = Color.Black

            Me.pnlChangeBalanceDate.CurrentDate = Date.Now.Date
            Me.pnlChangeBalanceDate.DateFirst = DateTime.MinValue.Date
            Me.pnlChangeBalanceDate.DateLast = DateTime.MaxValue.Date
            Me.pnlChangeBalanceDate.Font = New System.Drawing.Font("Segoe UI", 8.0!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))

            ' 
            ' pnlChangeBalanceDate
            ' 
            Me.pnlChangeBalanceDate.Margin = New Padding(0)
            Me.pnlChangeBalanceDate.Name = "pnlChangeBalanceDate"
            Me.pnlChangeBalanceDate.Location = New Point(3, 1) 'задаем точку относительно грида
            Me.pnlChangeBalanceDate.ToFirstTooltipText = "переход на начало процедуры"
            Me.pnlChangeBalanceDate.ToLastTooltipText = "переход к дате последней операции"
            AddHandler Me.pnlChangeBalanceDate.ToFirstDayClick, AddressOf OnDateArrowClick
            AddHandler Me.pnlChangeBalanceDate.ToLastDayClick, AddressOf OnDateArrowClick

            AddHandler Me.pnlChangeBalanceDate.PreviousMonthClick, AddressOf OnDateArrowClick
            AddHandler Me.pnlChangeBalanceDate.NextMonthClick, AddressOf OnDateArrowClick

            AddHandler Me.pnlChangeBalanceDate.PreviousDayClick, AddressOf OnDateArrowClick
            AddHandler Me.pnlChangeBalanceDate.NextDayClick, AddressOf OnDateArrowClick
            AddHandler Me.pnlChangeBalanceDate.ToDateClick, AddressOf OnCalendarClick

            ' 
            ' BalanceViewGrid
            ' 
            Me.BalanceViewGrid.BackColor = Color.White
            Me.BalanceViewGrid.ForeColor = SystemColors.Control
            Me.BalanceViewGrid.Dock = DockStyle.Top
            Me.BalanceViewGrid.Name = "BalanceViewGrid"
            Me.BalanceViewGrid.Padding = New Padding(10, 8, 0, 5)
            Me.BalanceViewGrid.TabIndex = 0
            Me.BalanceViewGrid.Margin = New Padding(0)
            Me.BalanceViewGrid.Font = New System.Drawing.Font("Segoe UI", 10.0!)
            Me.BalanceViewGrid.AutoScaleMode = Me.AutoScaleMode
            Me.BalanceViewGrid.AutoScaleDimensions = Me.AutoScaleDimensions
            Me.BalanceViewGrid.ClientSize = New Size(0, 80)

            ' 
            ' BalanceViewGrid.Grid
            ' 
            Me.BalanceViewGrid.Grid.Font = Me.BalanceViewGrid.Font
            Me.BalanceViewGrid.Grid.Padding = New Padding(0)
            Me.BalanceViewGrid.Grid.Margin = New Padding(0)
            Me.BalanceViewGrid.Grid.GridLineColor = Color.FromArgb(225, 225, 225)
            Me.BalanceViewGrid.Grid.GridLineStyle = DashStyle.Solid
            Me.BalanceViewGrid.Grid.ScrollBars = GridScrollBars.Both
            Me.BalanceViewGrid.Grid.SelectionBackColor = Color.FromArgb(225, 225, 225)
            Me.BalanceViewGrid.Grid.DataRowTemplate.CanBeCurrent = False
            Me.BalanceViewGrid.Grid.DataRowTemplate.CanBeSelected = False
            Me.BalanceViewGrid.Grid.Controls.Add(pnlChangeBalanceDate)

            If Me.BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
                Dim head = DirectCast(Me.BalanceViewGrid.Grid.FixedHeaderRows(0), ColumnManagerRow)
                head.Font = New Font("Segoe UI", 8, FontStyle.Underline)
                head.ForeColor = Color.Blue
                head.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent
            End If

            ' Высота строки по умолчанию. Если Font не задан будет такая же.
            Me.BalanceViewGrid.Grid.DataRowTemplate.Height = MeasureGridDefaultRowHeight(Me.BalanceViewGrid.Grid)
            AddHandler Me.BalanceViewGrid.Grid.DataSourceChanged, AddressOf OnBalanceDataSourceChanged

            ' 
            ' PanelBalance
            ' 
            Me.PanelBalance.Dock = DockStyle.Top
            Me.PanelBalance.BackColor = Color.White
            Me.PanelBalance.Name = "PanelBalance"
            Me.PanelBalance.Controls.Add(Me.BalanceViewGrid)
            Me.PanelBalance.Controls.Add(Me.BalanceBorder)


            pnlChangeBalanceDate.BringToFront()

            ' 
            ' lnkAccountSummaryFilters
            ' 
            Me.lnkAccountSummaryFilters.Text = String.Empty
            Me.lnkAccountSummaryFilters.Dock = DockStyle.Fill
            Me.lnkAccountSummaryFilters.Padding = New Padding(0, 5, 0, 0)
            AddHandler Me.lnkAccountSummaryFilters.LinkClicked, AddressOf OnFiltersLinkClicked

            ' 
            ' PanelAccountsAllDescriptionLink
            ' 
            Me.PanelAccountsAllDescriptionLink.Name = "PanelAccountsAllDescriptionLink"
            Me.PanelAccountsAllDescriptionLink.Dock = DockStyle.Bottom
            Me.PanelAccountsAllDescriptionLink.BackColor = Color.White
            Me.PanelAccountsAllDescriptionLink.Size = New Size(0, 30)
            Me.PanelAccountsAllDescriptionLink.Controls.Add(Me.lnkAccountSummaryFilters)
            Me.pnlTop.Controls.Add(Me.PanelBalance)
            Me.pnlTop.Controls.Add(Me.PanelAccountsAllDescriptionLink)

            Me.tblBottomHint.ColumnCount = 3
            Me.tblBottomHint.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 30.0!))
            Me.tblBottomHint.ColumnStyles.Add(New ColumnStyle())
            Me.tblBottomHint.ColumnStyles.Add(New ColumnStyle())
            Me.tblBottomHint.Controls.Add(Me.lblStar, 0, 0)
            Me.tblBottomHint.Controls.Add(Me.lblTblMarkers, 1, 0)
            Me.tblBottomHint.Controls.Add(Me.linkLabelInstruction, 2, 0)
            Me.tblBottomHint.Dock = DockStyle.Fill
            Me.tblBottomHint.Location = New Point(0, 0)
            Me.tblBottomHint.Margin = New Padding(0)
            Me.tblBottomHint.Name = "tblBottomHint"
            Me.tblBottomHint.RowCount = 1
            Me.tblBottomHint.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            Me.tblBottomHint.Size = New Size(1305, 40)
            Me.tblBottomHint.TabIndex = 0

            Me.lblStar.AutoSize = True
            Me.lblStar.Font = New Font("Segoe UI", 15.75!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
            Me.lblStar.Location = New Point(10, 5)
            Me.lblStar.Margin = New Padding(10, 7, 0, 0)
            Me.lblStar.Name = "lblStar"
            Me.lblStar.Size = New Size(20, 25)
            Me.lblStar.TabIndex = 0
            Me.lblStar.Text = "*"

            Me.lblTblMarkers.AutoSize = True
            Me.lblTblMarkers.Font = New Font("Segoe UI", 9.75!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
            Me.lblTblMarkers.Location = New Point(33, 5)
            Me.lblTblMarkers.Margin = New Padding(3, 10, 0, 0)
            Me.lblTblMarkers.Name = "lblTblMarkers"
            Me.lblTblMarkers.Size = New Size(460, 16)
            Me.lblTblMarkers.TabIndex = 1
            Me.lblTblMarkers.Text = "- номер очереди связанного текущего требования, П - расход на процедуру"

            Me.linkLabelInstruction.AutoSize = True
            Me.linkLabelInstruction.Font = New Font("Segoe UI", 10.0!)
            Me.linkLabelInstruction.Name = "linkLabelInstruction"
            Me.linkLabelInstruction.Text = "Инструкция"
            Me.linkLabelInstruction.Margin = New Padding(30, 10, 0, 0)

            Me.pnlBodyBottom.Size = New Size(100, 40)
            Me.pnlBodyBottom.Dock = DockStyle.Bottom
            Me.pnlBodyBottom.Controls.Add(Me.tblBottomHint)

            ' 
            ' Me.ContentViewGrid
            ' 
            Me.ContentViewGrid.Grid.Padding = New Padding(0)
            Me.ContentViewGrid.Grid.Margin = New Padding(0)
            Me.ContentViewGrid.Grid.Font = New System.Drawing.Font("Segoe UI", 10.0!)
            Me.ContentViewGrid.Grid.DataRowTemplate.Font = New Font("Segoe UI", 10.0!)
            Me.ContentViewGrid.Grid.DataRowTemplate.Height = MeasureGridDefaultRowHeight(Me.ContentViewGrid.Grid) ' Высота строки по умолчанию. Если Font не задан будет такая же.
            Me.ContentViewGrid.BackColor = SystemColors.Control
            Me.ContentViewGrid.Dock = DockStyle.Fill
            Me.ContentViewGrid.Location = New Point(0, 0)
            Me.ContentViewGrid.Name = "ContentViewGrid"
            Me.ContentViewGrid.Size = New Size(664, 406)
            Me.ContentViewGrid.TabIndex = 4

            Panel2.Controls.Add(filterableGrid)

            ContentViewToolbar.Margin = New Padding(0, 0, 10, 0)

            AddHandler Me.Resize, AddressOf OnControlResize
            ResumeLayout()

        End Sub

        ''' <summary>Грид операций с возможностью фильтрации строк.</summary>
        Private filterableGrid As FilterableXceedListControl

        Protected WithEvents PanelBalance As Panel

        Protected WithEvents BalanceViewGrid As BaseXceedListControl

        Protected WithEvents PanelAccountsAllDescriptionLink As Panel

        Protected WithEvents lnkAccountSummaryFilters As LinkLabel

        Protected WithEvents BalanceBorder As Panel

        Private WithEvents tblBottomHint As TableLayoutPanel

        Private WithEvents lblStar As Label

        Private WithEvents lblTblMarkers As Label

        Private WithEvents linkLabelInstruction As LinkLabel

        Private WithEvents pnlChangeBalanceDate As DateNavigator

    End Class

End Namespace
