' Implements a toolbar search text box with a column-choice menu button placed just before it in
' the same toolbar. When the box is added to a collection, it also inserts its SearchMenuControl
' into that parent. It paints the menu button itself, to the left of its own bounds. The menu
' holds check items whose Tag is a column name; item_Click keeps one item checked and raises
' SelectItemEvent. The watermark is toggled during painting, based on focus and on _isSearch,
' which marks real search text rather than watermark text.
Imports Xceed.Grid
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI.Controls.MenuBar

Public Class SearchControl
  Inherits TextBoxTool

  ''' <summary>
  ''' Created in the constructor and given this box, so the menu paints with the box's font.
  ''' </summary>
  Public menu As SearchMenuControl

  Public Shadows Event SelectItemEvent()

  Sub New()
    MyBase.New("")

    menu = New SearchMenuControl(Me)
    menu.ToolTipText = "Поиск по столбцу"

    ' Runs before any SetWatermarkText call, so the first watermark is an empty string in the
    ' default Color.
    SetWatermarkVisibility()
  End Sub

#Region "WaterMark"

  Private _isSearch As Boolean = False
  Private _watermarkText As String = String.Empty
  Private _watermarkColor As Color

  Public ReadOnly Property IsWatermark As Boolean
    Get
      ' True only when both the text and the colour match the watermark.
      Return Me.VirtualTextBox.Text = _watermarkText AndAlso Me.VirtualTextBox.ForeColor = _watermarkColor
    End Get
  End Property

  Public ReadOnly Property IsSearch As Boolean
    Get
      Return _isSearch
    End Get
  End Property

  Public ReadOnly Property MinWidth As Integer
    Get
      Return 200
    End Get
  End Property

  Public ReadOnly Property CalculateWidth As Integer
    Get
      ' Total width of the box plus the menu button beside it.
      Return Width + menu.Bounds.Width
    End Get
  End Property

  Public Sub SetIsSearch(value As Boolean)
    _isSearch = value
  End Sub

  ''' <summary>
  ''' The requested width covers box and button together and is clamped to MinWidth first. Example:
  ''' 150 with a 24-wide button becomes 200, so the box gets 176.
  ''' </summary>
  Public Sub SetWidth(width As Integer)
    If width < MinWidth Then
      width = MinWidth
    End If

    Me.Width = width - menu.Bounds.Width
  End Sub

  Protected Overrides Sub OnAddedToCollection(e As EventArgs)
    ' The menu is added to the same parent and placed at this box's index, so it sits in front of
    ' the box. SetIndex keeps the same order, with the menu at idx and the box at idx + 1.
    Me.ParentSmartControl.Items.Add(menu)
    menu.Index = Me.Index

    MyBase.OnAddedToCollection(e)
  End Sub

  Public Sub AddItem(text As String, tag As String)
    Dim item As New CheckMenuItem(text)
    item.Tag = tag
    AddHandler item.Click, AddressOf item_Click
    menu.Items.Add(item)

    ' The first item added while nothing is checked is clicked at once, so a selection exists as
    ' soon as items exist. After ClearItems, the next AddItem selects again.
    If SelectItemIndex < 0 Then item.DoClick()
  End Sub

  Public Sub ClearItems()
    menu.Items.Clear()
  End Sub

  Private Sub item_Click(sender As Object, e As SmartItemClickEventArgs)
    Dim item As CheckMenuItem = CType(sender, CheckMenuItem)

    ' Every menu item must be a CheckMenuItem, or this cast fails. All items are unchecked before
    ' the clicked one is checked.
    For Each mnIch As CheckMenuItem In menu.Items
      mnIch.Checked = False
    Next

    item.Checked = True
    RaiseEvent SelectItemEvent()
  End Sub

  Public Sub SetItemCheched(index As Integer)
    ' Goes through the click handler with a Nothing event argument, so it also raises
    ' SelectItemEvent. The index must be in range.
    item_Click(menu.Items(index), Nothing)
  End Sub

  Public ReadOnly Property SelectItemIndex As Integer
    Get
      For Each mnIch As CheckMenuItem In menu.Items
        If mnIch.Checked Then Return mnIch.Index
      Next

      Return -1
    End Get
  End Property

  Public ReadOnly Property SelectItemName As String
    Get
      Dim Index As Integer = SelectItemIndex
      If Index >= 0 Then
        ' The Tag holds the column name given to AddItem.
        Return CStr(menu.Items(Index).Tag)
      End If

      Return ""
    End Get
  End Property

  Public Sub SetWatermarkText(watermark As String, color As Color)
    _watermarkText = watermark
    _watermarkColor = color
  End Sub

  Private Sub SetWatermarkVisibility()
    ' Restoring the watermark also marks the box as not searching.
    _isSearch = False
    VirtualTextBox.ForeColor = _watermarkColor
    VirtualTextBox.Text = _watermarkText
  End Sub

  Private Sub HideWatermark()
    VirtualTextBox.Text = String.Empty
    VirtualTextBox.ForeColor = Color.Black
    _isSearch = True
  End Sub

#End Region

  Public Sub SetIndex(idx As Integer)
    menu.Index = idx
    Me.Index = idx + 1
  End Sub

  Protected Overrides Sub PaintForeground(e As SmartItemPaintEventArgs)
    ' Focus when painting decides the watermark. A focused box still showing the watermark is
    ' cleared to black text. An unfocused, empty box gets the watermark back.
    If Me.Focused Then
      If Not IsSearch Then
        HideWatermark()
      End If
    Else
      If VirtualTextBox.Text = String.Empty Then
        SetWatermarkVisibility()
      End If
    End If

    MyBase.PaintForeground(e)

    ' The button area starts one button-width left of this box and is 4 pixels wider than the
    ' menu's bounds.
    Dim rec As New Rectangle(e.Bounds.X - menu.Bounds.Width, e.Bounds.Y, menu.Bounds.Width + 4, menu.Bounds.Height)
    menu.PaintButton(rec, e, Me.Font)
  End Sub

  Public Class SearchMenuControl
    Inherits MenuTool

    Private smartItem As TextBoxTool

    Sub New(txtBox As TextBoxTool)
      MyBase.New()
      MyBase.FitHeightToLayout = True

      smartItem = txtBox
    End Sub

    Public Sub PaintButton(recPaint As Rectangle, e As SmartItemPaintEventArgs, f As Font)
      ' The face is the font height plus 7, centred vertically. Example: a 13-pixel font gives 20,
      ' which sits 2 pixels down in a 24-high area.
      Dim height As Integer = f.Height + 7
      Dim y As Integer = recPaint.Y + (recPaint.Height - height) \ 2
      Dim rec As New Rectangle(recPaint.X, y, recPaint.Width, height)
      e.SmartPaint.DrawThemePart(UIStyle.ThemePart.ToolBarItemFace, rec)

      Dim recWindow As New Rectangle((rec.X + 1), (rec.Y + 1), rec.Width, (rec.Height - 2))
      e.Graphics.FillRectangle(SystemBrushes.Window, recWindow)

      ' A 5-pixel-wide theme part is drawn at x + 19, to the right of the icon drawn at x + 5.
      Dim recButton As New Rectangle((rec.X + 19), (rec.Y + 1), 5, (rec.Height - 2))
      e.SmartPaint.DrawThemePart(UIStyle.ThemePart.Min, recButton)

      Dim searchImage As Image = IconList.GetImage("control_search.png")
      e.Graphics.DrawImage(IconList.GetImage("control_search.png"), rec.X + 5, rec.Y + (rec.Height - searchImage.Height) \ 2)
    End Sub

    Protected Overrides Sub PaintForeground(e As SmartItemPaintEventArgs)
      Dim rec As New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width + 4, e.Bounds.Height)
      PaintButton(rec, e, smartItem.Font)
    End Sub

    Protected Overrides Function CalculateSize(graphics As Graphics, font As Font, format As StringFormat) As Size
      Dim baseSize As Size = MyBase.CalculateSize(graphics, font, format)
      ' The width is fixed at 24 whatever the base calculation gives; only the base height is
      ' kept.
      baseSize = New Size(24, baseSize.Height)

      Return baseSize
    End Function
  End Class

End Class
