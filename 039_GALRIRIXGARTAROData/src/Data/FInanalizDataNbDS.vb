' Builds a DataSet with one typed table whose columns repeat those of FinanalizDataDS's table.
' They run from data_id, finanaliz_id and date_pick through the Double figures: the b and r lines,
' cr90 and lease. Its rows inherit FinanalizDataDS.FinanalizDataRow, so they expose the same typed
' properties and can be passed wherever a FinanalizDataRow is expected. Rows are made with
' NewFinanalizDataNbRow and stored with AddFinanalizDataNbRow.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The figures of a financial analysis by date, for averaging a row from its neighbours. Pattern: ManagerDS.vb.</summary>
    Partial Public Class FInanalizDataNbDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "FInanalizDataNbDS"
            ' Registers the table under the name the FinanalizDataNb property reads back.
            Tables.Add(New FinanalizDataNbDataTable())
        End Sub

        Public ReadOnly Property FinanalizDataNb As FinanalizDataNbDataTable
            Get
                ' Yields Nothing if no table holds that name. If a table of another type held it,
                ' CType would throw InvalidCastException.
                Return CType(Tables("FinanalizDataNb"), FinanalizDataNbDataTable)
            End Get
        End Property

        Public Class FinanalizDataNbDataTable
            Inherits TypedTable(Of FinanalizDataNbRow)

            Public Sub New()
                ' The second argument, Finanaliz_data, is the same one FinanalizDataDataTable
                ' passes, while the first names differ.
                MyBase.New("FinanalizDataNb", "Finanaliz_data")
                ' The inherited row properties address columns by these names, so this list needs
                ' every name FinanalizDataDataTable adds. Adding a figure there means adding it
                ' here too, with the same type.
                AddColumn("data_id", GetType(Guid), True)
                AddColumn("finanaliz_id", GetType(Guid))
                AddColumn("date_pick", GetType(DateTime))
                AddColumn("b110", GetType(Double))
                AddColumn("b120", GetType(Double))
                AddColumn("b130", GetType(Double))
                AddColumn("b135", GetType(Double))
                AddColumn("b140", GetType(Double))
                AddColumn("b145", GetType(Double))
                AddColumn("b150", GetType(Double))
                AddColumn("b190", GetType(Double))
                AddColumn("b210", GetType(Double))
                AddColumn("b211", GetType(Double))
                AddColumn("b212", GetType(Double))
                AddColumn("b213", GetType(Double))
                AddColumn("b214", GetType(Double))
                AddColumn("b215", GetType(Double))
                AddColumn("b216", GetType(Double))
                AddColumn("b217", GetType(Double))
                AddColumn("b220", GetType(Double))
                AddColumn("b230", GetType(Double))
                AddColumn("b231", GetType(Double))
                AddColumn("b240", GetType(Double))
                AddColumn("b241", GetType(Double))
                AddColumn("b250", GetType(Double))
                AddColumn("b260", GetType(Double))
                AddColumn("b270", GetType(Double))
                AddColumn("b290", GetType(Double))
                AddColumn("b300", GetType(Double))
                AddColumn("b410", GetType(Double))
                AddColumn("b411", GetType(Double))
                AddColumn("b420", GetType(Double))
                AddColumn("b430", GetType(Double))
                AddColumn("b431", GetType(Double))
                AddColumn("b432", GetType(Double))
                AddColumn("b470", GetType(Double))
                AddColumn("b490", GetType(Double))
                AddColumn("b510", GetType(Double))
                AddColumn("b515", GetType(Double))
                AddColumn("b520", GetType(Double))
                AddColumn("b590", GetType(Double))
                AddColumn("b610", GetType(Double))
                AddColumn("b620", GetType(Double))
                AddColumn("b621", GetType(Double))
                AddColumn("b622", GetType(Double))
                AddColumn("b623", GetType(Double))
                AddColumn("b624", GetType(Double))
                AddColumn("b625", GetType(Double))
                AddColumn("b630", GetType(Double))
                AddColumn("b640", GetType(Double))
                AddColumn("b650", GetType(Double))
                AddColumn("b660", GetType(Double))
                AddColumn("b690", GetType(Double))
                AddColumn("b700", GetType(Double))
                AddColumn("b940", GetType(Double))
                AddColumn("b960", GetType(Double))
                AddColumn("r010", GetType(Double))
                AddColumn("r020", GetType(Double))
                AddColumn("r029", GetType(Double))
                AddColumn("r030", GetType(Double))
                AddColumn("r040", GetType(Double))
                AddColumn("r050", GetType(Double))
                AddColumn("r060", GetType(Double))
                AddColumn("r070", GetType(Double))
                AddColumn("r080", GetType(Double))
                AddColumn("r090", GetType(Double))
                AddColumn("r100", GetType(Double))
                AddColumn("r140", GetType(Double))
                AddColumn("r141", GetType(Double))
                AddColumn("r142", GetType(Double))
                AddColumn("r150", GetType(Double))
                AddColumn("r190", GetType(Double))
                AddColumn("r200", GetType(Double))
                AddColumn("cr90", GetType(Double))
                ' lease ends the list in the same place as in FinanalizDataDataTable, so the two
                ' tables keep one column order.
                AddColumn("lease", GetType(Double))
            End Sub

            ''' <summary>
            ''' Returns the derived row type, so the result also serves as a
            ''' FinanalizDataDS.FinanalizDataRow.
            ''' </summary>
            Public Function NewFinanalizDataNbRow() As FinanalizDataNbRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws ArgumentException for a row that belongs to another table, so a row
            ''' made by FinanalizDataDS's table can't be added here.
            ''' </summary>
            Public Sub AddFinanalizDataNbRow(ByVal row As FinanalizDataNbRow)
                Rows.Add(row)
            End Sub
        End Class

        ''' <summary>A row of figures: the same columns as FinanalizDataDS's rows.</summary>
        Public Class FinanalizDataNbRow
            Inherits FinanalizDataDS.FinanalizDataRow

            ''' <summary>
            ''' Passes the builder straight to FinanalizDataRow's constructor; every property this
            ''' row has is inherited.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
        End Class

    End Class

End Namespace
