' Reads inventory workbooks through ExcelReader and the document parsers, with no database. Each
' test builds an .xls with NPOI, opens it, and gets a line parser from OSDocParser or
' MaterialDocParser. Each Parse call returns the next item, and Nothing after the last one. The
' sheets carry a form code and a column-number row above the data; the tests vary the title line,
' an empty name, and a numbered table above the header. The last test reads a raw row with
' ReadLine.
Imports System.IO
Imports GALRIRIX.Interop
Imports GALRIRIX.KmImport
Imports GALRIRIX.KmImport.FromExcel.Inventory
Imports NPOI.HSSF.UserModel
Imports Xunit

Public Class InventoryImportTests

    ''' <summary>
    ''' The same 1-based helper as in the estate import tests: NPOI counts rows and cells from 0,
    ''' and a missing row is created on demand.
    ''' </summary>
    Private Shared Sub SetCell(sheet As NPOI.SS.UserModel.ISheet, row As Integer, column As Integer, text As String)
        Dim r = If(sheet.GetRow(row - 1), sheet.CreateRow(row - 1))
        r.CreateCell(column - 1).SetCellValue(text)
    End Sub

    ''' <summary>An inventory of fixed assets (OKUD 0317001) with its column-number row and two assets.</summary>
    Private Shared Function WriteInventory(secondName As String, Optional withTitle As Boolean = True) As String
        ' secondName lets a test leave the second asset unnamed; withTitle False leaves row 5 as
        ' the first filled row.
        Dim book As New HSSFWorkbook()
        Dim sheet = book.CreateSheet("ИНВ-1")
        If withTitle Then SetCell(sheet, 1, 1, "Унифицированная форма № ИНВ-1")
        SetCell(sheet, 5, 119, "0317001")
        SetCell(sheet, 10, 1, "1") : SetCell(sheet, 10, 7, "2") : SetCell(sheet, 10, 32, "3") : SetCell(sheet, 10, 137, "14")
        SetCell(sheet, 11, 1, "1") : SetCell(sheet, 11, 7, "Станок токарный") : SetCell(sheet, 11, 72, "000123")
        SetCell(sheet, 11, 62, "1998") : SetCell(sheet, 11, 102, "1") : SetCell(sheet, 11, 121, "1") : SetCell(sheet, 11, 129, "15000")
        ' The second row holds only its number and name: no inventory number, year or price.
        SetCell(sheet, 12, 1, "2") : SetCell(sheet, 12, 7, secondName)
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub An_inventory_of_fixed_assets_is_read_row_by_row_from_the_workbook()
        Using reader As New ExcelReader(WriteInventory("Кран мостовой"))
            reader.Open()
            Dim lines As ILineParser = New OSDocParser(reader).GetLineParser()

            ' The year alone becomes the first of January of that year. The comment is expected to
            ' note the actual cost that the row lacks.
            Dim first = CType(lines.Parse(), IKmItemOS)
            Assert.Equal("Станок токарный", first.Name)
            Assert.Equal("000123", first.InventoryNumber)
            Assert.Equal(New Date(1998, 1, 1), first.DateCreate)
            Assert.Equal(15000.0, first.PriceBalance)
            Assert.Contains("Фактическая стоимость не указана.", first.Comment)
            Assert.Equal("Кран мостовой", lines.Parse().Name)
            ' Nothing after the last asset is the parser's end signal.
            Assert.Null(lines.Parse())
        End Using
    End Sub

    ' A sheet whose first filled row is the form code (row 5), without the form's title line:
    ' the column-number row below is still found.
    <Fact>
    Public Sub An_inventory_without_its_title_line_is_read()
        Using reader As New ExcelReader(WriteInventory("Кран мостовой", False))
            reader.Open()
            Dim lines As ILineParser = New OSDocParser(reader).GetLineParser()

            Assert.Equal("Станок токарный", lines.Parse().Name)
        End Using
    End Sub

    <Fact>
    Public Sub A_row_without_a_name_is_refused_with_the_field_label()
        Using reader As New ExcelReader(WriteInventory(""))
            reader.Open()
            Dim lines As ILineParser = New OSDocParser(reader).GetLineParser()
            ' The first row parses normally; only the second, with an empty name, must throw and
            ' report the field's label.
            lines.Parse()

            Dim e = Assert.Throws(Of EmptyRequiredFieldException)(Function() lines.Parse())
            Assert.Equal("Наименование", e.NameRequiredField)
        End Using
    End Sub

    ' An inventory of materials (OKUD 0317004) with a small table numbered 1 and 2 above its
    ' column-number row: the materials are read from under the column-number row.
    <Fact>
    Public Sub A_numbered_row_above_the_material_header_is_not_taken_for_it()
        Dim book As New HSSFWorkbook()
        Dim sheet = book.CreateSheet("ИНВ-3")
        SetCell(sheet, 1, 1, "Унифицированная форма № ИНВ-3")
        SetCell(sheet, 5, 12, "0317004")
        ' Row 8 holds 1, 2, 3 like a column-number row, but the real header is row 10; if row 8
        ' were taken as the header, row 10 would be read as the first material.
        SetCell(sheet, 8, 1, "1") : SetCell(sheet, 8, 2, "2") : SetCell(sheet, 8, 3, "3")
        SetCell(sheet, 10, 1, "1") : SetCell(sheet, 10, 2, "2") : SetCell(sheet, 10, 6, "6") : SetCell(sheet, 10, 13, "13")
        SetCell(sheet, 11, 1, "1") : SetCell(sheet, 11, 3, "Бумага офисная") : SetCell(sheet, 11, 5, "пачка") : SetCell(sheet, 11, 13, "2500")
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Using reader As New ExcelReader(file)
            reader.Open()
            Dim lines As ILineParser = New MaterialDocParser(reader).GetLineParser()

            Dim first = lines.Parse()
            Assert.NotNull(first)
            Assert.Equal("Бумага офисная", first.Name)
            Assert.Null(lines.Parse())
        End Using
    End Sub

    ' A row read to the last used column, as the creditors' registry import reads each row: a
    ' table that starts in column B keeps its last cell.
    <Fact>
    Public Sub A_row_read_to_the_last_column_keeps_its_last_cell_when_column_A_is_empty()
        Dim book As New HSSFWorkbook()
        Dim sheet = book.CreateSheet("Реестр")
        ' Nothing is written to column A, so the table starts in column B.
        SetCell(sheet, 1, 2, "1") : SetCell(sheet, 1, 3, "ООО Кредитор") : SetCell(sheet, 1, 4, "15000")
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Using reader As New ExcelReader(file)
            reader.Open()

            ' Four values are expected: an empty string for column A and then B to D, so the last
            ' cell, "15000", must still be at index 3.
            Assert.Equal({"", "1", "ООО Кредитор", "15000"}, reader.ReadLine(1, reader.LastColumnIndex).Cast(Of String)())
        End Using
    End Sub
End Class
