' Shows a drop-down list of settlements matching a name and returns the chosen record's ID to the
' caller. ShowSelector counts the matches first and only then loads them into a SettlementDS. It
' opens the form modally just below the given control and reads SelectedID once the dialog closes.
' On Load the list view gets one row per record, with the record ID kept in each item's Tag.
' GoSettlement, reached by Enter, Escape or double-click, stores that ID or -1 and closes the
' form.
Namespace GALRIRIX.GARTARO.Settlements
Public Class FormFindSettlement
    ''' <summary>
    ''' Внутренняя ссылка на объект класса, в котором размещается таблица найденных нас. пунктов.
    ''' </summary>
    Private DS As SettlementDS
    ''' <summary>
    ''' Result of the dialog; it stays -1 unless GoSettlement takes an ID from a selected item, so
    ''' closing the window any other way also yields -1.
    ''' </summary>
    Private SelectedID As Int64 = -1
    ''' <summary>
    ''' Returns -2 when more than 500 names match, and then no form is shown; 0 when nothing
    ''' matches; -1 when the user cancels or selects nothing; otherwise the ID of the chosen row.
    ''' </summary>
    Friend Shared Function ShowSelector(ByVal AdjustedControl As Control, _
                                        ByVal SettlementName As String) As Int64
        Dim Count As Int64 = SettlementData.SettlementLookup.CountByName(SettlementName)
        If Count > 500 Then
            Return -2
        ElseIf Count > 0 Then
            Dim DS As SettlementDS = SettlementData.SettlementLookup.FindByName(SettlementName)
            Using FormFind As New FormFindSettlement(DS)
                With FormFind
                    ' Puts the form's top-left corner at the control's bottom-left corner in
                    ' screen coordinates; for a control 20 pixels high, that is the screen point
                    ' of its local (0, 20).
                    .DesktopLocation = AdjustedControl.PointToScreen(New Point(0, (AdjustedControl.DisplayRectangle.Height)))
                    .ShowDialog()
                End With
                ' Read after ShowDialog returns but before Using disposes the form.
                Return FormFind.SelectedID
            End Using
        Else
            Return 0
        End If
    End Function
    Private Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Конструктор класса.
    ''' </summary>
    ''' <param name="RS">Данные формы.</param>
    Private Sub New(ByVal RS As SettlementDS)
        ' Chains to the parameterless constructor so the controls exist before the data is stored;
        ' RefreshList runs later, on Load, and needs DS already set.
        Me.New()
        DS = RS
    End Sub

    Private Sub RefreshList(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lvi As ListViewItem
        With lvwSettlement.Items
            For Each SettlementRow As SettlementDS.SettlementsRow In DS.Settlements
                ' Falls back to the short name when no full name is stored.
                If SettlementRow.SettlementFullName = String.Empty Then
                    lvi = .Add(SettlementRow.name)
                Else
                    lvi = .Add(SettlementRow.SettlementFullName)
                End If
                lvi.Tag = SettlementRow.ID
                ' The order of the sub-items fixes indexes 1 to 4, which the tooltip in the
                ' MouseMove handler reads.
                With lvi.SubItems
                    .Add(SettlementRow.RegionFullName)
                    .Add(SettlementRow.SubRegionFullName)
                    .Add(SettlementRow.post_index)
                    .Add(SettlementRow.phone_code)
                End With
            Next
        End With
    End Sub

    ''' <summary>
    ''' Index of the row the tooltip last described, so the text is rebuilt only when the pointer
    ''' reaches a different row.
    ''' </summary>
    Private SelectedIndex As Int32 = -1

    Private Sub lvwSettlement_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwSettlement.MouseMove
        Try
            Dim lvi As ListViewItem = lvwSettlement.GetItemAt(e.X, e.Y)
            If Not (lvi Is Nothing) Then
                If lvi.Index <> SelectedIndex Then
                    SelectedIndex = lvi.Index
                    If ToolTip1.Active Then ToolTip1.Active = False

                    Dim t As New System.Text.StringBuilder
                    ' Builds five lines: name, region, subregion, then the labelled post index and
                    ' phone code; any exception is swallowed by the Catch.
                    t.Append(lvi.Text).Append(vbCrLf) _
                      .Append(lvi.SubItems(1).Text).Append(vbCrLf) _
                      .Append(lvi.SubItems(2).Text).Append(vbCrLf) _
                      .Append("Индекс: ").Append(lvi.SubItems(3).Text).Append(vbCrLf) _
                      .Append("Тел.код: ").Append(lvi.SubItems(4).Text)
                    ToolTip1.SetToolTip(lvwSettlement, t.ToString)
                    ToolTip1.Active = True
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Обработчик нажатий на клавиши.
    ''' </summary>
    ''' <remarks>
    ''' Вторым этапом обрабатывает нажатия на клавиши Esc и Enter
    '''</remarks>
    Private Sub FindSettlement_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Escape cancels with -1; Enter takes the selected row.
        Select Case e.KeyChar
            Case Chr(Keys.Escape)
                GoSettlement(True)
            Case Chr(Keys.Enter)
                GoSettlement()
        End Select
    End Sub

    Private Sub lvwSettlement_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSettlement.DoubleClick
        GoSettlement()
    End Sub

    Private Sub GoSettlement(Optional ByVal Cancel As Boolean = False)
        If Cancel Then
            SelectedID = -1
        Else
            ' With no selected row, Enter and double-click also give -1, like Escape.
            If Not (lvwSettlement.SelectedItems Is Nothing) AndAlso lvwSettlement.SelectedItems.Count > 0 Then
                SelectedID = CType((lvwSettlement.SelectedItems(0).Tag), Int64)
            Else
                SelectedID = -1
            End If
        End If
        ' Closing ends ShowDialog in ShowSelector, which then returns SelectedID.
        Me.Close()
    End Sub
End Class
End Namespace
