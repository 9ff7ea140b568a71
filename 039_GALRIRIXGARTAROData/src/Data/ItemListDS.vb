' Defines a DataSet that carries exactly one strongly typed table of estate items: forty-six
' columns registered through AddColumn, then two more, g_name and g_iscustom, added with the plain
' DataColumnCollection.Add. The constructor creates and registers the table, the ItemList property
' fetches it back by name, and the table makes rows with NewItemListRow, adds them with
' AddItemListRow and searches added rows by item_id. Each ItemListRow property reads and writes
' its column through GetValue and SetValue by the column's name. group_id and manproc_id are plain
' Guid columns with no relation declared to any other table, so matching an item to its group or
' procedure is left to the caller.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The debtor's estate (конкурсная масса): items by group, with their estimates, sale and write-off. Pattern: ManagerDS.vb.</summary>
    Partial Public Class ItemListDS
        Inherits DataSet

        Public Sub New()
            ' DataSetName is set before the table is added, so the set carries the name ItemListDS
            ' from the start, for instance as the root element when it is written out with
            ' WriteXml.
            DataSetName = "ItemListDS"
            ' The set holds only this table from construction on, which is what lets the ItemList
            ' property cast its lookup without checking what else Tables contains.
            Tables.Add(New ItemListDataTable())
        End Sub

        Public ReadOnly Property ItemList As ItemListDataTable
            Get
                ' Looks the table up by the name given in the ItemListDataTable constructor; an
                ' unknown name makes the indexer return Nothing, which CType passes through, so a
                ' rename on one side only surfaces later as a null reference.
                Return CType(Tables("ItemList"), ItemListDataTable)
            End Get
        End Property

        Public Class ItemListDataTable
            Inherits TypedTable(Of ItemListRow)

            Public Sub New()
                MyBase.New("ItemList", "ItemList")
                ' item_id is the only column added with the third argument True and the one
                ' FindByitem_id searches; Rows.Find works only when the table has a primary key,
                ' and it is given a single value here.
                AddColumn("item_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                ' group_id has the same Guid type as the column searched by
                ' ItemGroupDS.ItemGroupDataTable.FindBygroup_id, so an item's value can be passed
                ' there directly; nothing in this set checks that such a group exists.
                AddColumn("group_id", GetType(Guid))
                ' item_number and made_year are Short, range -32768 to 32767: a caller holding
                ' these in an Integer variable must convert, and CShort on a variable holding
                ' 32768 raises OverflowException before SetValue is reached, while 32767 passes.
                AddColumn("item_number", GetType(Short))
                AddColumn("name", GetType(String))
                AddColumn("inventory_number", GetType(String))
                AddColumn("comment", GetType(String))
                AddColumn("valuta", GetType(String))
                ' quantity, item_sum, every price_ column and owned_by_price are binary Double:
                ' adding 0.1 and 0.2 gives 0.30000000000000004, so sums compared with = can come
                ' out unequal for amounts that print the same; rounding to the needed decimals
                ' first avoids that.
                AddColumn("quantity", GetType(Double))
                AddColumn("item_sum", GetType(Double))
                AddColumn("price_balance", GetType(Double))
                AddColumn("price_estimation", GetType(Double))
                AddColumn("price_permanent", GetType(Double))
                AddColumn("price_manager", GetType(Double))
                AddColumn("price_sold", GetType(Double))
                AddColumn("made_year", GetType(Short))
                AddColumn("region_code", GetType(String))
                ' at_balance, is_available, item_deposit, item_exclude, item_sold, is_write_off
                ' and is_canceled are each an independent Boolean column; the class sets no rule
                ' among them, so any combination of flags can be stored.
                AddColumn("at_balance", GetType(Boolean))
                AddColumn("bank", GetType(Guid))
                ' type6, tag, bidding_stage_id and category_id are Integer, range -2147483648 to
                ' 2147483647; the class attaches no meaning or allowed set to their values.
                AddColumn("type6", GetType(Integer))
                AddColumn("tag", GetType(Integer))
                AddColumn("is_available", GetType(Boolean))
                AddColumn("item_deposit", GetType(Boolean))
                AddColumn("item_exclude", GetType(Boolean))
                AddColumn("item_sold", GetType(Boolean))
                ' date_sold and write_off_date are DateTime columns of their own; setting
                ' item_sold or is_write_off leaves them untouched, and the reverse, so each flag
                ' and its date are written separately.
                AddColumn("date_sold", GetType(DateTime))
                AddColumn("sold_contract_number", GetType(String))
                AddColumn("owned_by_mortgagee", GetType(Boolean))
                AddColumn("owned_by_price", GetType(Double))
                AddColumn("owned_by_reason", GetType(String))
                AddColumn("is_write_off", GetType(Boolean))
                AddColumn("write_off_date", GetType(DateTime))
                AddColumn("write_off_reason", GetType(String))
                AddColumn("is_canceled", GetType(Boolean))
                AddColumn("is_personal", GetType(Boolean))
                AddColumn("claim_id", GetType(Guid))
                ' json, fedresurs_class_json and recepient_pro_json are stored as plain strings;
                ' this class neither parses nor validates them, so their content is whatever the
                ' writer put in.
                AddColumn("json", GetType(String))
                AddColumn("report_string", GetType(String))
                AddColumn("has_pinned_file", GetType(Boolean))
                AddColumn("bidding_stage_id", GetType(Integer))
                AddColumn("category_id", GetType(Integer))
                AddColumn("fedresurs_class_json", GetType(String))
                AddColumn("recepient_all", GetType(Boolean))
                AddColumn("recepient_pro", GetType(Boolean))
                AddColumn("recepient_pro_json", GetType(String))
                AddColumn("author", GetType(Guid))
                ' g_name and g_iscustom bypass AddColumn and go to DataColumnCollection.Add after
                ' author, landing at zero-based column indexes 46 and 47; their types match the
                ' name and iscustom columns of ItemGroupDS.
                Columns.Add("g_name", GetType(String))
                Columns.Add("g_iscustom", GetType(Boolean))
            End Sub

            Public Function NewItemListRow() As ItemListRow
                ' The row returned is not yet in Rows; FindByitem_id and the row count ignore it
                ' until AddItemListRow adds it.
                Return NewTypedRow()
            End Function

            Public Sub AddItemListRow(ByVal row As ItemListRow)
                ' Rows.Add raises an exception if the row already belongs to a table or breaks a
                ' constraint, for instance a unique column whose value is already present.
                Rows.Add(row)
            End Sub

            Public Function FindByitem_id(ByVal item_id As Guid) As ItemListRow
                ' Returns Nothing when no added row carries this item_id; callers must test the
                ' result before using its properties.
                Return CType(Rows.Find(item_id), ItemListRow)
            End Function
        End Class

        Public Class ItemListRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend and built from a DataRowBuilder: code outside this assembly has to get rows
            ''' from NewItemListRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property item_id As Guid
                Get
                    ' The getter reads by the string item_id; each property's string must equal
                    ' its AddColumn name for the pair to reach the same column.
                    Return GetValue(Of Guid)("item_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("item_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Unlike ItemGroupRow, whose group_id has no such test, the searched column here has
            ''' one.
            ''' </summary>
            Public Function Isitem_idNull() As Boolean
                Return IsNull("item_id")
            End Function
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Property group_id As Guid
                Get
                    Return GetValue(Of Guid)("group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("group_id", value)
                End Set
            End Property
            Public Function Isgroup_idNull() As Boolean
                Return IsNull("group_id")
            End Function
            Public Property item_number As Short
                Get
                    ' Short arithmetic is overflow-checked by default, so item_number + 1S with
                    ' item_number at 32767 raises OverflowException rather than wrapping to
                    ' -32768.
                    Return GetValue(Of Short)("item_number")
                End Get
                Set(ByVal value As Short)
                    SetValue("item_number", value)
                End Set
            End Property
            Public Function Isitem_numberNull() As Boolean
                Return IsNull("item_number")
            End Function
            Public Property name As String
                Get
                    Return GetValue(Of String)("name")
                End Get
                Set(ByVal value As String)
                    SetValue("name", value)
                End Set
            End Property
            Public Function IsnameNull() As Boolean
                Return IsNull("name")
            End Function
            Public Property inventory_number As String
                Get
                    Return GetValue(Of String)("inventory_number")
                End Get
                Set(ByVal value As String)
                    SetValue("inventory_number", value)
                End Set
            End Property
            Public Function Isinventory_numberNull() As Boolean
                Return IsNull("inventory_number")
            End Function
            Public Property comment As String
                Get
                    Return GetValue(Of String)("comment")
                End Get
                Set(ByVal value As String)
                    SetValue("comment", value)
                End Set
            End Property
            Public Function IscommentNull() As Boolean
                Return IsNull("comment")
            End Function
            ''' <summary>
            ''' comment is the only column this class can put back to null; for every other column
            ''' it offers at most a test.
            ''' </summary>
            Public Sub SetcommentNull()
                SetNull("comment")
            End Sub
            Public Property valuta As String
                Get
                    Return GetValue(Of String)("valuta")
                End Get
                Set(ByVal value As String)
                    SetValue("valuta", value)
                End Set
            End Property
            Public Function IsvalutaNull() As Boolean
                Return IsNull("valuta")
            End Function
            Public Property quantity As Double
                Get
                    Return GetValue(Of Double)("quantity")
                End Get
                Set(ByVal value As Double)
                    SetValue("quantity", value)
                End Set
            End Property
            Public Function IsquantityNull() As Boolean
                Return IsNull("quantity")
            End Function
            Public Property item_sum As Double
                Get
                    Return GetValue(Of Double)("item_sum")
                End Get
                Set(ByVal value As Double)
                    ' item_sum is a stored column in its own right: setting quantity or a price
                    ' does not recompute it, and setting item_sum changes neither.
                    SetValue("item_sum", value)
                End Set
            End Property
            Public Function Isitem_sumNull() As Boolean
                Return IsNull("item_sum")
            End Function
            Public Property price_balance As Double
                Get
                    Return GetValue(Of Double)("price_balance")
                End Get
                Set(ByVal value As Double)
                    SetValue("price_balance", value)
                End Set
            End Property
            Public Function Isprice_balanceNull() As Boolean
                Return IsNull("price_balance")
            End Function
            Public Property price_estimation As Double
                Get
                    Return GetValue(Of Double)("price_estimation")
                End Get
                Set(ByVal value As Double)
                    SetValue("price_estimation", value)
                End Set
            End Property
            Public Function Isprice_estimationNull() As Boolean
                Return IsNull("price_estimation")
            End Function
            Public Property price_permanent As Double
                Get
                    Return GetValue(Of Double)("price_permanent")
                End Get
                Set(ByVal value As Double)
                    SetValue("price_permanent", value)
                End Set
            End Property
            Public Function Isprice_permanentNull() As Boolean
                Return IsNull("price_permanent")
            End Function
            Public Property price_manager As Double
                Get
                    Return GetValue(Of Double)("price_manager")
                End Get
                Set(ByVal value As Double)
                    SetValue("price_manager", value)
                End Set
            End Property
            Public Function Isprice_managerNull() As Boolean
                Return IsNull("price_manager")
            End Function
            Public Property price_sold As Double
                Get
                    Return GetValue(Of Double)("price_sold")
                End Get
                Set(ByVal value As Double)
                    ' price_sold, like the other price columns, is stored independently of
                    ' item_sold and date_sold; none of the three is derived from the others here.
                    SetValue("price_sold", value)
                End Set
            End Property
            Public Function Isprice_soldNull() As Boolean
                Return IsNull("price_sold")
            End Function
            Public Property made_year As Short
                Get
                    Return GetValue(Of Short)("made_year")
                End Get
                Set(ByVal value As Short)
                    SetValue("made_year", value)
                End Set
            End Property
            Public Function Ismade_yearNull() As Boolean
                Return IsNull("made_year")
            End Function
            Public Property region_code As String
                Get
                    Return GetValue(Of String)("region_code")
                End Get
                Set(ByVal value As String)
                    SetValue("region_code", value)
                End Set
            End Property
            Public Function Isregion_codeNull() As Boolean
                Return IsNull("region_code")
            End Function
            Public Property at_balance As Boolean
                Get
                    Return GetValue(Of Boolean)("at_balance")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("at_balance", value)
                End Set
            End Property
            Public Function Isat_balanceNull() As Boolean
                Return IsNull("at_balance")
            End Function
            Public Property bank As Guid
                Get
                    Return GetValue(Of Guid)("bank")
                End Get
                Set(ByVal value As Guid)
                    SetValue("bank", value)
                End Set
            End Property
            Public Function IsbankNull() As Boolean
                Return IsNull("bank")
            End Function
            Public Property type6 As Integer
                Get
                    Return GetValue(Of Integer)("type6")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type6", value)
                End Set
            End Property
            Public Function Istype6Null() As Boolean
                Return IsNull("type6")
            End Function
            Public Property tag As Integer
                Get
                    Return GetValue(Of Integer)("tag")
                End Get
                Set(ByVal value As Integer)
                    SetValue("tag", value)
                End Set
            End Property
            Public Function IstagNull() As Boolean
                Return IsNull("tag")
            End Function
            Public Property is_available As Boolean
                Get
                    Return GetValue(Of Boolean)("is_available")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_available", value)
                End Set
            End Property
            Public Function Isis_availableNull() As Boolean
                Return IsNull("is_available")
            End Function
            Public Property item_deposit As Boolean
                Get
                    Return GetValue(Of Boolean)("item_deposit")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("item_deposit", value)
                End Set
            End Property
            Public Function Isitem_depositNull() As Boolean
                Return IsNull("item_deposit")
            End Function
            Public Property item_exclude As Boolean
                Get
                    Return GetValue(Of Boolean)("item_exclude")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("item_exclude", value)
                End Set
            End Property
            Public Function Isitem_excludeNull() As Boolean
                Return IsNull("item_exclude")
            End Function
            Public Property item_sold As Boolean
                Get
                    Return GetValue(Of Boolean)("item_sold")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("item_sold", value)
                End Set
            End Property
            Public Function Isitem_soldNull() As Boolean
                Return IsNull("item_sold")
            End Function
            Public Property date_sold As DateTime
                Get
                    ' Test Isdate_soldNull before reading this getter when the item may have no
                    ' sale date recorded.
                    Return GetValue(Of DateTime)("date_sold")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_sold", value)
                End Set
            End Property
            Public Function Isdate_soldNull() As Boolean
                Return IsNull("date_sold")
            End Function
            Public Property sold_contract_number As String
                Get
                    Return GetValue(Of String)("sold_contract_number")
                End Get
                Set(ByVal value As String)
                    SetValue("sold_contract_number", value)
                End Set
            End Property
            Public Function Issold_contract_numberNull() As Boolean
                Return IsNull("sold_contract_number")
            End Function
            ' Declared in the columns' order: the procedure export pairs the row's properties with its values by position.
            Public Property owned_by_mortgagee As Boolean
                Get
                    Return GetValue(Of Boolean)("owned_by_mortgagee")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("owned_by_mortgagee", value)
                End Set
            End Property
            Public Property owned_by_price As Double
                Get
                    Return GetValue(Of Double)("owned_by_price")
                End Get
                Set(ByVal value As Double)
                    SetValue("owned_by_price", value)
                End Set
            End Property
            Public Property owned_by_reason As String
                Get
                    Return GetValue(Of String)("owned_by_reason")
                End Get
                Set(ByVal value As String)
                    SetValue("owned_by_reason", value)
                End Set
            End Property
            ''' <summary>
            ''' owned_by_mortgagee, owned_by_price and owned_by_reason, just above, are the only
            ''' columns with no Is...Null test in this class, so a null in them cannot be checked
            ''' through it before reading.
            ''' </summary>
            Public Property is_write_off As Boolean
                Get
                    Return GetValue(Of Boolean)("is_write_off")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_write_off", value)
                End Set
            End Property
            Public Function Isis_write_offNull() As Boolean
                Return IsNull("is_write_off")
            End Function
            Public Property write_off_date As DateTime
                Get
                    ' As with date_sold, check Iswrite_off_dateNull before reading when no
                    ' write-off date may be stored.
                    Return GetValue(Of DateTime)("write_off_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("write_off_date", value)
                End Set
            End Property
            Public Function Iswrite_off_dateNull() As Boolean
                Return IsNull("write_off_date")
            End Function
            Public Property write_off_reason As String
                Get
                    Return GetValue(Of String)("write_off_reason")
                End Get
                Set(ByVal value As String)
                    ' write_off_reason, like owned_by_reason, is free text with no length or
                    ' format imposed here.
                    SetValue("write_off_reason", value)
                End Set
            End Property
            Public Function Iswrite_off_reasonNull() As Boolean
                Return IsNull("write_off_reason")
            End Function
            Public Property is_canceled As Boolean
                Get
                    Return GetValue(Of Boolean)("is_canceled")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_canceled", value)
                End Set
            End Property
            Public Function Isis_canceledNull() As Boolean
                Return IsNull("is_canceled")
            End Function
            Public Property is_personal As Boolean
                Get
                    ' is_personal is kept per item, while ItemGroupDS has
                    ' is_personal_property_group per group; nothing in this class keeps the two in
                    ' step.
                    Return GetValue(Of Boolean)("is_personal")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_personal", value)
                End Set
            End Property
            Public Function Isis_personalNull() As Boolean
                Return IsNull("is_personal")
            End Function
            Public Property claim_id As Guid
                Get
                    Return GetValue(Of Guid)("claim_id")
                End Get
                Set(ByVal value As Guid)
                    ' claim_id is a Guid with an Isclaim_idNull test; nothing here ties it to any
                    ' table of claims.
                    SetValue("claim_id", value)
                End Set
            End Property
            Public Function Isclaim_idNull() As Boolean
                Return IsNull("claim_id")
            End Function
            Public Property json As String
                Get
                    Return GetValue(Of String)("json")
                End Get
                Set(ByVal value As String)
                    SetValue("json", value)
                End Set
            End Property
            Public Function IsjsonNull() As Boolean
                Return IsNull("json")
            End Function
            Public Property report_string As String
                Get
                    Return GetValue(Of String)("report_string")
                End Get
                Set(ByVal value As String)
                    ' report_string is stored, not built from the other columns: changing name or
                    ' a price leaves it as it was.
                    SetValue("report_string", value)
                End Set
            End Property
            Public Function Isreport_stringNull() As Boolean
                Return IsNull("report_string")
            End Function
            Public Property has_pinned_file As Boolean
                Get
                    Return GetValue(Of Boolean)("has_pinned_file")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("has_pinned_file", value)
                End Set
            End Property
            Public Function Ishas_pinned_fileNull() As Boolean
                Return IsNull("has_pinned_file")
            End Function
            Public Property bidding_stage_id As Integer
                Get
                    Return GetValue(Of Integer)("bidding_stage_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("bidding_stage_id", value)
                End Set
            End Property
            Public Function Isbidding_stage_idNull() As Boolean
                Return IsNull("bidding_stage_id")
            End Function
            Public Property category_id As Integer
                Get
                    Return GetValue(Of Integer)("category_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("category_id", value)
                End Set
            End Property
            Public Function Iscategory_idNull() As Boolean
                Return IsNull("category_id")
            End Function
            Public Property fedresurs_class_json As String
                Get
                    Return GetValue(Of String)("fedresurs_class_json")
                End Get
                Set(ByVal value As String)
                    SetValue("fedresurs_class_json", value)
                End Set
            End Property
            Public Function Isfedresurs_class_jsonNull() As Boolean
                Return IsNull("fedresurs_class_json")
            End Function
            Public Property recepient_all As Boolean
                Get
                    ' recepient_all, recepient_pro and recepient_pro_json are three independent
                    ' columns; setting one does not change the others.
                    Return GetValue(Of Boolean)("recepient_all")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepient_all", value)
                End Set
            End Property
            Public Function Isrecepient_allNull() As Boolean
                Return IsNull("recepient_all")
            End Function
            Public Property recepient_pro As Boolean
                Get
                    Return GetValue(Of Boolean)("recepient_pro")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("recepient_pro", value)
                End Set
            End Property
            Public Function Isrecepient_proNull() As Boolean
                Return IsNull("recepient_pro")
            End Function
            Public Property recepient_pro_json As String
                Get
                    Return GetValue(Of String)("recepient_pro_json")
                End Get
                Set(ByVal value As String)
                    SetValue("recepient_pro_json", value)
                End Set
            End Property
            Public Function Isrecepient_pro_jsonNull() As Boolean
                Return IsNull("recepient_pro_json")
            End Function
            Public Property author As Guid
                Get
                    Return GetValue(Of Guid)("author")
                End Get
                Set(ByVal value As Guid)
                    SetValue("author", value)
                End Set
            End Property
            Public Function IsauthorNull() As Boolean
                Return IsNull("author")
            End Function
            Public Property g_name As String
                Get
                    ' Read and written through the same GetValue and SetValue by name as the
                    ' AddColumn columns, even though the column came from Columns.Add.
                    Return GetValue(Of String)("g_name")
                End Get
                Set(ByVal value As String)
                    SetValue("g_name", value)
                End Set
            End Property
            Public Function Isg_nameNull() As Boolean
                Return IsNull("g_name")
            End Function
            Public Property g_iscustom As Boolean
                Get
                    ' Check Isg_iscustomNull first when the column may be empty, as with every
                    ' other Boolean column here.
                    Return GetValue(Of Boolean)("g_iscustom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("g_iscustom", value)
                End Set
            End Property
            Public Function Isg_iscustomNull() As Boolean
                Return IsNull("g_iscustom")
            End Function
        End Class

    End Class

End Namespace
