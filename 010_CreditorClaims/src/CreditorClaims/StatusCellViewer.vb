' Paints request rows in the grid with three cell viewers. Two draw the description that a code
' maps to, one for request status and one for request type. The third draws a status icon centred
' in its cell. All pick a vertical offset from the graphics' vertical DPI, with values for 96 and
' 120 only.
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Вывод состояния запроса
''' </summary>
''' <remarks></remarks>
Public Class StatusCellViewer
    Inherits CellViewerBase

#Region "Конструкторы"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region


#Region "Методы"

    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim y As Integer
        Dim _dpiKoef As Single = e.Graphics.DpiY
        ' At 96 DPI the text sits 4 units down and at 120 DPI 1 unit; any other DPI leaves y at 0.
        If _dpiKoef = 96 Then
            y = 4
        ElseIf _dpiKoef = 120 Then
            y = 1
        End If

        Dim paintBrush As Brush
        paintBrush = New SolidBrush(cell.ForeColor)
        ' The cell value is treated as a StatusRequest code and replaced by its description, then
        ' drawn at x = 3 in the cell's fore colour and font.
        e.Graphics.DrawString(GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString(), GetType(GALRIRIX.GARTARO.Data.StatusRequest)), cell.Font, paintBrush, New PointF(3, y))
        Return True
    End Function

#End Region
End Class

''' <summary>
''' Вывод типа запроса
''' </summary>
''' <remarks></remarks>
Public Class TypeCellViewer
    Inherits CellViewerBase

#Region "Конструкторы"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Методы"


    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim y As Integer
        Dim _dpiKoef As Single = e.Graphics.DpiY
        If _dpiKoef = 96 Then
            y = 4
        ElseIf _dpiKoef = 120 Then
            y = 1
        End If

        Dim paintBrush As Brush
        paintBrush = New SolidBrush(cell.ForeColor)
        ' Works like the status viewer, but looks the code up in TypeRequest and passes an integer
        ' Point.
        e.Graphics.DrawString(GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString(), GetType(GALRIRIX.GARTARO.Data.TypeRequest)), cell.Font, paintBrush, New Point(3, y))
        Return True
    End Function

#End Region
End Class

''' <summary>
''' Вывод изображения статуса
''' </summary>
''' <remarks></remarks>
Public Class ImageStatusCellViewer
    Inherits CellViewerBase

#Region "Конструкторы"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Методы"

    Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
        Dim paintBrush As Brush
        paintBrush = New SolidBrush(cell.ForeColor)

        Dim _StatusRequest As GALRIRIX.GARTARO.Data.StatusRequest
        _StatusRequest = CType(GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetValueByCode(GetType(GALRIRIX.GARTARO.Data.StatusRequest), cell.Value.ToString()), GALRIRIX.GARTARO.Data.StatusRequest)

        Dim _columnWidth As Integer = cell.ParentColumn.Width
        Dim _rowHeight As Integer = cell.ParentRow.Height

        ' Sized for a 10-unit-wide icon: a 50-wide column gives (50 - 10) / 2 = 20.
        Dim paddingLeft As Integer = (_columnWidth - 10) / 2

        Dim paddingTop As Integer
        Dim _dpiKoef As Single = e.Graphics.DpiY
        ' With a 30-high row, 96 DPI gives (30 - 22) / 2 = 4, and 120 DPI gives 5.5, which the
        ' Integer assignment rounds to 6; other DPIs leave 0.
        If _dpiKoef = 96 Then
            paddingTop = (_rowHeight - 22) / 2
        ElseIf _dpiKoef = 120 Then
            paddingTop = (_rowHeight - 19) / 2
        End If


        ' Statuses other than these three draw nothing, yet True is still returned.
        Select Case _StatusRequest
            Case GALRIRIX.GARTARO.Data.StatusRequest.NotFound
                e.Graphics.DrawImage(IconList.GetImage("NotFound.png"), paddingLeft, paddingTop)
            Case GALRIRIX.GARTARO.Data.StatusRequest.Processing
                e.Graphics.DrawImage(IconList.GetImage("Processing.png"), paddingLeft, paddingTop)
            Case GALRIRIX.GARTARO.Data.StatusRequest.CompletedSuccessfully
                e.Graphics.DrawImage(IconList.GetImage("Success.png"), paddingLeft, paddingTop)
        End Select

        Return True
    End Function

#End Region
End Class
End Namespace
