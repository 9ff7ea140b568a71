' A typed DataSet for debtor records keyed by deptor_id. Each record holds a manager link,
' personal and company identifiers, contacts, two address blocks, birth and passport data, a json
' text field and several flags. The constructor names the set and adds a DeptorDataTable, which
' the Deptor property returns by its name. The table's constructor registers all sixty columns
' through AddColumn and sets defaults on sex, json, is_employable and is_pensioner. Rows are made
' with NewDeptorRow, added with AddDeptorRow and looked up with FindBydeptor_id. Each row property
' reads and writes its column by name, with an Is…Null test for every column and a Set…Null writer
' for all but passport_code and passport_date.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class DeptorDS
        Inherits DataSet

        Public Sub New()
            ' Names the set and adds its single table, so the Deptor property can find it from the
            ' moment the set exists.
            DataSetName = "DeptorDS"
            Tables.Add(New DeptorDataTable())
        End Sub

        Public ReadOnly Property Deptor As DeptorDataTable
            Get
                ' The lookup string must match the name the table's constructor passes to its
                ' base. A mismatch makes the indexer return Nothing, and this property then
                ' returns Nothing too.
                Return CType(Tables("Deptor"), DeptorDataTable)
            End Get
        End Property

        Public Class DeptorDataTable
            Inherits TypedTable(Of DeptorRow)

            Public Sub New()
                MyBase.New("Deptor", "Deptor")
                ' deptor_id is the only column given True. FindBydeptor_id looks it up with
                ' Rows.Find, which throws MissingPrimaryKeyException unless the table has a
                ' primary key.
                AddColumn("deptor_id", GetType(Guid), True)
                ' manager_id holds the link as a Guid, while manager_lastname, manager_firstname
                ' and manager_middlename below store names as text on the same row. Nothing in
                ' this class fills the names from the id.
                AddColumn("manager_id", GetType(Guid))
                ' name and fullname are two separate text columns, as are last_name, first_name
                ' and middle_name. None is built from the others here, so each must be written on
                ' its own.
                AddColumn("name", GetType(String))
                AddColumn("fullname", GetType(String))
                AddColumn("last_name", GetType(String))
                AddColumn("first_name", GetType(String))
                AddColumn("middle_name", GetType(String))
                ' DefaultValue is set on the column that AddColumn returns, so every new row
                ' starts with sex = 0. An unset sex therefore reads the same as an explicit 0, and
                ' IssexNull stays False.
                AddColumn("sex", GetType(Integer)).DefaultValue = 0
                AddColumn("manager_lastname", GetType(String))
                AddColumn("manager_firstname", GetType(String))
                AddColumn("manager_middlename", GetType(String))
                ' category, activity and employer are free text. The table code here sets no
                ' allowed values for them.
                AddColumn("category", GetType(String))
                AddColumn("activity", GetType(String))
                AddColumn("employer", GetType(String))
                ' These identifiers are kept as String, so leading zeros survive: "0071" stays
                ' four characters, whereas an Integer column would hold 71. No format or length is
                ' checked here.
                AddColumn("inn", GetType(String))
                AddColumn("kpp", GetType(String))
                AddColumn("ogrn", GetType(String))
                AddColumn("okpo", GetType(String))
                AddColumn("okved", GetType(String))
                AddColumn("fss_reg", GetType(String))
                AddColumn("pfr_reg", GetType(String))
                AddColumn("snils", GetType(String))
                ' phone_code and phone are separate cells that the row never joins. fax, email and
                ' celphone are likewise independent text.
                AddColumn("phone_code", GetType(String))
                AddColumn("phone", GetType(String))
                AddColumn("fax", GetType(String))
                AddColumn("email", GetType(String))
                AddColumn("celphone", GetType(String))
                ' These are two address blocks of the same shape: post_index, region1, city and
                ' a_address, then post_index2, region2, city2 and a_address2. Nothing copies one
                ' block into the other, so either may be null while the other is filled.
                AddColumn("post_index", GetType(String))
                AddColumn("region1", GetType(String))
                AddColumn("city", GetType(String))
                AddColumn("a_address", GetType(String))
                AddColumn("post_index2", GetType(String))
                AddColumn("region2", GetType(String))
                AddColumn("city2", GetType(String))
                AddColumn("a_address2", GetType(String))
                ' id_region and id_region_fact are Integer columns kept apart from the text
                ' columns region1 and region2. The row does not derive one from the other.
                AddColumn("id_region", GetType(Integer))
                AddColumn("id_region_fact", GetType(Integer))
                ' The date columns are plain DateTime cells: date_birth and passport_date here,
                ' and later date_dismissal_workers and egrulexclusiondate. Each can be null
                ' independently of the others.
                AddColumn("date_birth", GetType(DateTime))
                AddColumn("place_birth", GetType(String))
                ' The passport details are split over series, number, issuer text and code. Only
                ' passport_date is a DateTime, and the others are text that keeps its exact
                ' characters.
                AddColumn("passport_series", GetType(String))
                AddColumn("passport_number", GetType(String))
                AddColumn("passport_given", GetType(String))
                AddColumn("passport_code", GetType(String))
                AddColumn("passport_date", GetType(DateTime))
                ' previous_fio_list and previous_passport_info are single text cells. Any list
                ' they hold is packed into one string whose layout this class does not define.
                AddColumn("previous_fio_list", GetType(String))
                AddColumn("previous_passport_info", GetType(String))
                ' A citizen's card reads the page's data (spouses, dependents, incomes) from json: the empty model.
                AddColumn("json", GetType(String)).DefaultValue = "{""spouses"":[],""dependents"":[],""incomes"":[]}"
                ' Both flags start False on a new row, so an unset is_employable or is_pensioner
                ' reads as False rather than null.
                AddColumn("is_employable", GetType(Boolean)).DefaultValue = False
                AddColumn("is_pensioner", GetType(Boolean)).DefaultValue = False
                ' use_fact_region_for_living_wage gets no DefaultValue here, unlike the two flags
                ' above. Its state on a new row rests on AddColumn alone.
                AddColumn("use_fact_region_for_living_wage", GetType(Boolean))
                ' territoryfactor is a Double, a binary floating type, so a value such as 1.15 is
                ' stored as an approximation. Equality tests against literals can fail, so compare
                ' it within a tolerance rather than with =.
                AddColumn("territoryfactor", GetType(Double))
                AddColumn("date_dismissal_workers", GetType(DateTime))
                ' account_contact_id and account also exist as columns of DeptorAccountDS's table.
                ' The two sets are separate, and no DataRelation between them is defined here.
                AddColumn("account_contact_id", GetType(Guid))
                AddColumn("ifns_id", GetType(Guid))
                ' closed, egrulexclusionnumber and egrulexclusiondate are independent cells.
                ' Setting closed does not fill the other two, and filling them does not set
                ' closed.
                AddColumn("closed", GetType(Boolean))
                AddColumn("egrulexclusionnumber", GetType(String))
                AddColumn("egrulexclusiondate", GetType(DateTime))
                AddColumn("account", GetType(String))
                ' manager_type and securitylevel are plain Integer cells. The class gives no
                ' meaning to particular numbers and checks no range.
                AddColumn("manager_type", GetType(Integer))
                AddColumn("securitylevel", GetType(Integer))
            End Sub

            ''' <summary>
            ''' Returns a detached row that already holds the defaults for sex, json, is_employable
            ''' and is_pensioner. It is not in Rows until AddDeptorRow is called.
            ''' </summary>
            Public Function NewDeptorRow() As DeptorRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table. It also enforces the table's
            ''' constraints, such as a duplicate deptor_id, at the moment of adding.
            ''' </summary>
            Public Sub AddDeptorRow(ByVal row As DeptorRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Returns Nothing for an unknown Guid, so callers test the result. A row that has been
            ''' built but not yet added is not searched.
            ''' </summary>
            Public Function FindBydeptor_id(ByVal deptor_id As Guid) As DeptorRow
                Return CType(Rows.Find(deptor_id), DeptorRow)
            End Function
        End Class

        Public Class DeptorRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps construction inside the assembly, so outside code gets rows from
            ''' NewDeptorRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' deptor_id is a Guid, a value type, so the property cannot return Nothing.
            ''' Isdeptor_idNull is the check for a row with no key yet.
            ''' </summary>
            Public Property deptor_id As Guid
                Get
                    Return GetValue(Of Guid)("deptor_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("deptor_id", value)
                End Set
            End Property
            Public Function Isdeptor_idNull() As Boolean
                Return IsNull("deptor_id")
            End Function
            Public Sub Setdeptor_idNull()
                SetNull("deptor_id")
            End Sub
            ''' <summary>
            ''' This property returns only the Guid. Test Ismanager_idNull first, since a Guid
            ''' property has no way to signal that the link is absent.
            ''' </summary>
            Public Property manager_id As Guid
                Get
                    Return GetValue(Of Guid)("manager_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manager_id", value)
                End Set
            End Property
            Public Function Ismanager_idNull() As Boolean
                Return IsNull("manager_id")
            End Function
            ''' <summary>
            ''' Clearing manager_id leaves manager_lastname, manager_firstname and
            ''' manager_middlename as they were. Each of those has its own Set…Null.
            ''' </summary>
            Public Sub Setmanager_idNull()
                SetNull("manager_id")
            End Sub
            ''' <summary>
            ''' name is read and written as a whole string. It is not updated when fullname or the
            ''' three name parts change.
            ''' </summary>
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
            Public Sub SetnameNull()
                SetNull("name")
            End Sub
            Public Property fullname As String
                Get
                    Return GetValue(Of String)("fullname")
                End Get
                Set(ByVal value As String)
                    SetValue("fullname", value)
                End Set
            End Property
            Public Function IsfullnameNull() As Boolean
                Return IsNull("fullname")
            End Function
            Public Sub SetfullnameNull()
                SetNull("fullname")
            End Sub
            ''' <summary>
            ''' last_name, first_name and middle_name each hold one part, and each may be null on
            ''' its own. A caller building a full name should check each Is…Null.
            ''' </summary>
            Public Property last_name As String
                Get
                    Return GetValue(Of String)("last_name")
                End Get
                Set(ByVal value As String)
                    SetValue("last_name", value)
                End Set
            End Property
            Public Function Islast_nameNull() As Boolean
                Return IsNull("last_name")
            End Function
            Public Sub Setlast_nameNull()
                SetNull("last_name")
            End Sub
            Public Property first_name As String
                Get
                    Return GetValue(Of String)("first_name")
                End Get
                Set(ByVal value As String)
                    SetValue("first_name", value)
                End Set
            End Property
            Public Function Isfirst_nameNull() As Boolean
                Return IsNull("first_name")
            End Function
            Public Sub Setfirst_nameNull()
                SetNull("first_name")
            End Sub
            Public Property middle_name As String
                Get
                    Return GetValue(Of String)("middle_name")
                End Get
                Set(ByVal value As String)
                    SetValue("middle_name", value)
                End Set
            End Property
            Public Function Ismiddle_nameNull() As Boolean
                Return IsNull("middle_name")
            End Function
            Public Sub Setmiddle_nameNull()
                SetNull("middle_name")
            End Sub
            ''' <summary>
            ''' sex reads 0 on a new row because of the column default. Of the typed members,
            ''' SetsexNull is the one that makes IssexNull True.
            ''' </summary>
            Public Property sex As Integer
                Get
                    Return GetValue(Of Integer)("sex")
                End Get
                Set(ByVal value As Integer)
                    SetValue("sex", value)
                End Set
            End Property
            Public Function IssexNull() As Boolean
                Return IsNull("sex")
            End Function
            Public Sub SetsexNull()
                SetNull("sex")
            End Sub
            ''' <summary>
            ''' manager_lastname is text on this row, not looked up through manager_id, so it keeps
            ''' its value even if manager_id changes.
            ''' </summary>
            Public Property manager_lastname As String
                Get
                    Return GetValue(Of String)("manager_lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("manager_lastname", value)
                End Set
            End Property
            Public Function Ismanager_lastnameNull() As Boolean
                Return IsNull("manager_lastname")
            End Function
            Public Sub Setmanager_lastnameNull()
                SetNull("manager_lastname")
            End Sub
            Public Property manager_firstname As String
                Get
                    Return GetValue(Of String)("manager_firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("manager_firstname", value)
                End Set
            End Property
            Public Function Ismanager_firstnameNull() As Boolean
                Return IsNull("manager_firstname")
            End Function
            Public Sub Setmanager_firstnameNull()
                SetNull("manager_firstname")
            End Sub
            Public Property manager_middlename As String
                Get
                    Return GetValue(Of String)("manager_middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("manager_middlename", value)
                End Set
            End Property
            Public Function Ismanager_middlenameNull() As Boolean
                Return IsNull("manager_middlename")
            End Function
            Public Sub Setmanager_middlenameNull()
                SetNull("manager_middlename")
            End Sub
            ''' <summary>
            ''' category is passed straight to SetValue, and the property does no check against a
            ''' list of accepted values.
            ''' </summary>
            Public Property category As String
                Get
                    Return GetValue(Of String)("category")
                End Get
                Set(ByVal value As String)
                    SetValue("category", value)
                End Set
            End Property
            Public Function IscategoryNull() As Boolean
                Return IsNull("category")
            End Function
            Public Sub SetcategoryNull()
                SetNull("category")
            End Sub
            Public Property activity As String
                Get
                    Return GetValue(Of String)("activity")
                End Get
                Set(ByVal value As String)
                    SetValue("activity", value)
                End Set
            End Property
            Public Function IsactivityNull() As Boolean
                Return IsNull("activity")
            End Function
            Public Sub SetactivityNull()
                SetNull("activity")
            End Sub
            ''' <summary>
            ''' employer is plain text, and nothing in the row ties it to date_dismissal_workers.
            ''' </summary>
            Public Property employer As String
                Get
                    Return GetValue(Of String)("employer")
                End Get
                Set(ByVal value As String)
                    SetValue("employer", value)
                End Set
            End Property
            Public Function IsemployerNull() As Boolean
                Return IsNull("employer")
            End Function
            Public Sub SetemployerNull()
                SetNull("employer")
            End Sub
            ''' <summary>
            ''' inn, like kpp, ogrn, okpo and okved, is handed straight to SetValue. The property
            ''' itself does not trim or check it.
            ''' </summary>
            Public Property inn As String
                Get
                    Return GetValue(Of String)("inn")
                End Get
                Set(ByVal value As String)
                    SetValue("inn", value)
                End Set
            End Property
            Public Function IsinnNull() As Boolean
                Return IsNull("inn")
            End Function
            Public Sub SetinnNull()
                SetNull("inn")
            End Sub
            Public Property kpp As String
                Get
                    Return GetValue(Of String)("kpp")
                End Get
                Set(ByVal value As String)
                    SetValue("kpp", value)
                End Set
            End Property
            Public Function IskppNull() As Boolean
                Return IsNull("kpp")
            End Function
            Public Sub SetkppNull()
                SetNull("kpp")
            End Sub
            Public Property ogrn As String
                Get
                    Return GetValue(Of String)("ogrn")
                End Get
                Set(ByVal value As String)
                    SetValue("ogrn", value)
                End Set
            End Property
            Public Function IsogrnNull() As Boolean
                Return IsNull("ogrn")
            End Function
            Public Sub SetogrnNull()
                SetNull("ogrn")
            End Sub
            Public Property okpo As String
                Get
                    Return GetValue(Of String)("okpo")
                End Get
                Set(ByVal value As String)
                    SetValue("okpo", value)
                End Set
            End Property
            Public Function IsokpoNull() As Boolean
                Return IsNull("okpo")
            End Function
            Public Sub SetokpoNull()
                SetNull("okpo")
            End Sub
            Public Property okved As String
                Get
                    Return GetValue(Of String)("okved")
                End Get
                Set(ByVal value As String)
                    SetValue("okved", value)
                End Set
            End Property
            Public Function IsokvedNull() As Boolean
                Return IsNull("okved")
            End Function
            Public Sub SetokvedNull()
                SetNull("okved")
            End Sub
            ''' <summary>
            ''' fss_reg and pfr_reg are separate text cells, and the property validates neither.
            ''' </summary>
            Public Property fss_reg As String
                Get
                    Return GetValue(Of String)("fss_reg")
                End Get
                Set(ByVal value As String)
                    SetValue("fss_reg", value)
                End Set
            End Property
            Public Function Isfss_regNull() As Boolean
                Return IsNull("fss_reg")
            End Function
            Public Sub Setfss_regNull()
                SetNull("fss_reg")
            End Sub
            Public Property pfr_reg As String
                Get
                    Return GetValue(Of String)("pfr_reg")
                End Get
                Set(ByVal value As String)
                    SetValue("pfr_reg", value)
                End Set
            End Property
            Public Function Ispfr_regNull() As Boolean
                Return IsNull("pfr_reg")
            End Function
            Public Sub Setpfr_regNull()
                SetNull("pfr_reg")
            End Sub
            ''' <summary>
            ''' snils is held as text. A null cell and an empty string are different states, and
            ''' IssnilsNull is True only for the null.
            ''' </summary>
            Public Property snils As String
                Get
                    Return GetValue(Of String)("snils")
                End Get
                Set(ByVal value As String)
                    SetValue("snils", value)
                End Set
            End Property
            Public Function IssnilsNull() As Boolean
                Return IsNull("snils")
            End Function
            Public Sub SetsnilsNull()
                SetNull("snils")
            End Sub
            ''' <summary>
            ''' phone_code may be null while phone is filled, or the reverse. Check both Is…Null
            ''' tests before combining them.
            ''' </summary>
            Public Property phone_code As String
                Get
                    Return GetValue(Of String)("phone_code")
                End Get
                Set(ByVal value As String)
                    SetValue("phone_code", value)
                End Set
            End Property
            Public Function Isphone_codeNull() As Boolean
                Return IsNull("phone_code")
            End Function
            Public Sub Setphone_codeNull()
                SetNull("phone_code")
            End Sub
            Public Property phone As String
                Get
                    Return GetValue(Of String)("phone")
                End Get
                Set(ByVal value As String)
                    SetValue("phone", value)
                End Set
            End Property
            Public Function IsphoneNull() As Boolean
                Return IsNull("phone")
            End Function
            Public Sub SetphoneNull()
                SetNull("phone")
            End Sub
            Public Property fax As String
                Get
                    Return GetValue(Of String)("fax")
                End Get
                Set(ByVal value As String)
                    SetValue("fax", value)
                End Set
            End Property
            Public Function IsfaxNull() As Boolean
                Return IsNull("fax")
            End Function
            Public Sub SetfaxNull()
                SetNull("fax")
            End Sub
            ''' <summary>
            ''' email is stored as given, and the property does not check its form.
            ''' </summary>
            Public Property email As String
                Get
                    Return GetValue(Of String)("email")
                End Get
                Set(ByVal value As String)
                    SetValue("email", value)
                End Set
            End Property
            Public Function IsemailNull() As Boolean
                Return IsNull("email")
            End Function
            Public Sub SetemailNull()
                SetNull("email")
            End Sub
            ''' <summary>
            ''' celphone is a text cell separate from phone. The name string must match the column's
            ''' exactly; renaming one without the other breaks the lookup.
            ''' </summary>
            Public Property celphone As String
                Get
                    Return GetValue(Of String)("celphone")
                End Get
                Set(ByVal value As String)
                    SetValue("celphone", value)
                End Set
            End Property
            Public Function IscelphoneNull() As Boolean
                Return IsNull("celphone")
            End Function
            Public Sub SetcelphoneNull()
                SetNull("celphone")
            End Sub
            ''' <summary>
            ''' post_index belongs to the first address block. Ispost_indexNull says nothing about
            ''' post_index2.
            ''' </summary>
            Public Property post_index As String
                Get
                    Return GetValue(Of String)("post_index")
                End Get
                Set(ByVal value As String)
                    SetValue("post_index", value)
                End Set
            End Property
            Public Function Ispost_indexNull() As Boolean
                Return IsNull("post_index")
            End Function
            Public Sub Setpost_indexNull()
                SetNull("post_index")
            End Sub
            ''' <summary>
            ''' region1 is text and is not kept in step with id_region. A caller changing one
            ''' decides for itself whether the other needs changing too.
            ''' </summary>
            Public Property region1 As String
                Get
                    Return GetValue(Of String)("region1")
                End Get
                Set(ByVal value As String)
                    SetValue("region1", value)
                End Set
            End Property
            Public Function Isregion1Null() As Boolean
                Return IsNull("region1")
            End Function
            Public Sub Setregion1Null()
                SetNull("region1")
            End Sub
            ''' <summary>
            ''' city and a_address complete the first address block alongside post_index and
            ''' region1. Each is cleared by its own Set…Null.
            ''' </summary>
            Public Property city As String
                Get
                    Return GetValue(Of String)("city")
                End Get
                Set(ByVal value As String)
                    SetValue("city", value)
                End Set
            End Property
            Public Function IscityNull() As Boolean
                Return IsNull("city")
            End Function
            Public Sub SetcityNull()
                SetNull("city")
            End Sub
            Public Property a_address As String
                Get
                    Return GetValue(Of String)("a_address")
                End Get
                Set(ByVal value As String)
                    SetValue("a_address", value)
                End Set
            End Property
            Public Function Isa_addressNull() As Boolean
                Return IsNull("a_address")
            End Function
            Public Sub Seta_addressNull()
                SetNull("a_address")
            End Sub
            ''' <summary>
            ''' post_index2, region2, city2 and a_address2 form the second address block. They are
            ''' read and cleared cell by cell, with no setter for the whole block.
            ''' </summary>
            Public Property post_index2 As String
                Get
                    Return GetValue(Of String)("post_index2")
                End Get
                Set(ByVal value As String)
                    SetValue("post_index2", value)
                End Set
            End Property
            Public Function Ispost_index2Null() As Boolean
                Return IsNull("post_index2")
            End Function
            Public Sub Setpost_index2Null()
                SetNull("post_index2")
            End Sub
            Public Property region2 As String
                Get
                    Return GetValue(Of String)("region2")
                End Get
                Set(ByVal value As String)
                    SetValue("region2", value)
                End Set
            End Property
            Public Function Isregion2Null() As Boolean
                Return IsNull("region2")
            End Function
            Public Sub Setregion2Null()
                SetNull("region2")
            End Sub
            Public Property city2 As String
                Get
                    Return GetValue(Of String)("city2")
                End Get
                Set(ByVal value As String)
                    SetValue("city2", value)
                End Set
            End Property
            Public Function Iscity2Null() As Boolean
                Return IsNull("city2")
            End Function
            Public Sub Setcity2Null()
                SetNull("city2")
            End Sub
            Public Property a_address2 As String
                Get
                    Return GetValue(Of String)("a_address2")
                End Get
                Set(ByVal value As String)
                    SetValue("a_address2", value)
                End Set
            End Property
            Public Function Isa_address2Null() As Boolean
                Return IsNull("a_address2")
            End Function
            Public Sub Seta_address2Null()
                SetNull("a_address2")
            End Sub
            ''' <summary>
            ''' id_region reads as an Integer, and 0 is an ordinary Int32 value. A null cell must
            ''' therefore be detected with Isid_regionNull.
            ''' </summary>
            Public Property id_region As Integer
                Get
                    Return GetValue(Of Integer)("id_region")
                End Get
                Set(ByVal value As Integer)
                    SetValue("id_region", value)
                End Set
            End Property
            Public Function Isid_regionNull() As Boolean
                Return IsNull("id_region")
            End Function
            Public Sub Setid_regionNull()
                SetNull("id_region")
            End Sub
            ''' <summary>
            ''' id_region_fact is a separate Integer from id_region. The row does not choose between
            ''' them based on use_fact_region_for_living_wage.
            ''' </summary>
            Public Property id_region_fact As Integer
                Get
                    Return GetValue(Of Integer)("id_region_fact")
                End Get
                Set(ByVal value As Integer)
                    SetValue("id_region_fact", value)
                End Set
            End Property
            Public Function Isid_region_factNull() As Boolean
                Return IsNull("id_region_fact")
            End Function
            Public Sub Setid_region_factNull()
                SetNull("id_region_fact")
            End Sub
            ''' <summary>
            ''' date_birth is a DateTime cell with no range check in the property. Test
            ''' Isdate_birthNull before reading, since DateTime has no null value of its own.
            ''' </summary>
            Public Property date_birth As DateTime
                Get
                    Return GetValue(Of DateTime)("date_birth")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_birth", value)
                End Set
            End Property
            Public Function Isdate_birthNull() As Boolean
                Return IsNull("date_birth")
            End Function
            Public Sub Setdate_birthNull()
                SetNull("date_birth")
            End Sub
            ''' <summary>
            ''' place_birth is free text separate from date_birth, and either can be set without the
            ''' other.
            ''' </summary>
            Public Property place_birth As String
                Get
                    Return GetValue(Of String)("place_birth")
                End Get
                Set(ByVal value As String)
                    SetValue("place_birth", value)
                End Set
            End Property
            Public Function Isplace_birthNull() As Boolean
                Return IsNull("place_birth")
            End Function
            Public Sub Setplace_birthNull()
                SetNull("place_birth")
            End Sub
            ''' <summary>
            ''' passport_series and passport_number are separate strings, each possibly null, and
            ''' the row never joins them.
            ''' </summary>
            Public Property passport_series As String
                Get
                    Return GetValue(Of String)("passport_series")
                End Get
                Set(ByVal value As String)
                    SetValue("passport_series", value)
                End Set
            End Property
            Public Function Ispassport_seriesNull() As Boolean
                Return IsNull("passport_series")
            End Function
            Public Sub Setpassport_seriesNull()
                SetNull("passport_series")
            End Sub
            Public Property passport_number As String
                Get
                    Return GetValue(Of String)("passport_number")
                End Get
                Set(ByVal value As String)
                    SetValue("passport_number", value)
                End Set
            End Property
            Public Function Ispassport_numberNull() As Boolean
                Return IsNull("passport_number")
            End Function
            Public Sub Setpassport_numberNull()
                SetNull("passport_number")
            End Sub
            ''' <summary>
            ''' passport_given holds text, and its null test is separate from the one for
            ''' passport_code.
            ''' </summary>
            Public Property passport_given As String
                Get
                    Return GetValue(Of String)("passport_given")
                End Get
                Set(ByVal value As String)
                    SetValue("passport_given", value)
                End Set
            End Property
            Public Function Ispassport_givenNull() As Boolean
                Return IsNull("passport_given")
            End Function
            Public Sub Setpassport_givenNull()
                SetNull("passport_given")
            End Sub
            Public Property passport_code As String
                Get
                    Return GetValue(Of String)("passport_code")
                End Get
                Set(ByVal value As String)
                    SetValue("passport_code", value)
                End Set
            End Property
            Public Function Ispassport_codeNull() As Boolean
                Return IsNull("passport_code")
            End Function
            Public Property passport_date As DateTime
                Get
                    Return GetValue(Of DateTime)("passport_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("passport_date", value)
                End Set
            End Property
            Public Function Ispassport_dateNull() As Boolean
                Return IsNull("passport_date")
            End Function
            ''' <summary>
            ''' previous_fio_list is one string. Any separator between entries is up to the writer,
            ''' since the property neither splits nor joins.
            ''' </summary>
            Public Property previous_fio_list As String
                Get
                    Return GetValue(Of String)("previous_fio_list")
                End Get
                Set(ByVal value As String)
                    SetValue("previous_fio_list", value)
                End Set
            End Property
            Public Function Isprevious_fio_listNull() As Boolean
                Return IsNull("previous_fio_list")
            End Function
            Public Sub Setprevious_fio_listNull()
                SetNull("previous_fio_list")
            End Sub
            ''' <summary>
            ''' previous_passport_info is likewise a single string cell, stored and returned without
            ''' parsing.
            ''' </summary>
            Public Property previous_passport_info As String
                Get
                    Return GetValue(Of String)("previous_passport_info")
                End Get
                Set(ByVal value As String)
                    SetValue("previous_passport_info", value)
                End Set
            End Property
            Public Function Isprevious_passport_infoNull() As Boolean
                Return IsNull("previous_passport_info")
            End Function
            Public Sub Setprevious_passport_infoNull()
                SetNull("previous_passport_info")
            End Sub
            ''' <summary>
            ''' json is returned and stored as raw text, and the property neither parses nor checks
            ''' it. A value written here is not compared against the default's shape. A new row
            ''' already holds the default text, so IsjsonNull is False on it.
            ''' </summary>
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
            ''' <summary>
            ''' SetjsonNull replaces the default empty model with a null cell. Afterwards IsjsonNull
            ''' is True, and the default text is gone for that row.
            ''' </summary>
            Public Sub SetjsonNull()
                SetNull("json")
            End Sub
            ''' <summary>
            ''' is_employable reads False on a new row because of the column default.
            ''' Setis_employableNull is what makes it null.
            ''' </summary>
            Public Property is_employable As Boolean
                Get
                    Return GetValue(Of Boolean)("is_employable")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_employable", value)
                End Set
            End Property
            Public Function Isis_employableNull() As Boolean
                Return IsNull("is_employable")
            End Function
            Public Sub Setis_employableNull()
                SetNull("is_employable")
            End Sub
            ''' <summary>
            ''' is_pensioner is independent of is_employable. The row allows both True, both False,
            ''' or either one null.
            ''' </summary>
            Public Property is_pensioner As Boolean
                Get
                    Return GetValue(Of Boolean)("is_pensioner")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_pensioner", value)
                End Set
            End Property
            Public Function Isis_pensionerNull() As Boolean
                Return IsNull("is_pensioner")
            End Function
            Public Sub Setis_pensionerNull()
                SetNull("is_pensioner")
            End Sub
            ''' <summary>
            ''' This column gets no default here, so check Isuse_fact_region_for_living_wageNull
            ''' before relying on the Boolean.
            ''' </summary>
            Public Property use_fact_region_for_living_wage As Boolean
                Get
                    Return GetValue(Of Boolean)("use_fact_region_for_living_wage")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("use_fact_region_for_living_wage", value)
                End Set
            End Property
            Public Function Isuse_fact_region_for_living_wageNull() As Boolean
                Return IsNull("use_fact_region_for_living_wage")
            End Function
            Public Sub Setuse_fact_region_for_living_wageNull()
                SetNull("use_fact_region_for_living_wage")
            End Sub
            ''' <summary>
            ''' territoryfactor reads as a Double, so arithmetic on it carries binary rounding. For
            ''' example, 0.1 * 3 gives 0.30000000000000004, not 0.3.
            ''' </summary>
            Public Property territoryfactor As Double
                Get
                    Return GetValue(Of Double)("territoryfactor")
                End Get
                Set(ByVal value As Double)
                    SetValue("territoryfactor", value)
                End Set
            End Property
            Public Function IsterritoryfactorNull() As Boolean
                Return IsNull("territoryfactor")
            End Function
            Public Sub SetterritoryfactorNull()
                SetNull("territoryfactor")
            End Sub
            ''' <summary>
            ''' date_dismissal_workers is a nullable DateTime kept apart from the other dates.
            ''' Isdate_dismissal_workersNull is the test for an unset value.
            ''' </summary>
            Public Property date_dismissal_workers As DateTime
                Get
                    Return GetValue(Of DateTime)("date_dismissal_workers")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_dismissal_workers", value)
                End Set
            End Property
            Public Function Isdate_dismissal_workersNull() As Boolean
                Return IsNull("date_dismissal_workers")
            End Function
            Public Sub Setdate_dismissal_workersNull()
                SetNull("date_dismissal_workers")
            End Sub
            ''' <summary>
            ''' account_contact_id is a Guid link with its own null test. Clearing it leaves account
            ''' untouched.
            ''' </summary>
            Public Property account_contact_id As Guid
                Get
                    Return GetValue(Of Guid)("account_contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("account_contact_id", value)
                End Set
            End Property
            Public Function Isaccount_contact_idNull() As Boolean
                Return IsNull("account_contact_id")
            End Function
            Public Sub Setaccount_contact_idNull()
                SetNull("account_contact_id")
            End Sub
            ''' <summary>
            ''' ifns_id is a Guid reference whose target this set does not hold. Test Isifns_idNull
            ''' before reading.
            ''' </summary>
            Public Property ifns_id As Guid
                Get
                    Return GetValue(Of Guid)("ifns_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("ifns_id", value)
                End Set
            End Property
            Public Function Isifns_idNull() As Boolean
                Return IsNull("ifns_id")
            End Function
            Public Sub Setifns_idNull()
                SetNull("ifns_id")
            End Sub
            ''' <summary>
            ''' The closed cell has three states, True, False and null, but the property shows only
            ''' the first two.
            ''' </summary>
            Public Property closed As Boolean
                Get
                    Return GetValue(Of Boolean)("closed")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("closed", value)
                End Set
            End Property
            Public Function IsclosedNull() As Boolean
                Return IsNull("closed")
            End Function
            Public Sub SetclosedNull()
                SetNull("closed")
            End Sub
            ''' <summary>
            ''' egrulexclusionnumber is text and egrulexclusiondate is a DateTime. Either may be
            ''' null while the other is set.
            ''' </summary>
            Public Property egrulexclusionnumber As String
                Get
                    Return GetValue(Of String)("egrulexclusionnumber")
                End Get
                Set(ByVal value As String)
                    SetValue("egrulexclusionnumber", value)
                End Set
            End Property
            Public Function IsegrulexclusionnumberNull() As Boolean
                Return IsNull("egrulexclusionnumber")
            End Function
            Public Sub SetegrulexclusionnumberNull()
                SetNull("egrulexclusionnumber")
            End Sub
            Public Property egrulexclusiondate As DateTime
                Get
                    Return GetValue(Of DateTime)("egrulexclusiondate")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("egrulexclusiondate", value)
                End Set
            End Property
            Public Function IsegrulexclusiondateNull() As Boolean
                Return IsNull("egrulexclusiondate")
            End Function
            Public Sub SetegrulexclusiondateNull()
                SetNull("egrulexclusiondate")
            End Sub
            ''' <summary>
            ''' account here is a single text cell on the debtor row. It is separate from any
            ''' DeptorAccountDS rows that have a column of the same name.
            ''' </summary>
            Public Property account As String
                Get
                    Return GetValue(Of String)("account")
                End Get
                Set(ByVal value As String)
                    SetValue("account", value)
                End Set
            End Property
            Public Function IsaccountNull() As Boolean
                Return IsNull("account")
            End Function
            Public Sub SetaccountNull()
                SetNull("account")
            End Sub
            ''' <summary>
            ''' manager_type reads as an Integer, and the row attaches no meaning to its values.
            ''' </summary>
            Public Property manager_type As Integer
                Get
                    Return GetValue(Of Integer)("manager_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("manager_type", value)
                End Set
            End Property
            Public Function Ismanager_typeNull() As Boolean
                Return IsNull("manager_type")
            End Function
            Public Sub Setmanager_typeNull()
                SetNull("manager_type")
            End Sub
            ''' <summary>
            ''' securitylevel is an Integer with no range check in the row. 0 and negative values
            ''' are stored like any other.
            ''' </summary>
            Public Property securitylevel As Integer
                Get
                    Return GetValue(Of Integer)("securitylevel")
                End Get
                Set(ByVal value As Integer)
                    SetValue("securitylevel", value)
                End Set
            End Property
            Public Function IssecuritylevelNull() As Boolean
                Return IsNull("securitylevel")
            End Function
            ''' <summary>
            ''' SetsecuritylevelNull leaves the cell null rather than 0. Afterwards
            ''' IssecuritylevelNull is True, and the value is distinct from level 0.
            ''' </summary>
            Public Sub SetsecuritylevelNull()
                SetNull("securitylevel")
            End Sub
        End Class

    End Class

End Namespace
