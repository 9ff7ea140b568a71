Imports GALRIRIX.GARTARO.Common
Namespace MailViews
    ''' <summary>
    ''' вид '№' писем в гриде
    ''' </summary>
    Public Class MailOutCellViewer : Inherits GALRIRIX.GARTARO.UIBase.ViewRowBase

        ''' <summary>
        ''' отрисовывает номер письма в ячейке
        ''' </summary>
        ''' <param name="e">Аргументы отрисовки</param>
        ''' <param name="cell">Ячейка</param>
        ''' <returns>True</returns>
        Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
            ' The column holds the numeric "_mail_no" key. The original mail_number text is taken
            ' from the source row that the grid row is bound to and painted instead, so sorting
            ' and grouping do not affect it.
            Dim m_Row As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
            Dim m_Letter As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow = CType(CType(m_Row.SourceObject, DataRowView).Row, GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow)
            Me.Paint(e, cell, m_Letter.mail_number)
            Return True
        End Function

    End Class
End Namespace
