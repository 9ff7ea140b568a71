' Renders report charts as bitmaps. There are three kinds: a dated value series as an area chart,
' a named value series as a pie, and a break-even (cross) chart of receipts against fixed and
' variable costs. Each kind has two renderers, one configuring an off-screen Xceed ChartControl
' and exporting it, the other drawing with GDI+ on a Bitmap; the three Create functions choose by
' Settings.Instance.AAdvGraphicView. Both break-even renderers derive the point K from the same
' formula, use CrossFunction for the cost lines and pass the chart or Graphics and the computed
' scale to helpers for axes, lines, hatching and annotations. All four series renderers replace
' NaN and infinite values with 0 in the caller's data before drawing.
Imports Xceed.Chart.Core
Imports Xceed.Chart.GraphicsCore
Imports Xceed.Chart.Standard
Imports Xceed.Chart.Utilities
Imports System.Drawing.Drawing2D
Imports GALRIRIX.GARTARO.Common

''' <summary>
''' All methods are Shared; the class fields hold only palettes, pens and brushes that are reused
''' across calls.
''' </summary>
Public NotInheritable Class ImageUtils
#Region "Common graphics (NOT XCeed)"
    Private Shared UseXCeed As Boolean = True

    ''' <summary>
    ''' Palette for the GDI+ renderers: GRAY_COLOR for titles, PEN_COLOR for the outer frame,
    ''' WHITE_COLOR for the fill above the data line, BLUE_COLOR for the fill below it, RED_COLOR
    ''' for the data line, and LIGHT_GRAY_COLOR (black at alpha 40 of 255) for grid lines.
    ''' </summary>
    Private Shared GRAY_COLOR As Color = Color.FromArgb(102, 102, 102)
    Private Shared PEN_COLOR As Color = Color.FromArgb(153, 153, 153)
    Private Shared BLACK_COLOR As Color = Color.FromArgb(51, 51, 51)
    Private Shared WHITE_COLOR As Color = Color.FromArgb(204, 204, 204)
    Private Shared BLUE_COLOR As Color = Color.FromArgb(102, 102, 255)
    Private Shared RED_COLOR As Color = Color.FromArgb(204, 51, 51)
    Private Shared LIGHT_GRAY_COLOR As Color = Color.FromArgb(40, Color.Black)

    ''' <summary>
    ''' These pens and brushes are created once and used by every GDI+ call, so no method here
    ''' disposes them; BlackPen, CrossBlackPen and CrossBlackBrush are the shared Pens.Black and
    ''' Brushes.Black instances.
    ''' </summary>
    Private Shared SimplePen As New Pen(PEN_COLOR)
    Private Shared GrayBrush As Brush = New SolidBrush(GRAY_COLOR)
    Private Shared BlackPen As Pen = Pens.Black
    Private Shared WhiteBrush As Brush = New SolidBrush(WHITE_COLOR)
    Private Shared BlueBrush As Brush = New SolidBrush(BLUE_COLOR)
    Private Shared RedLinePen As Pen = New Pen(RED_COLOR)
    Private Shared LightgrayLinePen As Pen = New Pen(LIGHT_GRAY_COLOR)
    Private Shared CrossBlackPen As Pen = Pens.Black
    Private Shared CrossBlackBrush As Brush = Brushes.Black

    ''' <summary>
    ''' Two-tone fills used by Fill when IsColor is False: even indices get white, odd indices gray.
    ''' </summary>
    Private Shared GraphicColor As Color() = New Color() {Color.White, Color.Gray}
    ''' <summary>
    ''' Fourteen slice colours. Fill wraps past the end with Mod, so index 14 reuses OrangeRed,
    ''' while CommonPie gives every slice past the last index the final Blue.
    ''' </summary>
    Private Shared PieColor As Color() = New Color() {Color.OrangeRed, Color.Orange, Color.Yellow, _
        Color.LimeGreen, Color.PaleTurquoise, Color.DodgerBlue, Color.MediumOrchid, _
        Color.Firebrick, Color.SandyBrown, Color.Moccasin, Color.DarkKhaki, _
        Color.ForestGreen, Color.Teal, Color.Blue}

    ''' <summary>
    ''' Chooses the Xceed or GDI+ renderer. Title and TitleFont reach only the GDI+ path, and on
    ''' both paths a series with fewer than two points yields Nothing, so callers must handle
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateGraphImage(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, ByVal Title As String, ByVal TitleFont As Font, _
        ByVal Data As DateValueSeries, _
        Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap
        If Settings.Instance.AAdvGraphicView Then
            Return XceedGraph(ImageWidth, ImageHeight, Data, LabelFormatString)
        Else
            Return CommonGraph(ImageWidth, ImageHeight, Title, TitleFont, Data, _
                LabelFormatString)
        End If
    End Function

    ''' <summary>
    ''' The Xceed path uses IsColor and ignores the title and LabelFormatString, and the GDI+ path
    ''' does the reverse. The Xceed path returns Nothing for an empty series or a zero sum; the GDI+
    ''' path returns Nothing only for an empty one.
    ''' </summary>
    Public Shared Function CreatePieImage(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, _
        ByVal Title As String, ByVal TitleFont As Font, _
        ByVal Data As NameValueSeries, _
        Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}", _
        Optional ByVal IsColor As Boolean = True) As Bitmap
        If Settings.Instance.AAdvGraphicView Then
            Return XCeedPie(ImageWidth, ImageHeight, Data, IsColor)
        Else
            Return CommonPie(ImageWidth, ImageHeight, Title, TitleFont, Data, _
                LabelFormatString)
        End If
    End Function

    ''' <summary>
    ''' Both renderers return an image even for unusable input, drawing a no-data message in place
    ''' of the chart.
    ''' </summary>
    Public Shared Function CreateCrossGraphImage(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, ByVal Title As String, ByVal TitleFont As Font, _
        ByVal Data As CrossValue) As Bitmap
        If Settings.Instance.AAdvGraphicView Then
            Return XceedCrossGraph(ImageWidth, ImageHeight, Data)
        Else
            Return CommonCrossGraph(ImageWidth, ImageHeight, Title, TitleFont, Data)
        End If
    End Function
#End Region

#Region "Xceed graphic"
    ''' <summary>
    ''' Builds a 2D area chart with one point per entry, labelled by month and year, and renders it
    ''' to a 24-bit bitmap of the requested size. Data labels are thinned on long series, and a
    ''' percent format is emulated by scaling values by 100.
    ''' </summary>
    Public Shared Function XceedGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, ByVal Data As DateValueSeries, _
        Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap
        ' An area needs at least two points; fewer returns Nothing rather than an empty picture.
        If Data Is Nothing OrElse Data.Count < 2 Then Return Nothing

        Dim I As Integer
        ' Non-finite values become 0 inside the caller's series itself, so the change remains
        ' visible after the call.
        For I = 0 To Data.Count - 1
            If Double.IsNaN(Data(I).Value) OrElse Double.IsInfinity(Data(I).Value) Then
                Data(I).Value = 0
            End If
        Next
        Dim image As Bitmap
        ' The control is not shown on screen; its Width and Height set the layout and later the
        ' size of the exported bitmap.
        Dim cc As New Xceed.Chart.ChartControl()
        cc.Width = ImageWidth
        cc.Height = ImageHeight
        cc.Background.FillEffect.SetSolidColor(Color.White)
        cc.Background.StandardFrame.BevelWidth = 0
        cc.Settings.EnableAntialiasing = False

        Dim labelFont As New Font("Arial", 7.5F)
        ' The control's first chart is configured in place; with MarginMode.Percent the margins
        ' are read as percentages of the control.
        Dim chart As Xceed.Chart.Core.Chart = cc.Charts(0)
        chart.MarginMode = MarginMode.Percent
        chart.Margins = New RectangleF(6, 5, 88, 84)

        'Y axis (values)
        chart.Axis(StandardAxis.PrimaryY).Text.Font = labelFont
        chart.Axis(StandardAxis.PrimaryY).SetMajorShowAtWall(ChartWallType.PositiveY, True)

        'X axis (category)
        chart.Axis(StandardAxis.PrimaryX).Text.Font = labelFont
        chart.Axis(StandardAxis.PrimaryX).SetMajorShowAtWall(ChartWallType.PositiveY, True)
        ' Automatic labels are off, so the X axis shows only the month strings added per point in
        ' the loop below, in point order.
        CType(chart.Axis(StandardAxis.PrimaryX).DimensionScale, AxisScale).AutoLabels = False
        chart.Axis(StandardAxis.PrimaryX).SetPredefinedTextLayout(PredefinedTextLayout.NoAutoRotation)
        chart.Axis(StandardAxis.PrimaryX).DimensionScale.DisplayDataPointsBetweenTicks = False

        ' The Z axis and the three walls are hidden and given zero width, so the 2D projection
        ' shows only the plot and the two axes.
        chart.Axis(StandardAxis.PrimaryZ).Visible = False
        chart.Walls.GetWall(ChartWallType.PositiveZ).Visible = False
        chart.Walls.GetWall(ChartWallType.PositiveZ).Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveZ).Border.Width = 0
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Visible = False
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Width = 0
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Border.Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveY).Visible = False
        chart.Walls.GetWall(ChartWallType.PositiveY).Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveY).Border.Width = 0

        chart.View.SetPredefinedProjection(PredefinedProjection.Projection2D)

        Dim areaSeries As AreaSeries = chart.Series.Add(SeriesType.Area)
        areaSeries.Legend.Mode = SeriesLegendMode.None
        areaSeries.AreaFillEffect.SetGradient(GradientStyle.Horizontal,
                              GradientVariant.DefaultVariant, Color.LightGray, Color.White)
        ' The gradient fill is 50% transparent, so grid lines behind the area stay visible.
        areaSeries.AreaFillEffect.SetTransparencyPercent(50.0)
        areaSeries.DataLabels.Mode = DataLabelsMode.Every
        areaSeries.DataLabels.ArrowLength = 2
        areaSeries.DataLabels.Text.Font = labelFont
        areaSeries.Markers.Visible = True
        areaSeries.Markers.Style = PointStyle.Rectangular
        areaSeries.Markers.Height = 0.6F
        areaSeries.Markers.Width = 0.6F
        areaSeries.Markers.FillEffect.SetSolidColor(Color.LightGray)
        areaSeries.AreaBorder.Width = 2

        'устанавливаем расстояние между подписями на ординатах
        Dim labelInterval As Integer = Data.Count \ 10
        ' DrawEvery is Count \ 10, raised to 1 when zero and lowered by one when 2 or more.
        ' Examples: 5 points give 1, 25 points give 2-1 = 1, and 35 points give 3-1 = 2, so a
        ' label appears on every second point.
        If labelInterval < 1 Then
            labelInterval += 1
        End If
        If labelInterval >= 2 Then
            labelInterval -= 1
        End If
        areaSeries.DataLabels.DrawEvery = labelInterval
        ' Labels may overlap the area and markers; their white backplane keeps the text readable
        ' over the fill.
        areaSeries.DataLabels.Text.TextOverlapsImage = True
        areaSeries.DataLabels.Text.Backplane.Visible = True
        areaSeries.DataLabels.Text.Backplane.FillEffect.SetSolidColor(Color.White)

        I = 0
        Dim factor As Integer
        ' Only the exact string "{0:P}" selects percent mode: values are multiplied by 100 and
        ' shown with a trailing %, so 0.125 is plotted and labelled as 12.5 %. Any other format
        ' string shows raw values and is otherwise unused here.
        If LabelFormatString = "{0:P}" Then
            areaSeries.DataLabels.Format = "<value> %"
            factor = 100

        Else
            areaSeries.DataLabels.Format = "<value>"
            factor = 1
        End If

        For I = 0 To Data.Count - 1
            areaSeries.Add(Data(I).Value * factor)
            ' Dates are formatted as MM.yyyy, so two points in the same month get identical
            ' labels.
            chart.Axis(StandardAxis.PrimaryX).Labels.Add(Data(I).Date.ToString("MM.yyyy"))
        Next

        ' The bitmap matches the control size. The control and label font are disposed after
        ' export, and the bitmap goes to the caller.
        image = New Bitmap(cc.Width, cc.Height, Imaging.PixelFormat.Format24bppRgb)
        cc.ImageExport.RenderToBitmap(image)
        cc.Dispose()
        labelFont.Dispose()

        Return image
    End Function

    ''' <summary>
    ''' Create pie image using Xceed control
    ''' </summary>
    ''' <param name="ImageWidth"></param>
    ''' <param name="ImageHeight"></param>
    ''' <param name="Data"></param>
    ''' <param name="IsColor"> Applay color</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function XCeedPie(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, ByVal Data As NameValueSeries, Optional ByVal IsColor As Boolean = True) As Bitmap
        ' A zero total would make the percentage ratio below divide by zero, so an empty series or
        ' one summing to 0 returns Nothing.
        If Data Is Nothing OrElse Data.Count < 1 OrElse Data.SumValue = 0 Then Return Nothing

        ' count holds the last index, not the number of entries; because VB array bounds are
        ' inclusive, arrays sized by it hold every entry.
        Dim count As Integer = Data.Count - 1
        Dim I As Integer
        For I = 0 To count
            If Double.IsNaN(Data(I).Value) OrElse Double.IsInfinity(Data(I).Value) Then
                Data(I).Value = 0
            End If
        Next

        Dim image As Bitmap
        Dim cc As New Xceed.Chart.ChartControl()
        cc.Width = ImageWidth
        cc.Height = ImageHeight
        cc.Background.FillEffect.SetSolidColor(Color.White)
        cc.Background.StandardFrame.BevelWidth = 0
        Dim labelFont As New Font("Arial", 7.5F)

        Dim legends As New Legend()
        legends = cc.Legends.Add()
        legends.SetPredefinedLegendStyle(PredefinedLegendStyle.FormattedList)
        legends.Data.TextProps.Font = labelFont
        legends.Mode = LegendMode.ShowFilled
        Dim chart As New Xceed.Chart.Core.Chart()
        chart = cc.Charts(0)
        chart.Margins = New RectangleF(27, 18, 50, 65)

        chart.Walls.GetWall(ChartWallType.PositiveZ).Visible = False
        chart.Walls.GetWall(ChartWallType.PositiveZ).Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveZ).Border.Width = 0
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Visible = False
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Width = 0
        chart.Walls.GetWall(ChartWallType.ProjectedNegativeZ).Border.Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveY).Visible = False
        chart.Walls.GetWall(ChartWallType.PositiveY).Width = 0
        chart.Walls.GetWall(ChartWallType.PositiveY).Border.Width = 0

        chart.View.SetPredefinedProjection(PredefinedProjection.Projection2D)

        ' Slices are labelled with their percentage and name through data labels with short
        ' arrows, not through pie labels (PieLabelMode.None). BeginAngle 50 rotates where the
        ' first slice starts.
        Dim series As PieSeries = chart.Series.Add(SeriesType.Pie)
        series.PieBorder.Color = Color.Black
        series.PieBorder.Width = 1
        series.BeginAngle = 50
        series.Appearance.FillMode = AppearanceFillMode.Cycle
        series.Legend.Format = "<percent> <label>"
        series.Legend.Mode = SeriesLegendMode.None
        series.LabelMode = PieLabelMode.None
        series.DataLabels.Mode = DataLabelsMode.Every
        series.DataLabels.Format = "<percent> <label>"
        series.DataLabels.Text.Font = labelFont
        series.DataLabels.ArrowPointerLength = 2
        series.DataLabels.ArrowLength = 2

        ' Values and names are copied into parallel arrays so they can be sorted together without
        ' reordering the caller's series.
        Dim values(count) As Double
        Dim names(count) As String
        For I = 0 To count
            values(I) = Data.Item(I).Value
            names(I) = Data.Item(I).Name
        Next
        ' Array.Sort with keys and items sorts the values ascending and moves each name with its
        ' value, so the largest entry ends at index count.
        Array.Sort(values, names)
        Dim sumRest As Double = 0
        Dim startFrom As Integer = -1
        ' Beyond 13 entries, the smallest are merged. With 20 entries, count is 19 and startFrom
        ' is 6, so indices 0 to 6 (seven values) go into sumRest and the 13 largest, indices 7 to
        ' 19, remain slices. With 13 or fewer entries, startFrom stays -1 and nothing is
        ' pre-merged.
        Dim maxCount As Integer = 13
        If Data.Count > maxCount Then
            startFrom = count - maxCount
            For I = 0 To startFrom
                sumRest += values(I)
            Next
        End If


        ' A kept slice must also exceed 2% of the total, or it joins the rest. With a total of
        ' 1000 the ratio is 0.1, so a value of 20 gives exactly 2 and is merged, while 21 gets its
        ' own slice.
        Dim minPercent As Double = 2
        Dim ratio As Double = 100 / Data.SumValue
        ' Walks from the largest value downward, so slices are added in descending order.
        For I = count To startFrom + 1 Step -1
            If (values(I) * ratio) > minPercent Then
                ' Names are cut to 30 characters plus an ellipsis. The colour comes from Fill with
                ' the sorted index, so colours follow rank in the sorted order, not position in
                ' the input.
                series.AddPie(values(I), 3, TrimedString(names(I), 30), Fill(I, IsColor))
            Else
                sumRest += values(I)
            End If

        Next
        ' Merged entries form one light-gray slice labelled with the 2% threshold; it is added
        ' last, and only when the merged sum is positive.
        If sumRest > 0 Then
            series.AddPie(sumRest, 3, "Менее " & Convert.ToString(minPercent) & "%", _
                New FillEffect(Color.LightGray))
        End If

        image = New Bitmap(cc.Width, cc.Height, Imaging.PixelFormat.Format24bppRgb)
        cc.ImageExport.RenderToBitmap(image)

        Return image
    End Function

    ''' <summary>
    ''' Builds the break-even chart. Both axes span 0 to maxAxisValue; the total and variable cost
    ''' lines are two-point line series; the loss and profit regions are hatched; and K is marked
    ''' with guide lines to both axes. Unusable input hides the chart and shows only a centred
    ''' message.
    ''' </summary>
    Public Shared Function XceedCrossGraph(ByVal ImageWidth As Integer, _
        ByVal ImageHeight As Integer, ByVal Data As CrossValue) As Bitmap
        Dim chartControl As New Xceed.Chart.ChartControl()
        chartControl.Width = ImageWidth
        chartControl.Height = ImageHeight
        chartControl.Background.FillEffect.SetSolidColor(Color.White)
        chartControl.Background.StandardFrame.BevelWidth = 0
        chartControl.Settings.EnableAntialiasing = False
        Dim chart As Xceed.Chart.Core.Chart = chartControl.Charts(0)

        'max values need for function
        If (Data.Receipts <= 0 OrElse Data.ConstantCost <= 0 OrElse Data.VariableCost <= 0) OrElse _
            (Data.Receipts - Data.VariableCost <= 0) Then
            ' Non-positive inputs, or variable cost not below receipts, make the K denominator
            ' zero or negative, so the chart is hidden and a centred label replaces it. The bitmap
            ' is still rendered and returned.
            chart.Visible = False
            Dim tmp As New ChartLabel
            tmp.Text = "НЕТ ДАННЫХ ДЛЯ ПОСТРОЕНИЯ ГРАФИКА"
            tmp.TextProps.VertAlign = VertAlign.Middle
            tmp.TextProps.HorzAlign = HorzAlign.Center
            tmp.TextProps.Font = New Font("Arial", 12)
            tmp.TextProps.Backplane.Visible = False
            chartControl.Labels.Add(tmp)
        Else
            Dim labelFont As New Font("Arial", 7.5F)
            chart.MarginMode = MarginMode.Percent
            chart.Margins = New RectangleF(10, 2, 88, 84)
            ' K is the volume where receipts equal total cost: K = R*CC/(R-VC), rounded to two
            ' decimals. With R = 1000, CC = 200 and VC = 600, K = 200000/400 = 500, and
            ' CrossFunction(500, True) = 600*500/1000 + 200 = 500.
            Dim pointKValue As Double = Math.Round((Data.Receipts * Data.ConstantCost) _
                / (Data.Receipts - Data.VariableCost), 2)
            ' The axis maximum is 110% of receipts rounded to whole thousands: 1000*1.1/1000 = 1.1
            ' rounds to 1, giving 1000. When K exceeds receipts, 110% of K is used instead, so the
            ' break-even point stays on the chart.
            Dim maxAxisValue As Double = Math.Round(Data.Receipts * 1.1 / 1000) * 1000

            If pointKValue > Data.Receipts Then
                maxAxisValue = Math.Round(pointKValue * 1.1 / 1000) * 1000
            End If

            ' Both axes get the same tick set, including K, so the K position reads the same on
            ' either axis.
            SetValueAxis(chart.Axis(StandardAxis.PrimaryX), labelFont, pointKValue, maxAxisValue)
            SetValueAxis(chart.Axis(StandardAxis.PrimaryY), labelFont, pointKValue, maxAxisValue)

            chart.Axis(StandardAxis.PrimaryZ).Visible = False
            chart.Axis(StandardAxis.PrimaryX).SetPredefinedTextLayout(PredefinedTextLayout.NoAutoRotation)
            chart.Axis(StandardAxis.PrimaryX).ScaleMode = AxisScaleMode.Linear

            ' A plus-shaped point labelled "K" marks (K, K), where the sales and total cost lines
            ' meet.
            Dim pointSeries As PointSeries = chart.Series.Add(SeriesType.Point)
            pointSeries.Legend.Mode = SeriesLegendMode.None
            pointSeries.PointStyle = PointStyle.PlusOr
            pointSeries.PointFillEffect.SetSolidColor(Color.Black)
            pointSeries.Size = 1
            pointSeries.AddPoint(pointKValue, pointKValue, 0, "K")
            pointSeries.UseXValues = True
            pointSeries.DataLabels.Format = "<label>"
            pointSeries.DataLabels.Text.Backplane.Visible = False
            pointSeries.DataLabels.ArrowLength = 1
            pointSeries.DataLabels.ArrowPointerLength = 0

            ' Axis captions are free chart labels placed by margins: the receipts caption along
            ' the bottom and the costs/income caption rotated 90 degrees at the left, both with
            ' Data.Unit.
            Dim labelX As New ChartLabel
            labelX.Text = String.Format("Выручка от реализации, {0}", Data.Unit)
            labelX.HorizontalMargin = 50
            labelX.VerticalMargin = 100
            labelX.TextProps.VertAlign = VertAlign.Bottom
            labelX.TextProps.Font = New Font("Arial", 10)
            labelX.TextProps.Backplane.Visible = False
            chartControl.Labels.Add(labelX)

            Dim labelY As New ChartLabel
            labelY.Text = String.Format("Затраты, доходы, {0}", Data.Unit)
            labelY.HorizontalMargin = 4
            labelY.VerticalMargin = 70
            labelY.TextProps.VertAlign = VertAlign.Bottom
            labelY.TextProps.HorzAlign = HorzAlign.Left
            labelY.TextProps.Font = New Font("Arial", 10)
            labelY.TextProps.Backplane.Visible = False
            labelY.TextProps.Orientation = 90.0F
            chartControl.Labels.Add(labelY)

            DrawXceedNote(chart, maxAxisValue, pointKValue, Data)

            ' Loss region. The transparent lower series follows the sales line from (0, 0) to (K,
            ' K), and the hatched upper series adds the gap up to total cost: ConstantCost at X =
            ' 0, shrinking to 0 at K, where TC(K) = K.
            HatchedArea(chart, 0, 0, pointKValue, pointKValue, Data.ConstantCost, 0, 0, pointKValue)

            ' Profit region. The lower series follows total cost from K to maxAxis, and the upper
            ' series adds the gap up to the sales line: 0 at K and maxAxis - TC(maxAxis) at the
            ' right edge. In the example TC(1000) = 800, so the band there is 200 deep.
            HatchedArea(chart, pointKValue, pointKValue, CrossFunction(Data, maxAxisValue, True), maxAxisValue, _
                            0, pointKValue, maxAxisValue - CrossFunction(Data, maxAxisValue, True), maxAxisValue)

            DrawXceedLine(chart, 0, 0, maxAxisValue, 0)
            ' Total cost line from ConstantCost at X = 0 to its value at maxAxis; the next line is
            ' variable cost from the origin, without the fixed part.
            DrawXceedLine(chart, Data.ConstantCost, 0, CrossFunction(Data, maxAxisValue, True), maxAxisValue)
            DrawXceedLine(chart, 0, 0, CrossFunction(Data, maxAxisValue, False), maxAxisValue)

            ' A three-point line from (K, 0) up to (K, K) and across to (0, K) draws guides from K
            ' to both axes.
            Dim series As LineSeries = chart.Series.Add(SeriesType.Line)
            series.Legend.Mode = SeriesLegendMode.None
            series.AddXYZ(pointKValue, 0, 0)
            series.AddXYZ(pointKValue, pointKValue, 0)
            series.AddXYZ(0, pointKValue, 0)
            series.UseXValues = True
            series.DataLabels.Format = ""
        End If

        Dim image As New Bitmap(chartControl.Width, chartControl.Height, Imaging.PixelFormat.Format24bppRgb)
        chartControl.ImageExport.RenderToBitmap(image)

        Return image
    End Function

    ''' <summary>
    ''' Adds six annotations: variable costs, fixed costs, sales volume, profit region, loss region
    ''' and gross costs. Each is a leader line, arrow shapes and a text point at fixed fractions of
    ''' 0..K or K..maxAxis. Positions are in chart values, so the layout scales with the data.
    ''' </summary>
    Public Shared Sub DrawXceedNote(ByVal m_Chart As Xceed.Chart.Core.Chart, ByVal maxAxis As Double, _
        ByVal pointK As Double, ByVal Data As CrossValue)
        ' Arrow size is 1.38% of the axis maximum (13.8 for maxAxis 1000), and label offsets below
        ' are multiples of it.
        Dim sizeArrow As Double = maxAxis * 0.0138
        Dim X1, Y1, Y2 As Double
        Dim X2, X3 As Long

        'линии затраты
        '1-ая линия переменных издержек
        X1 = pointK / 2
        Y1 = CrossFunction(Data, X1, False)
        ' The value comes first and the X position second. This line runs from the variable cost
        ' line at X = K/2 down to 0, with arrows at both ends and the label at half height; in the
        ' example X1 = 250 and Y1 = 150.
        DrawXceedLine(m_Chart, Y1, X1, 0, X1)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, True)
        DrawXceedArrow(m_Chart, X1, 0, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1 + sizeArrow, Y1 / 2, HorzAlign.Left, "Переменные издержки")

        '2-ая линия переменных расхов
        X1 = pointK + (maxAxis - pointK) / 3
        Y1 = CrossFunction(Data, X1, False)
        Y2 = CrossFunction(Data, X1, True)
        ' The fixed cost span lies between the variable and total cost lines, one third of the way
        ' from K to maxAxis; the gap equals ConstantCost at any X. Example: X1 = 500 + 500/3 ≈
        ' 666.7, Y1 = 400, Y2 = 600.
        DrawXceedLine(m_Chart, Y1, X1, Y2, X1)
        DrawXceedArrow(m_Chart, X1, Y2, sizeArrow, True)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1 + sizeArrow, Y1 + (Y2 - Y1) / 2, HorzAlign.Left, String.Format("Постоянные{0}издержки", vbNewLine))

        'объем продаж
        X1 = pointK + (maxAxis - pointK) * 5 / 12
        ' On the sales line the value equals X, so the leader starts on it and rises four arrow
        ' sizes to the label.
        Y1 = X1
        Y2 = Y1 + sizeArrow * 4
        DrawXceedLine(m_Chart, Y1, X1, Y2, X1)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1, Y2, HorzAlign.Right, "Объем продаж")

        'область чистой прибили
        X1 = pointK + (maxAxis - pointK) * 2 / 3
        ' X2 and X3 are Long, so the total cost value and X1 are rounded to whole numbers here; Y1
        ' is then midway between total cost and sales inside the profit region. Example: X1 =
        ' 833.33 gives X3 = 833, X2 = 700 and Y1 = 766.5.
        X2 = CrossFunction(Data, X1, True)
        X3 = X1
        Y1 = X2 + (X3 - X2) / 2
        Y2 = X3 + sizeArrow * 4
        DrawXceedLine(m_Chart, Y1, X1, Y2, X1)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1, Y2, HorzAlign.Right, "Область чистой прибыли")

        'область чистых убытков
        X1 = pointK / 2
        ' The loss note is at X = K/2, where total cost lies above sales; Y1 is midway between
        ' them. Example: X2 = 250, X3 = 350, Y1 = 300.
        X2 = X1
        X3 = CrossFunction(Data, X1, True)
        Y1 = X2 + (X3 - X2) / 2
        Y2 = X3 + sizeArrow * 4
        DrawXceedLine(m_Chart, Y1, X1, Y2, X1)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1, Y2, HorzAlign.Right, "Область чистых убытков")

        'Валовые издержки. валовая стоимость
        X1 = pointK * 2 / 3
        Y1 = CrossFunction(Data, X1, True)
        ' When total cost at 2/3 of K is within six arrow sizes of the K level, the label goes
        ' three arrow sizes above K; otherwise it goes five above the cost line. Example:
        ' TC(333.33) = 400 and the gap is 100 > 82.8, so Y2 = 400 + 69 = 469.
        Dim gap As Long = pointK - Y1
        If (gap <= sizeArrow * 6) Then
            Y2 = pointK + sizeArrow * 3
        Else
            Y2 = Y1 + sizeArrow * 5
        End If
        DrawXceedLine(m_Chart, Y1, X1, Y2, X1)
        DrawXceedArrow(m_Chart, X1, Y1, sizeArrow, False)
        DrawXceedNoteText(m_Chart, X1, Y2, HorzAlign.Right, _
            String.Format("Валовые издержки,{0}валовая стоимость", vbNewLine))
    End Sub

    ''' <summary>
    ''' Adds a separate two-point line series per call, value first and X position second, matching
    ''' its callers; legend and data labels are suppressed.
    ''' </summary>
    Public Shared Sub DrawXceedLine(ByVal m_Chart As Xceed.Chart.Core.Chart, _
                                    ByVal y As Double, ByVal x As Double, ByVal y2 As Double, ByVal x2 As Double)
        Dim lineSeries1 As LineSeries = m_Chart.Series.Add(SeriesType.Line)
        lineSeries1.AddXYZ(y, x, 0)
        lineSeries1.AddXYZ(y2, x2, 0)
        lineSeries1.Legend.Mode = SeriesLegendMode.None
        lineSeries1.UseXValues = True
        lineSeries1.DataLabels.Format = ""
    End Sub

    ''' <summary>
    ''' Places text by adding a zero-size point that carries the text as its label; textAlign sets
    ''' the label's horizontal alignment against that point. A new 8-point font is created per call.
    ''' </summary>
    Public Shared Sub DrawXceedNoteText(ByVal m_Chart As Xceed.Chart.Core.Chart, ByVal x As Double, _
        ByVal y As Double, ByVal textAlign As HorzAlign, ByVal [text] As String)
        Dim scatterSeries1 As PointSeries = m_Chart.Series.Add(SeriesType.Point)
        scatterSeries1.AddPoint(y, x, 0, [text])
        scatterSeries1.Legend.Mode = SeriesLegendMode.None
        scatterSeries1.PointStyle = PointStyle.PlusOr
        scatterSeries1.PointFillEffect.SetSolidColor(Color.Black)
        scatterSeries1.Size = 0
        scatterSeries1.UseXValues = True
        scatterSeries1.DataLabels.Format = "<label>"
        scatterSeries1.DataLabels.Text.Backplane.Visible = False
        scatterSeries1.DataLabels.Text.HorzAlign = textAlign
        scatterSeries1.DataLabels.ArrowLength = 0
        scatterSeries1.DataLabels.ArrowPointerLength = 0
        scatterSeries1.DataLabels.Text.Font = New Font("Arial", 8)
    End Sub

    ''' <summary>
    ''' Draws an arrowhead as a sizeArrow-square shape whose centre is moved half a size from y:
    ''' down for isUpArrow, up otherwise. The shape therefore ends at the given point and sits
    ''' inside the segment; the style is chosen from the same flag.
    ''' </summary>
    Public Shared Sub DrawXceedArrow(ByVal m_Chart As Xceed.Chart.Core.Chart, ByVal x As Double, ByVal y As Double, _
                                     ByVal sizeArrow As Double, ByVal isUpArrow As Boolean)
        Dim shapeSeries As ShapeSeries = m_Chart.Series.Add(SeriesType.Shape)
        shapeSeries.UseXValues = True
        y += IIf(isUpArrow, -sizeArrow / 2, sizeArrow / 2)
        shapeSeries.AddShape(y, x, 0, sizeArrow, sizeArrow, 0)
        shapeSeries.ShapeStyle = IIf(isUpArrow, BarStyle.Down, BarStyle.Up)
        shapeSeries.ShapeFillEffect.SetSolidColor(Color.Black)
        shapeSeries.Legend.Mode = SeriesLegendMode.None
        shapeSeries.DataLabels.Format = ""
    End Sub

    ''' <summary>
    ''' Cost at sales volume x: variable cost grows at the rate VariableCost/Receipts, optionally
    ''' plus ConstantCost. With R = 1000, VC = 600 and CC = 200, x = 500 gives 300, or 500 with
    ''' fixed costs. Receipts must be non-zero, which both cross renderers check before calling.
    ''' </summary>
    Public Shared Function CrossFunction(ByVal Data As CrossValue, ByVal x As Double, _
                                         ByVal isAddConstCost As Boolean) As Double
        Dim value As Double
        value = Data.VariableCost * x / Data.Receipts + _
                        IIf(isAddConstCost, Data.ConstantCost, 0)

        Return value
    End Function

    ''' <summary>
    ''' Draws a hatched band as two area series over the same X pair: a fully transparent stacked
    ''' base through the bottom points, then a hatched series whose values are the band's thickness
    ''' above that base. Callers pass the top values as differences, not absolute heights.
    ''' </summary>
    Public Shared Sub HatchedArea(ByVal m_Chart As Xceed.Chart.Core.Chart, _
                                  ByVal areaBottomBeginValue As Double, ByVal areaBottomBeginX As Double, _
                                  ByVal areaBottomEndValue As Double, ByVal areaBottomEndX As Double, _
                                  ByVal areaTopBeginValue As Double, ByVal areaTopBeginX As Double, _
                                  ByVal areaTopEndValue As Double, ByVal areaTopEndX As Double)
        Dim areaSeries As AreaSeries
        areaSeries = m_Chart.Series.Add(SeriesType.Area)
        areaSeries.MultiAreaMode = MultiAreaMode.Stacked
        areaSeries.Legend.Mode = SeriesLegendMode.None
        areaSeries.AreaFillEffect.SetTransparencyPercent(100)
        areaSeries.DataLabels.Format = ""
        areaSeries.UseXValues = True
        areaSeries.AddXY(areaBottomBeginValue, areaBottomBeginX)
        areaSeries.AddXY(areaBottomEndValue, areaBottomEndX)

        areaSeries = m_Chart.Series.Add(SeriesType.Area)
        areaSeries.MultiAreaMode = MultiAreaMode.LayeredIndependent
        areaSeries.Legend.Mode = SeriesLegendMode.None
        areaSeries.AreaFillEffect.SetPattern(HatchStyle.DarkUpwardDiagonal, Color.White, Color.Black)
        areaSeries.DataLabels.Format = ""
        areaSeries.UseXValues = True
        areaSeries.AddXY(areaTopBeginValue, areaTopBeginX)
        areaSeries.AddXY(areaTopEndValue, areaTopEndX)
    End Sub

    ''' <summary>
    ''' Replaces automatic ticks with multiples of maxAxis/5 (rounded), plus K when K falls inside a
    ''' tick interval. With maxAxis 1000 and K 500 the step is 200 and the ticks are 200, 400, 500,
    ''' 600, 800, 1000. No tick is placed at 0, and a K below the first step gets no tick.
    ''' </summary>
    Public Shared Sub SetValueAxis(ByVal m_Axis As Xceed.Chart.Core.Axis, ByVal LabelFont As Font, _
        ByVal pointK As Double, ByVal maxAxis As Double)
        m_Axis.Text.Font = LabelFont
        m_Axis.SetMajorShowAtWall(ChartWallType.PositiveY, True)
        m_Axis.NumericScale.MajorTickMode = MajorTickModeNumeric.LeaveAtPosition
        m_Axis.MajorTicks.Clear()
        Dim partNum As Integer = 5
        Dim MajorEndTick As Double = 0
        Dim step1, step2 As Double
        step1 = 0
        step2 = Math.Round(maxAxis / partNum)
        For i As Integer = 1 To partNum
            MajorEndTick = i * step2
            If i + 1 = partNum Then
                step1 = maxAxis
            Else
                step1 = (i + 1) * step2
            End If
            If pointK >= MajorEndTick AndAlso pointK < step1 Then
                m_Axis.MajorTicks.Add(pointK)
            End If
            m_Axis.MajorTicks.Add(MajorEndTick)
        Next
    End Sub

    ''' <summary>
    ''' Colour mode cycles PieColor by index Mod 14; gray mode alternates white and gray by parity.
    ''' Each call returns a new FillEffect.
    ''' </summary>
    Public Shared Function Fill(ByVal index As Integer, Optional ByVal IsColor As Boolean = True) As FillEffect
        Dim AFillEffect As New FillEffect()

        If IsColor Then
            AFillEffect.SetSolidColor(PieColor(index Mod PieColor.Length))
        Else
            AFillEffect.SetSolidColor(GraphicColor(index Mod 2))
        End If

        Return AFillEffect
    End Function

    ''' <summary>
    ''' A string longer than the threshold keeps its first Treshold characters and gets "..."
    ''' appended, so a 35-character name with threshold 30 becomes 33 characters. Shorter or equal
    ''' strings are returned unchanged.
    ''' </summary>
    Public Shared Function TrimedString(ByVal StringToTrim As String, ByVal Treshold As Integer) As String
        If StringToTrim.Length > Treshold Then
            Return StringToTrim.Remove(Treshold, StringToTrim.Length - Treshold).Insert(Treshold, "...")
        Else
            Return StringToTrim
        End If
    End Function
#End Region

#Region "Common Graphic"
    ''' <summary>
    ''' GDI+ area chart. It sizes the title to fit, derives margins from measured label sizes and
    ''' maps values to pixels with a ChartScale, then fills the regions above and below the
    ''' polyline. It then draws the line, markers and value labels, the month axis and a value axis
    ''' with stepped ticks. Fonts and Graphics are released in Finally, and the bitmap goes to the
    ''' caller.
    ''' </summary>
    Public Shared Function CommonGraph(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal Title As String, ByVal TitleFont As Font, ByVal Data As DateValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap
        If Data Is Nothing OrElse Data.Count < 2 Then Return Nothing

        Dim I As Integer
        For I = 0 To Data.Count - 1
            If Double.IsNaN(Data(I).Value) OrElse Double.IsInfinity(Data(I).Value) Then
                Data(I).Value = 0
            End If
        Next

        ' The bitmap is 10 pixels wider than ImageWidth, while the layout below works within
        ' ImageWidth; only the frame uses the full width.
        Dim image As New Bitmap(ImageWidth + 10, ImageHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim graphics As Graphics = Graphics.FromImage(image)
        graphics.Clear(Color.White)

        Dim fontSize As Integer = 16
        ' The caller's TitleFont supplies only its family. A 16-point copy shrinks one point at a
        ' time until the title is no wider than ImageWidth; each discarded size is disposed, and
        ' the last one is disposed in Finally.
        TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Dim TitleSize As SizeF = graphics.MeasureString(Title, TitleFont)
        'если ширина строки больше ШИРИНЫ грацфика
        While (TitleSize.Width > ImageWidth)
            'высвободить TitleFont
            TitleFont.Dispose()
            fontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            TitleSize = graphics.MeasureString(Title, TitleFont)
        End While
        'работа с отступами и другими переменными
        Dim LabelFont As New Font(TitleFont.FontFamily, 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Try
            ' A sample month string sizes the date labels; its height drives the bottom margin and
            ' the minimum spacing of Y ticks.
            Dim XDateSize As SizeF = graphics.MeasureString("12.2005", LabelFont)
            Dim YLastValueSize As SizeF = graphics.MeasureString(String.Format(LabelFormatString, Data.Item(Data.Count - 1).Value), LabelFont)
            Dim YMaxValueSize As SizeF = graphics.MeasureString(String.Format(LabelFormatString, Data.MaxValue), LabelFont)

            ' Margins are 1.6 title heights at the top and three date-label heights at the bottom.
            ' Left is the width of the largest value's label plus 8, and right is the last value's
            ' label plus 8, because value labels are drawn to the right of each point.
            Dim indentTop As Integer = CInt(Math.Ceiling(TitleSize.Height * 1.6))
            Dim indentBottom As Integer = CInt(Math.Ceiling(XDateSize.Height * 3))
            Dim indentLeft As Integer = CInt(Math.Ceiling(YMaxValueSize.Width)) + 8
            Dim indentRight As Integer = CInt(Math.Ceiling(YLastValueSize.Width)) + 8

            Dim workAreaWidth As Integer = ImageWidth - indentLeft - indentRight
            Dim workAreaHeight As Integer = ImageHeight - indentTop - indentBottom

            graphics.DrawRectangle(SimplePen, 1, 1, ImageWidth + 10 - 2, ImageHeight - 2)

            Dim TitleTop As Integer
            Dim TitleLeft As Integer
            ' The title is centred within ImageWidth; one still too wide or too tall starts at 0.
            If TitleSize.Width > ImageWidth Then
                TitleLeft = 0
            Else
                TitleLeft = CInt(Math.Ceiling((ImageWidth - TitleSize.Width) / 2))
            End If
            If TitleSize.Height > indentTop Then
                TitleTop = 0
            Else
                TitleTop = CInt(Math.Ceiling((indentTop - TitleSize.Height) / 2))
            End If
            graphics.DrawString(Title, TitleFont, GrayBrush, TitleLeft, TitleTop)

            'work with Ось Y
            Dim yMin As Double = Data.MinValue
            ' A positive minimum starts the axis at zero; a zero or negative minimum is extended
            ' by 10% and floored, so -50 gives -55. An all-zero series gets yMax 1, so the scale
            ' has a non-zero span.
            If yMin > 0 Then yMin = 0 Else yMin = CInt(Math.Floor(yMin * 1.1))
            Dim yMax As Double = Data.MaxValue
            If yMin = 0 AndAlso yMax = 0 Then yMax = 1

            Dim zeroY As Integer = indentTop + workAreaHeight
            ' The scale spans yMin to 110% of yMax, rounded up, from the bottom of the work area
            ' upward; ValueToPixel then gives the Y pixel for points and ticks.
            Dim Ys As New ChartScale(zeroY, workAreaHeight, yMin, Math.Ceiling(yMax * 1.1))

            ' Points are a whole number of pixels apart, rounded up, and the work width is
            ' recomputed from that step so the last point and the X axis end together. Example:
            ' width 500 with 13 points gives step 42 and width 504.
            Dim stepX As Integer = CInt(Math.Ceiling(workAreaWidth / (Data.Count - 1)))
            workAreaWidth = stepX * (Data.Count - 1)
            'generate points
            Dim listPoint As New ArrayList()
            For I = 0 To Data.Count - 1
                listPoint.Add(New Point(indentLeft + (I * stepX), Ys.ValueToPixel(Data(I).Value)))
            Next
            'заполнение серой областью, цвет WHITE_COLOR
            Dim areaPoint As New ArrayList(listPoint)
            ' The polyline is closed through the two top corners, so WhiteBrush fills the area
            ' above the line up to the top margin.
            areaPoint.Add(New Point(CType(areaPoint(areaPoint.Count - 1), Point).X, indentTop))
            areaPoint.Add(New Point(CType(areaPoint(0), Point).X, indentTop))
            graphics.FillPolygon(WhiteBrush, CType(areaPoint.ToArray(GetType(Point)), Point()))
            'заполнение областью, цвет BLUE_COLOR
            areaPoint = New ArrayList(listPoint)
            ' The same polyline is closed along the X axis, so BlueBrush fills the area below the
            ' line. Both fills precede the line, which is therefore drawn on top.
            areaPoint.Add(New Point(CType(areaPoint(areaPoint.Count - 1), Point).X, indentTop + workAreaHeight))
            areaPoint.Add(New Point(CType(areaPoint(0), Point).X, indentTop + workAreaHeight))
            graphics.FillPolygon(BlueBrush, CType(areaPoint.ToArray(GetType(Point)), Point()))


            'draw graphic
            graphics.DrawLines(RedLinePen, CType(listPoint.ToArray(GetType(Point)), Point()))
            'draw points and data
            For I = 0 To listPoint.Count - 1
                ' For each point: a light vertical grid line, a 5x5 marker centred on it, and its
                ' value label 4 pixels to the right, vertically centred on the point.
                Dim P As Point = CType(listPoint(I), Point)
                graphics.DrawLine(LightgrayLinePen, P.X, indentTop, P.X, indentTop + workAreaHeight)
                graphics.DrawRectangle(CrossBlackPen, P.X - 2, P.Y - 2, 5, 5)
                graphics.DrawString(String.Format(LabelFormatString, Data(I).Value), LabelFont, CrossBlackBrush, P.X + 4, P.Y - LabelFont.Height \ 2)
            Next
            'draw ось Х
            graphics.DrawLine(BlackPen, indentLeft, indentTop + workAreaHeight, indentLeft + workAreaWidth, indentTop + workAreaHeight)
            'подписи на оси Х
            For I = 0 To listPoint.Count - 1
                Dim P As Point = CType(listPoint(I), Point)
                ' A 3-pixel tick below the axis, with the month label centred under it 8 pixels
                ' below the axis.
                graphics.DrawLine(BlackPen, P.X, indentTop + workAreaHeight, P.X, indentTop + workAreaHeight + 3)
                Dim stringX As String = Data(I).Date.ToString("MM.yyyy")
                Dim stringSizeX As SizeF = graphics.MeasureString(stringX, LabelFont)
                graphics.DrawString(stringX, LabelFont, CrossBlackBrush, P.X - stringSizeX.Width / 2, indentTop + workAreaHeight + 8)
            Next

            'ось У
            graphics.DrawLine(BlackPen, indentLeft, indentTop, indentLeft, indentTop + workAreaHeight)
            'подписи на оси У

            Dim isAsd As Boolean = False
            Dim YcurrentValue As Double
            Dim YcurrentY As Integer
            Dim YpreviousY As Integer
            ' The tick step in values comes from the scale, with a minimum spacing of two
            ' date-label heights; labelling starts at yMin at the bottom.
            Dim step1 As Double = Ys.RoundedStep(CInt(Math.Ceiling(XDateSize.Height * 2)))
            YcurrentValue = yMin
            YpreviousY = 2000
            YcurrentY = indentTop + workAreaHeight
            ' Each pass draws a tick and its label, then steps up. The first time a step passes
            ' the top edge, the tick is clamped to the top and drawn, unless it lies within 1.5
            ' label heights of the previous tick, in which case the loop exits. After that no
            ' clamp occurs, so the next step ends the loop; a non-positive step jumps straight to
            ' the top.
            While (YcurrentY >= indentTop)
                graphics.DrawLine(BlackPen, indentLeft - 3, YcurrentY, indentLeft, YcurrentY)

                graphics.DrawString(String.Format(LabelFormatString, YcurrentValue), LabelFont, CrossBlackBrush, 2, YcurrentY - XDateSize.Height / 2)
                If step1 > 0 Then
                    YcurrentValue += step1
                    YpreviousY = YcurrentY
                    YcurrentY = Ys.ValueToPixel(YcurrentValue)
                Else
                    YpreviousY = YcurrentY
                    YcurrentY = indentTop - 1
                End If


                If YcurrentY < indentTop AndAlso Not isAsd Then
                    YcurrentY = indentTop
                    isAsd = True
                    If YpreviousY - YcurrentY < XDateSize.Height * 1.5 Then
                        Exit While
                    End If
                End If
            End While

        Finally
            ' Runs even when drawing throws, releasing both fonts and the Graphics; the bitmap
            ' itself is returned.
            TitleFont.Dispose()
            LabelFont.Dispose()
            graphics.Dispose()
        End Try
        Return image
    End Function

    ''' <summary>
    ''' GDI+ pie. It fits the title and reserves a right-hand legend column sized by the widest
    ''' name. It then draws slices clockwise from 0 degrees, with a swatch and name per entry, and a
    ''' second pass writes percentage and value labels at 80% of the radius. Nothing is drawn in the
    ''' pie area when the sum is not positive, and LabelFormatString is not used.
    ''' </summary>
    Public Shared Function CommonPie(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal Title As String, ByVal TitleFont As Font, ByVal Data As NameValueSeries, Optional ByVal LabelFormatString As String = "{0:#,###,###,###,##0}") As Bitmap
        ' Only an empty series returns Nothing; a zero sum still yields an image with the title.
        If Data Is Nothing OrElse Data.Count < 1 Then Return Nothing

        Dim I As Integer
        For I = 0 To Data.Count - 1
            If Double.IsNaN(Data(I).Value) OrElse Double.IsInfinity(Data(I).Value) Then
                Data(I).Value = 0
            End If
        Next

        Dim image As New Bitmap(ImageWidth, ImageHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim graphics As Graphics = Graphics.FromImage(image)
        graphics.Clear(Color.White)

        Dim fontSize As Integer = 10
        TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Dim TitleSize As SizeF = graphics.MeasureString(Title, TitleFont)
        'если ширина строки больше ШИРИНЫ грацфика
        While (TitleSize.Width > ImageWidth)
            'высвободить TitleFont
            TitleFont.Dispose()
            fontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            TitleSize = graphics.MeasureString(Title, TitleFont)
        End While
        'работа с отступами и другими переменными
        Dim LabelFont As New Font(TitleFont.FontFamily, 7, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Dim LabelBrush As Brush = New SolidBrush(Color.Black)
        Dim DataNamePen As New Pen(Color.Black)
        Dim LabelSize As SizeF = graphics.MeasureString(Title, LabelFont)
        Dim indentLeft As Integer = 8
        ' The pie starts two title heights plus 8 pixels down, or 8 pixels down when the title is
        ' blank.
        Dim indentTop As Integer = CInt(8 + TitleSize.Height * 2)
        Dim indentBottom As Integer = CInt(LabelSize.Height + 8)
        If Title.Trim.Length = 0 Then
            indentTop = 8
        End If
        Dim MaxNameWidth As Integer
        For I = 0 To Data.Count - 1
            Dim DataNameSize As SizeF = graphics.MeasureString(String.Format("{0}", Data(I).Name), LabelFont)
            If MaxNameWidth < DataNameSize.Width Then
                MaxNameWidth = CInt(DataNameSize.Width)
            End If
        Next
        ' The legend column is the widest name plus 34 pixels, with room for the 10-pixel swatch
        ' and its gap.
        MaxNameWidth += 4 + 30
        Try
            If Title.Trim.Length > 0 Then

                Dim TitleLeft As Integer
                Dim TitleTop As Integer
                If TitleSize.Width > ImageWidth Then
                    TitleLeft = 0
                Else
                    TitleLeft = CInt(Math.Ceiling((ImageWidth - TitleSize.Width) / 2))
                End If
                TitleTop = 4
                graphics.DrawString(Title, TitleFont, GrayBrush, TitleLeft, TitleTop)
            End If

            'рисование диграммы
            Dim PieDiameter As Integer = ImageHeight - indentTop - indentBottom
            ' The diameter is the available height, reduced to the width left beside the legend
            ' when that is smaller, so the pie stays a circle.
            If ImageWidth - indentLeft - MaxNameWidth < PieDiameter Then
                PieDiameter = ImageWidth - indentLeft - MaxNameWidth
            End If

            Dim PieRect As New Rectangle(indentLeft, indentTop, PieDiameter, PieDiameter)
            Dim PieCenter As New Point(indentLeft + (PieRect.Width \ 2), indentTop + (PieRect.Height \ 2))
            Dim PieRadius As Integer = PieDiameter \ 2
            Dim startAngel As Single = 0

            Dim summ As Double = Data.SumValue
            Dim oldValue As Double = 0
            If summ > 0 Then


                For I = 0 To Data.Count - 1
                    Dim Brush As Brush

                    ' Entries past the end of the palette all reuse its last colour.
                    If I > UBound(PieColor) Then
                        Brush = New SolidBrush(PieColor(UBound(PieColor)))
                    Else
                        Brush = New SolidBrush(PieColor(I))
                    End If

                    ' The sweep is the entry's share of 360 degrees; GDI+ angles run clockwise
                    ' from the positive X axis.
                    Dim sweepAngel As Single = CSng(360 * Data(I).Value / summ)
                    graphics.FillPie(Brush, PieRect, startAngel, sweepAngel)
                    startAngel += sweepAngel
                    ' Legend rows are 15 pixels apart from the pie top, with the swatch at the
                    ' column start and the name 10 pixels right of it. Rows are not limited to the
                    ' image height.
                    graphics.DrawString(String.Format("{0}", Data(I).Name), LabelFont, LabelBrush, ImageWidth - MaxNameWidth + 10, indentTop + (I * 15) + 2)
                    graphics.FillRectangle(Brush, New Rectangle(ImageWidth - MaxNameWidth, indentTop + (I * 15), 10, 15))
                    Brush.Dispose()
                Next
                ' After the first pass, startAngel holds the total sweep, 360 for a full pie; only
                ' a near-zero total clears the image.
                If startAngel < 0.0001 Then
                    graphics.Clear(Color.White)
                Else


                    ' The second pass starts from the accumulated angle, 360 for a full pie, which
                    ' points in the same directions as the first pass.
                    For I = 0 To Data.Count - 1
                        Dim sweepAngel As Single = CSng(360 * Data(I).Value / summ)
                        ' The slice's mid-angle in radians; because screen Y points down, cos and
                        ' sin place labels clockwise, matching the slices.
                        Dim centerAngel As Double = (startAngel + (sweepAngel / 2)) / 180 * Math.PI
                        Dim lop As Double = Data(I).Value / summ
                        ' Shares are rounded to four places, and the last slice absorbs the
                        ' rounding so the labels total 100%. Three equal values give 0.3333 each
                        ' and a running sum of 0.9999, so the last shows 33.34%.
                        lop = Math.Round(lop, 4)

                        oldValue += lop
                        If I = Data.Count - 1 AndAlso oldValue <> 1 Then
                            lop += 1 - oldValue
                        End If

                        graphics.DrawString(String.Format("{0:P} ({1:#,###,###,###,##0})", lop, Data(I).Value), LabelFont, LabelBrush, PieCenter.X + (0.8 * PieRadius * Math.Cos(centerAngel)), PieCenter.Y + (0.8 * PieRadius * Math.Sin(centerAngel)))

                        startAngel += sweepAngel
                    Next

                End If
            End If


        Finally
            TitleFont.Dispose()
            LabelFont.Dispose()
            LabelBrush.Dispose()
            DataNamePen.Dispose()
            graphics.Dispose()
        End Try

        Return image
    End Function

    ''' <summary>
    ''' Directions for DrawArrow; each name gives where the tip points.
    ''' </summary>
    Public Enum ArrowType
        Up
        Down
        Left
        Right
    End Enum

    ''' <summary>
    ''' GDI+ break-even chart. It validates inputs, derives K and the axis maximum as the Xceed
    ''' version does, and sizes the title font (the title is measured for the top margin, not
    ''' drawn). It then draws hatching and lines, axes with captions, the K letter and the
    ''' annotations, in that order, and releases fonts and Graphics.
    ''' </summary>
    Public Shared Function CommonCrossGraph(ByVal ImageWidth As Integer, ByVal ImageHeight As Integer, ByVal Title As String, ByVal TitleFont As Font, ByVal Data As CrossValue) As Bitmap
        Dim LabelFormatString As String = "{0:#,###,###,###,##0}"
        Dim CrossImage As New Bitmap(ImageWidth, ImageHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim CrossGraphics As Graphics = Graphics.FromImage(CrossImage)
        CrossGraphics.Clear(Color.White)
        ' A one-pixel frame just inside the image edges, drawn before any early return.
        CrossGraphics.DrawRectangle(SimplePen, 1, 1, ImageWidth - 2, ImageHeight - 2)

        'max values need for function
        If (Data.Receipts <= 0 OrElse Data.ConstantCost <= 0 OrElse Data.VariableCost <= 0) OrElse (Data.Receipts - Data.VariableCost <= 0) Then
            ' Rejects non-positive inputs and variable cost not below receipts, where the K
            ' formula would divide by zero or give a negative K. The message is centred and
            ' the image is returned early.
            Dim noDataEnteredString As String = "НЕТ ДАННЫХ ДЛЯ ПОСТРОЕНИЯ ГРАФИКА"
            ' The message font and Graphics are released before the early return; the bitmap goes
            ' to the caller.
            Dim CrossLabelFont As New Font("Arial", 12)
            Dim noDataEnteredStringSize As SizeF = CrossGraphics.MeasureString(noDataEnteredString, CrossLabelFont)
            CrossGraphics.DrawString(noDataEnteredString, CrossLabelFont, CrossBlackBrush, CInt((ImageWidth - noDataEnteredStringSize.Width) / 2), CInt((ImageHeight - noDataEnteredStringSize.Height) / 2))
            CrossLabelFont.Dispose()
            CrossGraphics.Dispose()
            Return CrossImage
        End If
        ' Same K and axis maximum as XceedCrossGraph.
        Dim pointKValue As Double = Math.Round((Data.Receipts * Data.ConstantCost) / (Data.Receipts - Data.VariableCost), 2)
        Dim maxAxisValue As Double = Math.Round(Data.Receipts * 1.1 / 1000) * 1000
        If pointKValue > Data.Receipts Then
            maxAxisValue = Math.Round(pointKValue * 1.1 / 1000) * 1000
        End If
        Dim fontSize As Integer = 16
        TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Dim TitleSize As SizeF = CrossGraphics.MeasureString(Title, TitleFont)
        'если ширина строки больше ШИРИНЫ грацфика
        While (TitleSize.Width > ImageWidth)
            'высвободить TitleFont
            TitleFont.Dispose()
            fontSize -= 1
            TitleFont = New Font(TitleFont.FontFamily, fontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            TitleSize = CrossGraphics.MeasureString(Title, TitleFont)
        End While

        Dim LabelFont As New Font(TitleFont.FontFamily, 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        ' axisLabelFont keeps the 8-point font, because DrawCommonAxes takes LabelFont ByRef and
        ' replaces it with a 10-point font. After that call LabelFont is the 10-point font used by
        ' DrawCommonNote, and both are disposed at the end.
        Dim axisLabelFont As Font = LabelFont
        ' Side margins are sized by the printed width of maxAxisValue.
        Dim stringSize As SizeF = CrossGraphics.MeasureString(maxAxisValue.ToString(), LabelFont)


        ' The top margin reserves 1.6 title heights; the bottom reserves three label heights for
        ' tick labels and the receipts caption.
        Dim indentTop As Integer = CInt(Math.Ceiling(TitleSize.Height * 1.6))
        Dim indentBottom As Integer = CInt(Math.Ceiling(stringSize.Height * 3))
        Dim indentLeft As Integer = CInt(Math.Ceiling(stringSize.Width)) + 8
        Dim indentRight As Integer = CInt(Math.Ceiling(stringSize.Width)) + 8

        Dim workAreaWidth As Integer = ImageWidth - indentLeft - indentRight
        Dim workAreaHeight As Integer = ImageHeight - indentTop - indentBottom

        ' Pixels per unit on each axis. Both axes span 0 to maxAxisValue, so the sales line is the
        ' work area's diagonal; work width 400 with maxAxis 1000 gives 0.4.
        Dim Xkoeff As Double = workAreaWidth / maxAxisValue
        Dim Ykoeff As Double = workAreaHeight / maxAxisValue
        ' Hatching and cost lines come first, so the grid, axes and notes are drawn over them.
        DrawCommonCrossLine(CrossGraphics, indentLeft, indentTop, workAreaHeight, workAreaWidth, Data, maxAxisValue, pointKValue, Xkoeff, Ykoeff)

        DrawCommonAxes(maxAxisValue, pointKValue, Xkoeff, Ykoeff, _
            indentLeft, indentTop, workAreaHeight, workAreaWidth, ImageHeight, CrossGraphics, LabelFont, stringSize, Data.Unit)

        Dim firstLabelFont As New Font(TitleFont.FontFamily, 12, FontStyle.Regular, GraphicsUnit.Point)
        Dim K_Size As SizeF = CrossGraphics.MeasureString("K", firstLabelFont)
        ' The K letter's bottom-right corner sits at the K point, so the letter appears up and to
        ' the left of the dot.
        CrossGraphics.DrawString("K", firstLabelFont, CrossBlackBrush, indentLeft + GetScaledValue(pointKValue, Xkoeff) - K_Size.Width, indentTop + workAreaHeight - GetScaledValue(pointKValue, Ykoeff) - K_Size.Height)

        DrawCommonNote(CrossGraphics, pointKValue, maxAxisValue, indentLeft, indentTop, workAreaHeight, Xkoeff, Ykoeff, Data, LabelFont, workAreaWidth)
        firstLabelFont.Dispose()
        LabelFont.Dispose()
        axisLabelFont.Dispose()
        TitleFont.Dispose()
        CrossGraphics.Dispose()

        Return CrossImage
    End Function

    ''' <summary>
    ''' One tick: its pixel offsets from the axes origin (X across, Y up) and the value it labels.
    ''' </summary>
    Public Class PointValue
        Public Point As Point
        Public Value As Double

        Public Sub New(ByVal Point As Point, ByVal Value As Double)
            Me.Point = Point
            Me.Value = Value
        End Sub
    End Class

    ''' <summary>
    ''' Rounds value times scale to whole pixels using Math.Round's default, which rounds halves to
    ''' even: 2.5 gives 2 and 3.5 gives 4. Callers also pass scale 1 just to round a pixel
    ''' expression.
    ''' </summary>
    Public Shared Function GetScaledValue(ByVal value As Double, ByVal scale As Double) As Integer
        Return CInt(Math.Round(value * scale))
    End Function

    ''' <summary>
    ''' Builds one tick list for both axes. X ticks and labels go below the axis with vertical grid
    ''' lines, and Y ticks and labels go at the left with horizontal grid lines. It then writes the
    ''' costs caption above an upward arrow at the top of the vertical axis and centres the receipts
    ''' caption under the plot. LabelFont is ByRef and comes back as a new 10-point font.
    ''' </summary>
    Public Shared Sub DrawCommonAxes(ByVal maxAxis As Double, ByVal pointK As Double, ByVal scaleX As Double, ByVal scaleY As Double, ByVal IndentLeft As Integer, ByVal IndentTop As Integer, ByVal WorkAreaHeight As Integer, ByVal WorkAreaWidth As Integer, ByVal ImageHeight As Integer, ByVal g As Graphics, ByRef LabelFont As Font, ByVal LabelSize As SizeF, ByVal unit As String)
        Dim vSerif As New ArrayList() 'verey Serif
        Dim partNum As Integer = 5
        Dim MajorEndTick As Double = 0

        Dim step1, step2 As Double
        step1 = 0
        ' Same tick rule as SetValueAxis. K is added right after the tick below it, so the list
        ' stays in ascending order.
        step2 = Math.Round(maxAxis / partNum)
        Dim Point As Point
        For i As Integer = 1 To partNum
            MajorEndTick = i * step2
            If i + 1 = partNum Then
                step1 = maxAxis
            Else
                step1 = (i + 1) * step2
            End If
            vSerif.Add(New PointValue(New Point(GetScaledValue(MajorEndTick, scaleX), GetScaledValue(MajorEndTick, scaleY)), MajorEndTick))
            If pointK >= MajorEndTick AndAlso pointK < step1 Then
                vSerif.Add(New PointValue(New Point(GetScaledValue(pointK, scaleX), GetScaledValue(pointK, scaleY)), pointK))
            End If
        Next

        'X labels draw
        g.DrawLine(BlackPen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight)
        For i As Integer = 0 To vSerif.Count - 1
            Dim p As PointValue = CType(vSerif(i), PointValue)
            Point = p.Point
            g.DrawLine(BlackPen, IndentLeft + Point.X, IndentTop + WorkAreaHeight, IndentLeft + Point.X, IndentTop + WorkAreaHeight + 3)
            Dim strValue As String = p.Value.ToString()
            Dim size As SizeF = g.MeasureString(strValue, LabelFont)
            g.DrawString(strValue, LabelFont, CrossBlackBrush, IndentLeft + Point.X - size.Width / 2, IndentTop + WorkAreaHeight + 8)
            g.DrawLine(LightgrayLinePen, IndentLeft + Point.X, IndentTop, IndentLeft + Point.X, IndentTop + WorkAreaHeight)
        Next

        'Y label draw
        g.DrawLine(BlackPen, IndentLeft, IndentTop, IndentLeft, IndentTop + WorkAreaHeight)
        For i As Integer = 0 To vSerif.Count - 1
            Dim p As PointValue = CType(vSerif(i), PointValue)
            Point = p.Point
            g.DrawLine(BlackPen, IndentLeft - 3, IndentTop + WorkAreaHeight - Point.Y, IndentLeft, IndentTop + WorkAreaHeight - Point.Y)
            Dim strValue As String = p.Value.ToString()
            Dim size As SizeF = g.MeasureString(strValue, LabelFont)
            ' Y labels are left-aligned at x = 2 and vertically centred on their tick.
            g.DrawString(strValue, LabelFont, CrossBlackBrush, 2, IndentTop + WorkAreaHeight - Point.Y - LabelSize.Height / 2)
            g.DrawLine(LightgrayLinePen, IndentLeft, IndentTop + WorkAreaHeight - Point.Y, IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - Point.Y)
        Next

        'X legend draw
        Dim legendX As Integer = IndentLeft
        ' Point still holds the last entry from the Y loop, the top tick at maxAxis, so the
        ' caption arrow starts there and rises 20 pixels.
        Dim legendY As Integer = IndentTop + WorkAreaHeight - Point.Y - 20
        g.DrawLine(BlackPen, legendX, IndentTop + WorkAreaHeight - Point.Y, legendX, legendY)
        DrawArrow(g, legendX, legendY, ArrowType.Up)
        ' The new font replaces the caller's reference; the old one is not disposed here.
        LabelFont = New Font(LabelFont.FontFamily, 10)
        Dim strLegendX As String = String.Format("Затраты, доходы, {0}", unit)
        Dim sizeX As SizeF = g.MeasureString(strLegendX, LabelFont)
        g.DrawString(strLegendX, LabelFont, CrossBlackBrush, legendX + 10, CSng(legendY - Math.Round(sizeX.Height / 2)))

        'Y legend draw
        Dim strLegendY As String = String.Format("Выручка от реализации, {0}", unit)
        Dim sizeY As SizeF = g.MeasureString(strLegendY, LabelFont)
        ' The receipts caption is centred under the work area, 2 pixels above the image bottom.
        g.DrawString(strLegendY, LabelFont, CrossBlackBrush, CSng(IndentLeft + Math.Round((WorkAreaWidth - sizeY.Width) / 2)), ImageHeight - sizeY.Height - 2)
    End Sub

    ''' <summary>
    ''' Pixel version of DrawXceedNote. Each annotation picks an X, converts chart values to pixel
    ''' heights with the scales, and draws a leader line, arrowheads and a label. Y1 holds
    ''' horizontal pixel offsets; X1 and X2 are heights above the axis for the first two notes and
    ''' screen rows for the later ones.
    ''' </summary>
    Public Shared Sub DrawCommonNote(ByVal g As Graphics, ByVal pointK As Double, ByVal maxAxis As Double, ByVal IndentLeft As Integer, ByVal IndentTop As Integer, ByVal WorkAreaHeight As Integer, ByVal scaleX As Double, ByVal scaleY As Double, ByVal Data As CrossValue, ByVal LabelFont As Font, ByVal WorkAreaWidth As Integer)
        Dim X1, X2, Y1, Y2 As Integer
        Dim x As Double
        Dim _y As Double
        Dim Length As Integer
        Dim Size As SizeF

        'линии затраты
        '1-ая линия переменных издержек
        x = pointK / 3
        ' The variable-cost note sits at K/3, spanning from the axis up to the variable cost line.
        Y1 = GetScaledValue(x, scaleX)
        X1 = 0

        X2 = GetScaledValue(CrossFunction(Data, x, False), scaleY)

        g.DrawLine(BlackPen, IndentLeft + Y1, IndentTop + WorkAreaHeight - X1, IndentLeft + Y1, IndentTop + WorkAreaHeight - X2)
        DrawArrow(g, IndentLeft + Y1, IndentTop + WorkAreaHeight - X1, ArrowType.Down)
        DrawArrow(g, IndentLeft + Y1, IndentTop + WorkAreaHeight - X2, ArrowType.Up)
        Dim string1 As String = "Переменные издержки"

        Size = g.MeasureString(string1, LabelFont)
        ' The label is vertically centred on the segment: its top sits half of (text height plus
        ' segment length) above the lower end.
        g.DrawString(string1, LabelFont, CrossBlackBrush, IndentLeft + Y1 + 2, IndentTop + WorkAreaHeight - X1 - GetScaledValue((Size.Height + (IndentTop + WorkAreaHeight - X1 - (IndentTop + WorkAreaHeight - X2))) / 2, 1))

        '2-ая линия переменных расхов
        x = pointK + (maxAxis - pointK) / 3
        Y1 = GetScaledValue(x, scaleX)
        ' X is recomputed from the rounded pixel column, so cost values are taken exactly where
        ' the line is drawn.
        x = (IndentLeft + Y1 - IndentLeft) / scaleX
        X1 = GetScaledValue(CrossFunction(Data, x, False), scaleY)

        X2 = GetScaledValue(CrossFunction(Data, x, True), scaleY)

        g.DrawLine(BlackPen, IndentLeft + Y1, IndentTop + WorkAreaHeight - X1, IndentLeft + Y1, IndentTop + WorkAreaHeight - X2)
        DrawArrow(g, IndentLeft + Y1, IndentTop + WorkAreaHeight - X1, ArrowType.Down)
        DrawArrow(g, IndentLeft + Y1, IndentTop + WorkAreaHeight - X2, ArrowType.Up)

        Dim string2 As String = "Постоянные издержки"
        Size = g.MeasureString(string2, LabelFont)
        ' If the one-line caption would cross the work area's right edge, it is split over two
        ' lines and measured again.
        If (IndentLeft + Y1 + 2 + Size.Width >= WorkAreaWidth + IndentLeft) Then
            string2 = String.Format("Постоянные{0}издержки", vbNewLine)
        End If

        Size = g.MeasureString(string2, LabelFont)

        g.DrawString(string2, LabelFont, CrossBlackBrush, IndentLeft + Y1 + 2, IndentTop + WorkAreaHeight - X1 - GetScaledValue((Size.Height + (IndentTop + WorkAreaHeight - X1 - (IndentTop + WorkAreaHeight - X2))) / 2, 1))

        'объем продаж
        Y1 -= 20
        ' The sales note sits 20 pixels left of the fixed-cost line. Its start height is x*scaleY
        ' because the sales value equals X; the leader rises 30 pixels to a label centred above
        ' it.
        x = (IndentLeft + Y1 - IndentLeft) / scaleX
        Length = GetScaledValue(x, scaleY)
        X1 = IndentTop + WorkAreaHeight - Length
        X2 = X1 - 30
        g.DrawLine(BlackPen, IndentLeft + Y1, X1, IndentLeft + Y1, X2)
        DrawArrow(g, IndentLeft + Y1, X1, ArrowType.Down)
        Dim string3 As String = "Объем продаж"
        Size = g.MeasureString(string3, LabelFont)
        g.DrawString(string3, LabelFont, CrossBlackBrush, IndentLeft + Y1 - GetScaledValue(Size.Width / 2, 1), X2 - Size.Height)

        'область чистой прибыли
        x = pointK + (maxAxis - pointK) / 2
        ' The profit note is at the midpoint of K to maxAxis. The arrow lands halfway between the
        ' total cost (tp) and sales (bt) heights, the leader ends 30 pixels above the sales line,
        ' and the label shifts left by two thirds of its width.
        Y1 = GetScaledValue(x, scaleX)
        _y = CrossFunction(Data, x, True)
        Dim tp As Integer = GetScaledValue(_y, scaleY)
        Dim bt As Integer = GetScaledValue(x, scaleY)
        X1 = IndentTop + WorkAreaHeight - (tp + GetScaledValue((bt - tp) / 2, 1))
        X2 = IndentTop + WorkAreaHeight - bt - 30
        g.DrawLine(BlackPen, IndentLeft + Y1, X1, IndentLeft + Y1, X2)
        DrawArrow(g, IndentLeft + Y1, X1, ArrowType.Down)
        Dim string4 As String = "Область чистой прибыли"
        Size = g.MeasureString(string4, LabelFont)
        g.DrawString(string4, LabelFont, CrossBlackBrush, IndentLeft + Y1 - GetScaledValue(Size.Width * 2 / 3, 1), X2 - Size.Height)

        'область чистых убытков
        x = pointK / 3
        ' The loss note is at K/3, where total cost (bt) lies above sales (tp). The arrow lands
        ' halfway between them, and the label's bottom sits halfway between total cost and the K
        ' level.
        Y1 = GetScaledValue(x, scaleX)
        tp = GetScaledValue(x, scaleY)
        bt = GetScaledValue(CrossFunction(Data, x, True), scaleY)
        X1 = IndentTop + WorkAreaHeight - (tp + GetScaledValue((bt - tp) / 2, 1))

        Dim string5 As String = "Область чистых убытков"
        Size = g.MeasureString(string5, LabelFont)

        X2 = IndentTop + WorkAreaHeight - (bt + GetScaledValue((GetScaledValue(pointK, scaleY) - bt) / 2, 1))
        g.DrawLine(BlackPen, IndentLeft + Y1, X1, IndentLeft + Y1, X2)
        DrawArrow(g, IndentLeft + Y1, X1, ArrowType.Down)
        g.DrawString(string5, LabelFont, CrossBlackBrush, IndentLeft + Y1 - GetScaledValue(Size.Width / 2, 1), X2 - Size.Height)

        'Валовые издержки. валовая стоимость
        x = pointK * 2 / 3
        Y1 = GetScaledValue(x, scaleX)
        Length = GetScaledValue(CrossFunction(Data, x, True), scaleY)
        X1 = IndentTop + WorkAreaHeight - Length 'start point
        Dim string6 As String = String.Format("Валовые издержки,{0}валовая стоимость", vbNewLine)
        Size = g.MeasureString(string6, LabelFont)
        Dim heightByPointK As Integer = GetScaledValue(pointK, scaleY)
        ' gap is the room left between a label placed on the cost line and the K level. At 30
        ' pixels or less, the label's bottom goes half its height above the K level; otherwise the
        ' leader is 30 pixels long.
        Dim gap As Integer = CInt(heightByPointK - Size.Height - Length)
        If gap <= 30 Then
            X2 = CInt(IndentTop + WorkAreaHeight - (heightByPointK + Size.Height / 2))
        Else
            X2 = X1 - 30
        End If
        g.DrawLine(BlackPen, IndentLeft + Y1, X1, IndentLeft + Y1, X2)
        DrawArrow(g, IndentLeft + Y1, X1, ArrowType.Down)
        g.DrawString(string6, LabelFont, CrossBlackBrush, IndentLeft + Y1 - GetScaledValue(Size.Width / 2, 1), X2 - Size.Height)

    End Sub


    ''' <summary>
    ''' Fills a triangle with its tip at (x, y) and an 8-pixel base 8 pixels behind it; Up puts the
    ''' base below the tip.
    ''' </summary>
    Public Shared Sub DrawArrow(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal arrow As ArrowType)
        Dim listPoint As New ArrayList()
        listPoint.Add(New Point(x, y))
        Select Case arrow
            Case ArrowType.Up
                listPoint.Add(New Point(x - 4, y + 8))
                listPoint.Add(New Point(x + 4, y + 8))
            Case ArrowType.Down
                listPoint.Add(New Point(x - 4, y - 8))
                listPoint.Add(New Point(x + 4, y - 8))
            Case ArrowType.Left
                listPoint.Add(New Point(x - 8, y - 4))
                listPoint.Add(New Point(x - 8, y + 4))
            Case ArrowType.Right
                listPoint.Add(New Point(x + 8, y - 4))
                listPoint.Add(New Point(x + 8, y + 4))
        End Select
        g.FillPolygon(CrossBlackBrush, CType(listPoint.ToArray(GetType(Point)), Point()))
    End Sub

    'space area
    Public Shared Sub DrawCommonCrossLine(ByVal g As Graphics, ByVal IndentLeft As Integer, ByVal IndentTop As Integer, ByVal WorkAreaHeight As Integer, ByVal WorkAreaWidth As Integer, ByVal Data As CrossValue, ByVal maxAxis As Double, ByVal pointK As Double, ByVal scaleX As Double, ByVal scaleY As Double)
        ' PK_X and PK_Y are K in pixels. The work area's top-right corner is (maxAxis, maxAxis),
        ' the end of the sales line, because both axes share one maximum. The hatch brush is
        ' created per call and disposed at the end.
        Dim PK_X As Integer = GetScaledValue(pointK, scaleX)
        Dim PK_Y As Integer = GetScaledValue(pointK, scaleY)
        Dim spaceBrush As Brush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Color.White, Color.Black)
        Dim listPoint As New ArrayList()
        ' Loss triangle: the origin, ConstantCost on the vertical axis and the K point, lying
        ' between the sales and total cost lines.
        listPoint.Add(New Point(IndentLeft, IndentTop + WorkAreaHeight))
        listPoint.Add(New Point(IndentLeft, IndentTop + WorkAreaHeight - GetScaledValue(Data.ConstantCost, scaleY)))
        listPoint.Add(New Point(IndentLeft + PK_X, IndentTop + WorkAreaHeight - PK_Y))
        g.FillPolygon(spaceBrush, CType(listPoint.ToArray(GetType(Point)), Point()))
        listPoint = New ArrayList()
        ' Profit triangle: the K point, the sales line's end at the top-right corner, and total
        ' cost at maxAxis on the right edge.
        listPoint.Add(New Point(IndentLeft + PK_X, IndentTop + WorkAreaHeight - PK_Y))
        listPoint.Add(New Point(IndentLeft + WorkAreaWidth, IndentTop))
        listPoint.Add(New Point(IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, True), scaleY)))
        g.FillPolygon(spaceBrush, CType(listPoint.ToArray(GetType(Point)), Point()))

        'draw costs
        g.DrawLine(BlackPen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, IndentTop)
        ' Total cost line from ConstantCost at the left edge to its value at maxAxis; the line
        ' just before it is the sales diagonal.
        g.DrawLine(BlackPen, IndentLeft, IndentTop + WorkAreaHeight - GetScaledValue(Data.ConstantCost, scaleY), IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, True), scaleY))

        'draw a Volume
        g.DrawLine(BlackPen, IndentLeft, IndentTop + WorkAreaHeight, IndentLeft + WorkAreaWidth, IndentTop + WorkAreaHeight - GetScaledValue(CrossFunction(Data, maxAxis, False), scaleY))

        ' Guides run from K across to the vertical axis and down to the horizontal axis, followed
        ' by a 6-pixel dot centred on K.
        g.DrawLine(BlackPen, IndentLeft, IndentTop + WorkAreaHeight - PK_Y, IndentLeft + PK_X, IndentTop + WorkAreaHeight - PK_Y)
        g.DrawLine(BlackPen, IndentLeft + PK_X, IndentTop + WorkAreaHeight - PK_Y, IndentLeft + PK_X, IndentTop + WorkAreaHeight)

        g.FillEllipse(CrossBlackBrush, IndentLeft + PK_X - 3, IndentTop + WorkAreaHeight - PK_Y - 3, 6, 6)
        spaceBrush.Dispose()
    End Sub

#End Region
End Class
