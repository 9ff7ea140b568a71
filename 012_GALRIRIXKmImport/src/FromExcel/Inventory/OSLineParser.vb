' Reads one inventory row of an Excel sheet into a KmItemOS on each Parse call. Each call advances
' the row counter inherited from BaseLineParser and checks the first column for the end of the
' data. It then reads fixed column positions through the document's reader. A blank name aborts
' the row with EmptyRequiredFieldException. Other blank values stay unset, and some of them are
' noted in the item's Russian comment.
Namespace FromExcel.Inventory
Public Class OSLineParser : Inherits BaseLineParser
    Public Sub New(ByVal DocInventory As IDocParser)
        MyBase.New(DocInventory)
        m_log = log4net.LogManager.GetLogger(GetType(OSLineParser))
    End Sub
    Public Overrides Function Parse() As IKmItem
        ' The index advances before any check, so a row that throws is still passed over on the
        ' next call.
        m_CurIndex += 1
        Dim m_Comment As New System.Text.StringBuilder
        m_Comment.AppendFormat("Импортировано из инвентаризационной описи основных средств, файл {0}.", System.IO.Path.GetFileName(DocReader.FileName))

        ' Returning Nothing tells the caller that no rows remain.
        If CheckEndData(DocParser.StartRange.Worksheet, CurIndex, 1) Then
            Return Nothing
        End If


        Dim OS As New KmItemOS


        OS.Name = DocReader.ReadCell(CurIndex, 7)
        OS.InventoryNumber = DocReader.ReadCell(CurIndex, 72)

        Dim DateCreate As String = DocReader.ReadCell(CurIndex, 62)


        Dim ActualCount As String = DocReader.ReadCell(CurIndex, 102)
        Dim ActualPrice As String = DocReader.ReadCell(CurIndex, 110)

        Dim Count As String = DocReader.ReadCell(CurIndex, 121)
        Dim PriceBalance As String = DocReader.ReadCell(CurIndex, 129)
        Dim EndCost As String = DocReader.ReadCell(CurIndex, 137)

        If OS.Name.Length = 0 Then
            Throw New EmptyRequiredFieldException("Не заполнено обязательное поле", Nothing, "Наименование")
        End If
        If DateCreate.Length > 0 Then
            ' The cell holds only a year, so the date becomes 1 January of that year. For example,
            ' 2005 gives 2005-01-01.
            OS.DateCreate = New Date(Integer.Parse(DateCreate), 1, 1)
        Else
            m_Comment.Append(" Год выпуска не указан.")
        End If
        If ActualCount.Length > 0 Then
            OS.ActualCount = Integer.Parse(ActualCount)
        Else
            m_Comment.Append(" Фактическое количество не указано.")
        End If
        If ActualPrice.Length > 0 Then
            OS.ActualPrice = DoubleParse(ActualPrice)
        ElseIf ActualCount.Length > 0 Then
            m_Comment.Append(" Фактическая стоимость не указана.")
        End If

        If Count.Length > 0 Then
            OS.Count = Integer.Parse(Count)
        End If

        If PriceBalance.Length > 0 Then
            OS.PriceBalance = DoubleParse(PriceBalance)
        End If

        If EndCost.Length > 0 Then
            OS.EndCost = DoubleParse(EndCost)
        End If
        OS.Comment = m_Comment.ToString
        Return OS
    End Function
End Class
End Namespace
