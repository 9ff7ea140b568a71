' Builds the totals strip at the bottom of a grid section and keeps the filters of two paired
' grids in step when settings are saved. LoadInterface empties the bottom panel, disposing the old
' controls and any label fonts of their own, and BuildTotalsSummary then fills it with labels, red
' copy icons carrying formatted amounts and a "Скопировать всё" link. Each click on the link or an
' icon runs the ViewUtils handlers and also LinkLabel_DoubleClick, which sends a statistic.
' GetActualType lets a subclass get the extra footnote. CreditorQueueComparer orders values by a
' fixed priority list.
Imports GARTARO.WebForms
Imports GALRIRIX.GARTARO.Common
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common.CS

Namespace CreditorClaims
Public Class SummaryPanel
    Inherits GridSectionControl

    ''' <summary>
    ''' Kept per instance. Each constructor sets it to True, and the footnote height is
    ''' added only while it is True.
    ''' </summary>
    Private _footnoteHeightPending As Boolean = False
#Region "Инициализация"

    ''' <summary>
    ''' The constructor only runs Init. That shows the bottom panel and arms the one-time footnote
    ''' height.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub

    Private Sub Init()
        pnlBodyBottom.Visible = True
        _footnoteHeightPending = True
    End Sub

    ''' <summary>
    ''' Runs the base load first, then clears the bottom panel so that the next BuildTotalsSummary
    ''' does not stack a second strip beside the old one.
    ''' </summary>
    Public Overrides Sub LoadInterface(preserveFilters As Boolean)
        MyBase.LoadInterface(preserveFilters)
        ' The loop walks backwards because disposing a WinForms control also removes it from its
        ' parent's collection, which shifts every later index.
        For i As Integer = pnlBodyBottom.Controls.Count - 1 To 0 Step -1
            Dim oldControl As Control = pnlBodyBottom.Controls(i)
            ' The font is kept only when it is not the panel's own Font object, such as the bold
            ' font made for the "Итого" label. A label that did not set a font returns its
            ' parent's ambient font, and that one must not be disposed.
            Dim oldFont As Font = If(TypeOf oldControl Is Label AndAlso oldControl.Font IsNot pnlBodyBottom.Font, oldControl.Font, Nothing)
            oldControl.Dispose()
            If oldFont IsNot Nothing Then oldFont.Dispose()
        Next
        pnlBodyBottom.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Subclasses override this. BuildTotalsSummary adds the footnote only when it returns
    ''' RegistryClaimCurView.
    ''' </summary>
    Public Overridable Function GetActualType() As Type
        Return GetType(SummaryPanel)
    End Function

    Public Overrides Sub OnSettingsSaved()
        ' The two grid names form a pair, so saving either grid writes its filter into the other
        ' one. IIf returns Object, which is converted here to String.
        Dim grid As String = IIf(GridName = "RegistryClaimCur grid", "RegistryCreditorCur grid", "RegistryClaimCur grid")

        Dim currentSection As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(GridName, GartaroState.UserName)
        Dim anotherSection As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(grid, GartaroState.UserName)

        ' With no active filter, both sections drop their filters and nothing is copied.
        If ContentViewState.CurrentFilter Is Nothing Then
            currentSection.Filter = Nothing
            anotherSection.Filter = Nothing
            Return
        End If

        If Not anotherSection.Filter Is Nothing Then
            USettings.UserSettings.Instance.DeleteFilterSettings(anotherSection.Filter.Key)
        End If
        ' The other grid's filter is deleted, then found or created again under the current
        ' filter's name. Its parameters are cleared so that only the copied ones remain.
        Dim filterSettings As USettings.FilterSettings = USettings.UserSettings.Instance.GetSafeFilterSettings(grid, ContentViewState.CurrentFilter.Name, GartaroState.UserName)
        anotherSection.Filter = filterSettings
        anotherSection.Filter.FilterParams.Clear()
        Dim counter As Integer = 0
        ' At most the first two parameters are copied, and the Return ends the whole method when
        ' the third is reached.
        For Each i As USettings.FilterParamSettings In currentSection.Filter.FilterParams
            If counter >= 2 Then
                Return
            End If
            Dim fp As USettings.FilterParamSettings = anotherSection.Filter.AddFilterParamSettings(i.Id)
            fp.CompareVariant = i.CompareVariant
            fp.Value2ToCompare = i.Value2ToCompare
            fp.ValueToCompare = i.ValueToCompare
            counter = counter + 1
        Next

    End Sub

#End Region


    ''' <summary>
    ''' Left-docked controls are laid out from the last one added, so pieces are added in reverse
    ''' reading order. The strip reads "Итого: T руб.", icon(T), ", погашено A руб. (", repaid %,
    ''' ")", icon(A), ", не погашено R руб. (", unpaid %, ")", icon(R), ", + P руб. запланировано",
    ''' link.
    ''' </summary>
    Public Sub BuildTotalsSummary(ByVal PanelBottom As Panel,
                              ByVal totalSum As Decimal,
                              ByVal summ_actions As Decimal,
                              ByVal repaidPercent As Decimal,
                              ByVal summ_raceds As Decimal,
                              ByVal summ_raceds_no As Decimal,
                              ByVal summ_plans As Decimal,
                              ByVal totalSumForCopy As String)

        ' totalSumForCopy is passed ByVal, so the added summary line only reaches the link's text
        ' and never the caller.
        totalSumForCopy += Environment.NewLine +
            String.Format("Итого: {0} руб., погашено {1} руб. ({2}), не погашено {3} руб. ({4})",
                          totalSum.ToString("n"),
                          summ_actions.ToString("n"),
                          StringUtils.GetPercentString(repaidPercent),
                          summ_raceds.ToString("n"),
                          StringUtils.GetPercentString(summ_raceds_no))

        Dim e_lnkCopy4 As LinkLabel
        Dim datQuery_act As Label
        Dim actCopy_act As PictureBox

        Dim lab_act As String
        Dim lnk_act As String

        Dim copyColor As Color = Color.FromArgb(199, 77, 76)
        lnk_act = "Скопировать всё"
        e_lnkCopy4 = ViewUtils.GetNewLinkLabel(lnk_act, DockStyle.Left, Nothing, copyColor, copyColor, copyColor, 0, ContentAlignment.MiddleLeft, totalSumForCopy)
        AddHandler e_lnkCopy4.Click, AddressOf ViewUtils.CopySum_Click
        AddHandler e_lnkCopy4.DoubleClick, AddressOf ViewUtils.LinkLabel_DoubleClick
        ' The statistic handler is attached to Click, next to the copy handler, so a single click
        ' does both.
        AddHandler e_lnkCopy4.Click, AddressOf LinkLabel_DoubleClick
        PanelBottom.Controls.Add(e_lnkCopy4)

        lab_act = String.Format(", + {0} руб. запланировано", summ_plans.ToString("n"))
        datQuery_act = ViewUtils.GetNewLable(lab_act, Color.Gray, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, True, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        actCopy_act = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, summ_raceds.ToString("n"), 0, New Padding(2, 0, 2, 0))
        AddHandler actCopy_act.Click, AddressOf ViewUtils.CopySum_Click
        AddHandler actCopy_act.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
        AddHandler actCopy_act.Click, AddressOf LinkLabel_DoubleClick
        PanelBottom.Controls.Add(actCopy_act)

        datQuery_act = ViewUtils.GetNewLable(")", Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, False, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        'прибавлена строка "не погашено"
        datQuery_act = ViewUtils.GetNewLable(StringUtils.GetPercentString(summ_raceds_no), Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, True, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        datQuery_act = ViewUtils.GetNewLable(String.Format(", не погашено {0} руб. (", summ_raceds.ToString("n")), Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, False, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        'прибавлена копилка
        actCopy_act = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, summ_actions.ToString("n"), 0, New Padding(2, 0, 2, 0))
        AddHandler actCopy_act.Click, AddressOf ViewUtils.CopySum_Click
        AddHandler actCopy_act.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
        AddHandler actCopy_act.Click, AddressOf LinkLabel_DoubleClick
        PanelBottom.Controls.Add(actCopy_act)


        datQuery_act = ViewUtils.GetNewLable(")", Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, False, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)


        datQuery_act = ViewUtils.GetNewLable(StringUtils.GetPercentString(repaidPercent), Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, True, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        datQuery_act = ViewUtils.GetNewLable(String.Format(", погашено {0} руб. (", summ_actions.ToString("n")), Color.Black, DockStyle.Left, Nothing, ContentAlignment.MiddleLeft, False, 0, Nothing)

        PanelBottom.Controls.Add(datQuery_act)
        actCopy_act = ViewUtils.GetNewPictureBox(IconList.GetImage("copy_icon_red.png"), Cursors.Hand, DockStyle.Left, totalSum.ToString("n"), 0, New Padding(2, 0, 2, 0))
        AddHandler actCopy_act.Click, AddressOf ViewUtils.CopySum_Click
        AddHandler actCopy_act.MouseHover, AddressOf ViewUtils.CopySum_MouseHover
        AddHandler actCopy_act.Click, AddressOf LinkLabel_DoubleClick
        PanelBottom.Controls.Add(actCopy_act)
        ' This label's font is created here and disposed by LoadInterface on the next load.
        datQuery_act = ViewUtils.GetNewLable(String.Format("Итого: {0} руб.", totalSum.ToString("n")), Color.Black, DockStyle.Left, New Font("Segoe UI", 13.25F, FontStyle.Bold), ContentAlignment.MiddleLeft, False, 0, Nothing)
        PanelBottom.Controls.Add(datQuery_act)

        If Me.GetActualType() Is GetType(RegistryClaimCurView) Then
            datQuery_act = ViewUtils.GetNewLable("* Р - имеется связанный расход", DockStyle.Bottom, Nothing, ContentAlignment.MiddleLeft, False, 0, New Padding(0, 0, 0, 5))
            ' Panel height grows by the footnote only on the first build for this instance. A
            ' later rebuild after LoadInterface re-adds the bottom-docked footnote without growing
            ' the panel again.
            If _footnoteHeightPending Then
                PanelBottom.Height += datQuery_act.Size.Height
                _footnoteHeightPending = False
            End If

            PanelBottom.Controls.Add(datQuery_act)
        End If

    End Sub

    ''' <summary>
    ''' The parameter is declared as Control rather than Object, and VB's relaxed delegates let it
    ''' be attached to the Click and DoubleClick events.
    ''' </summary>
    Private Shared Sub LinkLabel_DoubleClick(sender As Control, e As EventArgs)
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.RegistryClaimPisOs_SOPCWithPodsledCurSost)
    End Sub

    Public Class CreditorQueueComparer
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            ' The priority list is fetched again on every comparison.
            Dim priority As ArrayList = StringUtils.ListCreditorQueueCur()
            ' When both values are in the list, they sort by list position. For a list [A, B],
            ' Compare(B, A) gives 1.CompareTo(0) = 1, so A comes first.
            If priority.Contains(x) AndAlso priority.Contains(y) Then
                Return priority.IndexOf(x).CompareTo(priority.IndexOf(y))
            Else
                ' When either value is not in the list, a culture-aware string comparison is used
                ' instead.
                Return String.Compare(CStr(x), CStr(y))
            End If
        End Function
    End Class

End Class
End Namespace
