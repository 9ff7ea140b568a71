Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The figures of a financial analysis by date, for averaging a row from its neighbours. Pattern: ManagerDS.vb.</summary>
    Partial Public Class FInanalizDataNbDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "FInanalizDataNbDS"
            Tables.Add(New FinanalizDataNbDataTable())
        End Sub

        Public ReadOnly Property FinanalizDataNb As FinanalizDataNbDataTable
            Get
                Return CType(Tables("FinanalizDataNb"), FinanalizDataNbDataTable)
            End Get
        End Property

        Public Class FinanalizDataNbDataTable
            Inherits TypedTable(Of FinanalizDataNbRow)

            Public Sub New()
                MyBase.New("FinanalizDataNb", "Finanaliz_data")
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
                AddColumn("lease", GetType(Double))
            End Sub

            Public Function NewFinanalizDataNbRow() As FinanalizDataNbRow
                Return NewTypedRow()
            End Function

            Public Sub AddFinanalizDataNbRow(ByVal row As FinanalizDataNbRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class FinanalizDataNbRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property data_id As Guid
                Get
                    Return GetValue(Of Guid)("data_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("data_id", value)
                End Set
            End Property
            Public Property finanaliz_id As Guid
                Get
                    Return GetValue(Of Guid)("finanaliz_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("finanaliz_id", value)
                End Set
            End Property
            Public Function Isfinanaliz_idNull() As Boolean
                Return IsNull("finanaliz_id")
            End Function
            Public Property date_pick As DateTime
                Get
                    Return GetValue(Of DateTime)("date_pick")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_pick", value)
                End Set
            End Property
            Public Function Isdate_pickNull() As Boolean
                Return IsNull("date_pick")
            End Function
            Public Property b110 As Double
                Get
                    Return GetValue(Of Double)("b110")
                End Get
                Set(ByVal value As Double)
                    SetValue("b110", value)
                End Set
            End Property
            Public Property b120 As Double
                Get
                    Return GetValue(Of Double)("b120")
                End Get
                Set(ByVal value As Double)
                    SetValue("b120", value)
                End Set
            End Property
            Public Property b130 As Double
                Get
                    Return GetValue(Of Double)("b130")
                End Get
                Set(ByVal value As Double)
                    SetValue("b130", value)
                End Set
            End Property
            Public Property b135 As Double
                Get
                    Return GetValue(Of Double)("b135")
                End Get
                Set(ByVal value As Double)
                    SetValue("b135", value)
                End Set
            End Property
            Public Property b140 As Double
                Get
                    Return GetValue(Of Double)("b140")
                End Get
                Set(ByVal value As Double)
                    SetValue("b140", value)
                End Set
            End Property
            Public Property b145 As Double
                Get
                    Return GetValue(Of Double)("b145")
                End Get
                Set(ByVal value As Double)
                    SetValue("b145", value)
                End Set
            End Property
            Public Property b150 As Double
                Get
                    Return GetValue(Of Double)("b150")
                End Get
                Set(ByVal value As Double)
                    SetValue("b150", value)
                End Set
            End Property
            Public Property b190 As Double
                Get
                    Return GetValue(Of Double)("b190")
                End Get
                Set(ByVal value As Double)
                    SetValue("b190", value)
                End Set
            End Property
            Public Property b210 As Double
                Get
                    Return GetValue(Of Double)("b210")
                End Get
                Set(ByVal value As Double)
                    SetValue("b210", value)
                End Set
            End Property
            Public Property b211 As Double
                Get
                    Return GetValue(Of Double)("b211")
                End Get
                Set(ByVal value As Double)
                    SetValue("b211", value)
                End Set
            End Property
            Public Property b212 As Double
                Get
                    Return GetValue(Of Double)("b212")
                End Get
                Set(ByVal value As Double)
                    SetValue("b212", value)
                End Set
            End Property
            Public Property b213 As Double
                Get
                    Return GetValue(Of Double)("b213")
                End Get
                Set(ByVal value As Double)
                    SetValue("b213", value)
                End Set
            End Property
            Public Property b214 As Double
                Get
                    Return GetValue(Of Double)("b214")
                End Get
                Set(ByVal value As Double)
                    SetValue("b214", value)
                End Set
            End Property
            Public Property b215 As Double
                Get
                    Return GetValue(Of Double)("b215")
                End Get
                Set(ByVal value As Double)
                    SetValue("b215", value)
                End Set
            End Property
            Public Property b216 As Double
                Get
                    Return GetValue(Of Double)("b216")
                End Get
                Set(ByVal value As Double)
                    SetValue("b216", value)
                End Set
            End Property
            Public Property b217 As Double
                Get
                    Return GetValue(Of Double)("b217")
                End Get
                Set(ByVal value As Double)
                    SetValue("b217", value)
                End Set
            End Property
            Public Property b220 As Double
                Get
                    Return GetValue(Of Double)("b220")
                End Get
                Set(ByVal value As Double)
                    SetValue("b220", value)
                End Set
            End Property
            Public Property b230 As Double
                Get
                    Return GetValue(Of Double)("b230")
                End Get
                Set(ByVal value As Double)
                    SetValue("b230", value)
                End Set
            End Property
            Public Property b231 As Double
                Get
                    Return GetValue(Of Double)("b231")
                End Get
                Set(ByVal value As Double)
                    SetValue("b231", value)
                End Set
            End Property
            Public Property b240 As Double
                Get
                    Return GetValue(Of Double)("b240")
                End Get
                Set(ByVal value As Double)
                    SetValue("b240", value)
                End Set
            End Property
            Public Property b241 As Double
                Get
                    Return GetValue(Of Double)("b241")
                End Get
                Set(ByVal value As Double)
                    SetValue("b241", value)
                End Set
            End Property
            Public Property b250 As Double
                Get
                    Return GetValue(Of Double)("b250")
                End Get
                Set(ByVal value As Double)
                    SetValue("b250", value)
                End Set
            End Property
            Public Property b260 As Double
                Get
                    Return GetValue(Of Double)("b260")
                End Get
                Set(ByVal value As Double)
                    SetValue("b260", value)
                End Set
            End Property
            Public Property b270 As Double
                Get
                    Return GetValue(Of Double)("b270")
                End Get
                Set(ByVal value As Double)
                    SetValue("b270", value)
                End Set
            End Property
            Public Property b290 As Double
                Get
                    Return GetValue(Of Double)("b290")
                End Get
                Set(ByVal value As Double)
                    SetValue("b290", value)
                End Set
            End Property
            Public Property b300 As Double
                Get
                    Return GetValue(Of Double)("b300")
                End Get
                Set(ByVal value As Double)
                    SetValue("b300", value)
                End Set
            End Property
            Public Property b410 As Double
                Get
                    Return GetValue(Of Double)("b410")
                End Get
                Set(ByVal value As Double)
                    SetValue("b410", value)
                End Set
            End Property
            Public Property b411 As Double
                Get
                    Return GetValue(Of Double)("b411")
                End Get
                Set(ByVal value As Double)
                    SetValue("b411", value)
                End Set
            End Property
            Public Property b420 As Double
                Get
                    Return GetValue(Of Double)("b420")
                End Get
                Set(ByVal value As Double)
                    SetValue("b420", value)
                End Set
            End Property
            Public Property b430 As Double
                Get
                    Return GetValue(Of Double)("b430")
                End Get
                Set(ByVal value As Double)
                    SetValue("b430", value)
                End Set
            End Property
            Public Property b431 As Double
                Get
                    Return GetValue(Of Double)("b431")
                End Get
                Set(ByVal value As Double)
                    SetValue("b431", value)
                End Set
            End Property
            Public Property b432 As Double
                Get
                    Return GetValue(Of Double)("b432")
                End Get
                Set(ByVal value As Double)
                    SetValue("b432", value)
                End Set
            End Property
            Public Property b470 As Double
                Get
                    Return GetValue(Of Double)("b470")
                End Get
                Set(ByVal value As Double)
                    SetValue("b470", value)
                End Set
            End Property
            Public Property b490 As Double
                Get
                    Return GetValue(Of Double)("b490")
                End Get
                Set(ByVal value As Double)
                    SetValue("b490", value)
                End Set
            End Property
            Public Property b510 As Double
                Get
                    Return GetValue(Of Double)("b510")
                End Get
                Set(ByVal value As Double)
                    SetValue("b510", value)
                End Set
            End Property
            Public Property b515 As Double
                Get
                    Return GetValue(Of Double)("b515")
                End Get
                Set(ByVal value As Double)
                    SetValue("b515", value)
                End Set
            End Property
            Public Property b520 As Double
                Get
                    Return GetValue(Of Double)("b520")
                End Get
                Set(ByVal value As Double)
                    SetValue("b520", value)
                End Set
            End Property
            Public Property b590 As Double
                Get
                    Return GetValue(Of Double)("b590")
                End Get
                Set(ByVal value As Double)
                    SetValue("b590", value)
                End Set
            End Property
            Public Property b610 As Double
                Get
                    Return GetValue(Of Double)("b610")
                End Get
                Set(ByVal value As Double)
                    SetValue("b610", value)
                End Set
            End Property
            Public Property b620 As Double
                Get
                    Return GetValue(Of Double)("b620")
                End Get
                Set(ByVal value As Double)
                    SetValue("b620", value)
                End Set
            End Property
            Public Property b621 As Double
                Get
                    Return GetValue(Of Double)("b621")
                End Get
                Set(ByVal value As Double)
                    SetValue("b621", value)
                End Set
            End Property
            Public Property b622 As Double
                Get
                    Return GetValue(Of Double)("b622")
                End Get
                Set(ByVal value As Double)
                    SetValue("b622", value)
                End Set
            End Property
            Public Property b623 As Double
                Get
                    Return GetValue(Of Double)("b623")
                End Get
                Set(ByVal value As Double)
                    SetValue("b623", value)
                End Set
            End Property
            Public Property b624 As Double
                Get
                    Return GetValue(Of Double)("b624")
                End Get
                Set(ByVal value As Double)
                    SetValue("b624", value)
                End Set
            End Property
            Public Property b625 As Double
                Get
                    Return GetValue(Of Double)("b625")
                End Get
                Set(ByVal value As Double)
                    SetValue("b625", value)
                End Set
            End Property
            Public Property b630 As Double
                Get
                    Return GetValue(Of Double)("b630")
                End Get
                Set(ByVal value As Double)
                    SetValue("b630", value)
                End Set
            End Property
            Public Property b640 As Double
                Get
                    Return GetValue(Of Double)("b640")
                End Get
                Set(ByVal value As Double)
                    SetValue("b640", value)
                End Set
            End Property
            Public Property b650 As Double
                Get
                    Return GetValue(Of Double)("b650")
                End Get
                Set(ByVal value As Double)
                    SetValue("b650", value)
                End Set
            End Property
            Public Property b660 As Double
                Get
                    Return GetValue(Of Double)("b660")
                End Get
                Set(ByVal value As Double)
                    SetValue("b660", value)
                End Set
            End Property
            Public Property b690 As Double
                Get
                    Return GetValue(Of Double)("b690")
                End Get
                Set(ByVal value As Double)
                    SetValue("b690", value)
                End Set
            End Property
            Public Property b700 As Double
                Get
                    Return GetValue(Of Double)("b700")
                End Get
                Set(ByVal value As Double)
                    SetValue("b700", value)
                End Set
            End Property
            Public Property b940 As Double
                Get
                    Return GetValue(Of Double)("b940")
                End Get
                Set(ByVal value As Double)
                    SetValue("b940", value)
                End Set
            End Property
            Public Property b960 As Double
                Get
                    Return GetValue(Of Double)("b960")
                End Get
                Set(ByVal value As Double)
                    SetValue("b960", value)
                End Set
            End Property
            Public Property r010 As Double
                Get
                    Return GetValue(Of Double)("r010")
                End Get
                Set(ByVal value As Double)
                    SetValue("r010", value)
                End Set
            End Property
            Public Property r020 As Double
                Get
                    Return GetValue(Of Double)("r020")
                End Get
                Set(ByVal value As Double)
                    SetValue("r020", value)
                End Set
            End Property
            Public Property r029 As Double
                Get
                    Return GetValue(Of Double)("r029")
                End Get
                Set(ByVal value As Double)
                    SetValue("r029", value)
                End Set
            End Property
            Public Property r030 As Double
                Get
                    Return GetValue(Of Double)("r030")
                End Get
                Set(ByVal value As Double)
                    SetValue("r030", value)
                End Set
            End Property
            Public Property r040 As Double
                Get
                    Return GetValue(Of Double)("r040")
                End Get
                Set(ByVal value As Double)
                    SetValue("r040", value)
                End Set
            End Property
            Public Property r050 As Double
                Get
                    Return GetValue(Of Double)("r050")
                End Get
                Set(ByVal value As Double)
                    SetValue("r050", value)
                End Set
            End Property
            Public Property r060 As Double
                Get
                    Return GetValue(Of Double)("r060")
                End Get
                Set(ByVal value As Double)
                    SetValue("r060", value)
                End Set
            End Property
            Public Property r070 As Double
                Get
                    Return GetValue(Of Double)("r070")
                End Get
                Set(ByVal value As Double)
                    SetValue("r070", value)
                End Set
            End Property
            Public Property r080 As Double
                Get
                    Return GetValue(Of Double)("r080")
                End Get
                Set(ByVal value As Double)
                    SetValue("r080", value)
                End Set
            End Property
            Public Property r090 As Double
                Get
                    Return GetValue(Of Double)("r090")
                End Get
                Set(ByVal value As Double)
                    SetValue("r090", value)
                End Set
            End Property
            Public Property r100 As Double
                Get
                    Return GetValue(Of Double)("r100")
                End Get
                Set(ByVal value As Double)
                    SetValue("r100", value)
                End Set
            End Property
            Public Property r140 As Double
                Get
                    Return GetValue(Of Double)("r140")
                End Get
                Set(ByVal value As Double)
                    SetValue("r140", value)
                End Set
            End Property
            Public Property r141 As Double
                Get
                    Return GetValue(Of Double)("r141")
                End Get
                Set(ByVal value As Double)
                    SetValue("r141", value)
                End Set
            End Property
            Public Property r142 As Double
                Get
                    Return GetValue(Of Double)("r142")
                End Get
                Set(ByVal value As Double)
                    SetValue("r142", value)
                End Set
            End Property
            Public Property r150 As Double
                Get
                    Return GetValue(Of Double)("r150")
                End Get
                Set(ByVal value As Double)
                    SetValue("r150", value)
                End Set
            End Property
            Public Property r190 As Double
                Get
                    Return GetValue(Of Double)("r190")
                End Get
                Set(ByVal value As Double)
                    SetValue("r190", value)
                End Set
            End Property
            Public Property r200 As Double
                Get
                    Return GetValue(Of Double)("r200")
                End Get
                Set(ByVal value As Double)
                    SetValue("r200", value)
                End Set
            End Property
            Public Property cr90 As Double
                Get
                    Return GetValue(Of Double)("cr90")
                End Get
                Set(ByVal value As Double)
                    SetValue("cr90", value)
                End Set
            End Property
            Public Property lease As Double
                Get
                    Return GetValue(Of Double)("lease")
                End Get
                Set(ByVal value As Double)
                    SetValue("lease", value)
                End Set
            End Property
        End Class

    End Class

End Namespace
