' Builds a grid section that adds a footer panel with an instruction link and an icon legend,
' gives Boolean grid columns a simple viewer, and shows an alert instead of the grid when the
' procedure state rules it out. The footer panel is made visible only through the constructor
' flag. LoadInterface checks that visibility on each load, disposes what the panel held and
' rebuilds the link and legend through the shared AddLegendItem. The nested comparer orders
' strings by the number that follows their first character.
Imports GALRIRIX.GARTARO.Data
Namespace CreditorClaims
Public Class LegendGridForm
    Inherits GridSectionControl

    ''' <summary>
    ''' Passing False leaves the footer panel as the base sets it, and LoadInterface then builds no
    ''' link or legend unless the panel is visible.
    ''' </summary>
    Sub New(InitGrid As Boolean)
        If InitGrid Then
            ShowBodyBottom()
        End If
    End Sub

#Region "Элементы формы"

    ''' <summary>
    ''' Declared WithEvents so each new LinkLabel assigned by CreateInstructionLink is wired to
    ''' linkLabelInstruction_LinkClicked without an AddHandler call.
    ''' </summary>
    Private WithEvents linkLabelInstruction As LinkLabel
#End Region

#Region "Переопределяемые базовые методы"

    Private Sub ShowBodyBottom()
        pnlBodyBottom.Visible = True
    End Sub


#End Region

#Region "Методы"

    Private Sub linkLabelInstruction_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkLabelInstruction.LinkClicked
        OpenInstructionWeb()
    End Sub

    Private Sub OpenInstructionWeb()
        RegistryTotalsView.ShellOpen(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.Requirement))
    End Sub

#End Region

#Region "Переопределяемые базовые методы"

    Public Overrides Sub LoadInterface(ByVal checked As Boolean)
        MyBase.LoadInterface(checked)
        For Each column As Xceed.Grid.Column In ContentViewGrid.Grid.Columns
            If column.DataType Is GetType(Boolean) Then

                column.CellViewer = New GALRIRIX.GARTARO.UIBase.BooleanSimpleViewer()
            End If
        Next

        If Not pnlBodyBottom.Visible Then
            Exit Sub
        End If
        ' The loop walks backward because disposing a child removes it from the panel's Controls,
        ' which would shift indices in a forward loop. Label fonts, including the LinkLabel's, are
        ' created per control here, so they are captured before disposal and freed, but a font
        ' that is the panel's own is kept.
        For i As Integer = pnlBodyBottom.Controls.Count - 1 To 0 Step -1
            Dim oldControl As Control = pnlBodyBottom.Controls(i)
            Dim oldFont As Font = If(TypeOf oldControl Is Label AndAlso oldControl.Font IsNot pnlBodyBottom.Font, oldControl.Font, Nothing)
            oldControl.Dispose()
            If oldFont IsNot Nothing Then oldFont.Dispose()
        Next
        pnlBodyBottom.Controls.Clear()
        CreateInstructionLink()
        CreateViewFooter()
    End Sub

    ''' <summary>
    ''' The link is not docked and sits at the fixed point (35, 9), so the legend items docked to
    ''' the right edge do not move it.
    ''' </summary>
    Public Sub CreateInstructionLink()
        linkLabelInstruction = New LinkLabel()
        linkLabelInstruction.Font = New Font("Segoe UI", 10)
        linkLabelInstruction.AutoSize = True
        linkLabelInstruction.Text = "Инструкция"
        linkLabelInstruction.Dock = DockStyle.None
        linkLabelInstruction.TextAlign = ContentAlignment.MiddleLeft

        linkLabelInstruction.Location = New Point(35, 9)


        pnlBodyBottom.Controls.Add(linkLabelInstruction)

    End Sub

    Private Sub CreateViewFooter()
        AddLegendItem(pnlBodyBottom, GALRIRIX.GARTARO.UIBase.IconList.GetImage("linked.png"), " – совместное")
        AddLegendItem(pnlBodyBottom, GALRIRIX.GARTARO.UIBase.IconList.GetImage("archive.png"), " – архивное")
        AddLegendItem(pnlBodyBottom, GALRIRIX.GARTARO.UIBase.IconList.GetImage("stoped.png"), " – невключенное")
        AddLegendItem(pnlBodyBottom, GALRIRIX.GARTARO.UIBase.IconList.GetImage("deleted.png"), " – исключенное")

    End Sub

    ''' <summary>
    ''' Each entry is an icon box and a label, both docked right and sized to their preferred width
    ''' so they pack tightly. The label gets its own Font, which LoadInterface disposes on the next
    ''' rebuild.
    ''' </summary>
    Public Shared Sub AddLegendItem(container As System.Windows.Forms.Panel, icon As Image, text As String)
        Dim icons As New PictureBox
        icons.Image = icon
        icons.Dock = DockStyle.Right
        icons.SizeMode = PictureBoxSizeMode.CenterImage
        icons.Width = icons.PreferredSize.Width
        container.Controls.Add(icons)

        Dim lblLegend As New Label

        lblLegend.Text = text
        lblLegend.Dock = DockStyle.Right
        lblLegend.Font = New Font("Segoe UI", 9)
        lblLegend.ForeColor = Color.FromArgb(109, 109, 138)
        lblLegend.TextAlign = ContentAlignment.MiddleLeft
        lblLegend.Padding = New Padding(0, 0, 6, 0)
        lblLegend.Width = lblLegend.PreferredSize.Width
        container.Controls.Add(lblLegend)
    End Sub

    ''' <summary>
	''' Обновляет элементы формы.
	''' </summary>
	Public Overrides Sub RefreshView()
        ' The view is blocked only when all three state flags hold; then the base refresh is
        ' skipped, so the grid is not reloaded.
        If GARTAROState.IsProcedureDependent AndAlso GARTAROState.IsProcedureSelected AndAlso Not GARTAROState.IsBuilderDeptor Then
            lblProcedureAlert.Text = "Реестр требований о передаче жилых помещений доступен только для процедур банкротства должников-застройщиков."
            ShowProcedureAlert(True)
        Else
            lblProcedureAlert.Text = ""
            MyBase.RefreshView()
        End If

    End Sub

    Public Class NumericSuffixComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim et_ArbitrMenuNumber As Long = StringToNumber(x.ToString())
            Dim menu_itemsNumber As Long = StringToNumber(y.ToString())
            Return IIf(et_ArbitrMenuNumber < menu_itemsNumber, -1, IIf(et_ArbitrMenuNumber = menu_itemsNumber, 0, 1))
        End Function

        ''' <summary>
        ''' Skips the first character and reads the run of digits after it. For example, "N123-4"
        ''' moves indexDigit from 1 to 4, so Substring(1, 3) gives 123. When no digits follow or the
        ''' run overflows a Long, the conversion throws and the result is 0.
        ''' </summary>
        Private Function StringToNumber(ByVal strNumber As String) As Long
            Dim indexDigit As Integer = 1
            While indexDigit < strNumber.Length AndAlso Char.IsDigit(strNumber(indexDigit))
                indexDigit += 1
            End While
            Dim number As Long
            Try
                number = Convert.ToInt64(strNumber.Substring(1, indexDigit - 1))
            Catch
                number = 0
            End Try
            Return number
        End Function

    End Class

#End Region

End Class
End Namespace
