' The typed DataSets of the program follow one pattern, and this file is its model:
'  - the DataSet (XxxDS) inherits DataSet, adds its tables in Sub New and returns each through a
'    property named after the table (ds.Manager), looked up by name so that Copy, Clone and Merge
'    keep working;
'  - each table (XxxDataTable) inherits TypedTable(Of XxxRow) (Data/TypedTable.vb): its Sub New
'    names the table as the callers do and the database table, then declares the columns with
'    AddColumn (the key first, with isKey True); it adds NewXxxRow, AddXxxRow, FindByxxx_id;
'  - each row (XxxRow) inherits TypedRow: per column a typed property over GetValue/SetValue
'    (NULL reads as the column's default or '', see TypedTable.vb) with IsxxxNull/SetxxxNull;
'  - the database table is declared in 039's sql/ with the same column names;
'  - the business object (BO/XxxBO.vb, see ManagerBO.vb) reads and writes through DataAccess.
' The columns come from the callers and from the update steps of the database (013).
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ManagerDS
        Inherits DataSet

        ''' <summary>Which of the manager's addresses a letter goes to.</summary>
        Public Enum enAdressType
            place
            garant
            correspondence
        End Enum

        Public Sub New()
            ' DataSetName becomes the root element name when the set is written to or read from
            ' XML, so changing it changes the XML this set produces and expects.
            DataSetName = "ManagerDS"
            ' The ManagerDataTable constructor names its table "Manager". That is the exact key
            ' the Manager property looks up, so renaming only one side makes the property return
            ' Nothing.
            Tables.Add(New ManagerDataTable())
        End Sub

        ''' <summary>
        ''' Tables("Manager") yields Nothing when no table of that name is in the set, and CType
        ''' passes Nothing through, so the property then returns Nothing rather than throwing. If a
        ''' table of that name exists but is a plain DataTable rather than a ManagerDataTable, the
        ''' CType throws InvalidCastException instead.
        ''' </summary>
        Public ReadOnly Property Manager As ManagerDataTable
            Get
                Return CType(Tables("Manager"), ManagerDataTable)
            End Get
        End Property

        ''' <summary>
        ''' Holds manager records, one row per manager_id. The generic base supplies AddColumn,
        ''' NewTypedRow and the row type, so this class only declares the schema and the three typed
        ''' entry points that callers use.
        ''' </summary>
        Public Class ManagerDataTable
            Inherits TypedTable(Of ManagerRow)

            ''' <summary>
            ''' The schema is fixed at construction. Every ManagerDataTable, whether ManagerDS
            ''' builds it or it is built alone, gets the same columns in the same order, and no
            ''' later call adds or removes any.
            ''' </summary>
            Public Sub New()
                MyBase.New("Manager", "Manager")
                ' Declared first and as the key, so it gets ordinal 0 and is the column Rows.Find
                ' searches in FindBymanager_id. A Guid column declared without a default starts as
                ' DBNull in a new row, so the caller must assign an id before the row is added.
                AddColumn("manager_id", GetType(Guid), True)
                ' The order of these calls sets each column's ordinal. Code that reads or fills
                ' rows by position, such as ItemArray or LoadDataRow with an object array, depends
                ' on it, so new columns go at the end to keep the existing positions.
                AddColumn("lastname", GetType(String))
                AddColumn("firstname", GetType(String))
                AddColumn("middlename", GetType(String))
                ' A Boolean column holds True, False or DBNull. The typed sex property can only
                ' return the first two, so only IssexNull reveals the third state.
                AddColumn("sex", GetType(Boolean))
                AddColumn("inn", GetType(String))
                AddColumn("snils", GetType(String))
                AddColumn("email", GetType(String))
                AddColumn("phone", GetType(String))
                AddColumn("celphone", GetType(String))
                AddColumn("fax", GetType(String))
                ' Two address groups of index, region, city and free-text address follow: a_ and
                ' h_. The h_ group also has a JSON form in h_address_json. Later columns add
                ' c_address with corresp_address_json, and sro_address with sro_address_json.
                ' Every column is stored on its own, and nothing in this table derives one column
                ' from another.
                AddColumn("a_index", GetType(String))
                AddColumn("a_region", GetType(String))
                AddColumn("a_city", GetType(String))
                AddColumn("a_address", GetType(String))
                AddColumn("h_index", GetType(String))
                AddColumn("h_region", GetType(String))
                AddColumn("h_city", GetType(String))
                AddColumn("h_address", GetType(String))
                AddColumn("h_address_json", GetType(String))
                AddColumn("c_address", GetType(String))
                AddColumn("corresp_address_json", GetType(String))
                ' Plain Integer column. ManagerDS declares enAdressType with values 0 to 2, but
                ' nothing in this table or its row converts between the two, so any mapping
                ' between them lives with the callers.
                AddColumn("default_post_address", GetType(Integer))
                AddColumn("memberof", GetType(String))
                AddColumn("shortsro", GetType(String))
                AddColumn("member_no", GetType(String))
                AddColumn("sro_address", GetType(String))
                AddColumn("sro_address_json", GetType(String))
                AddColumn("sro_inn", GetType(String))
                AddColumn("sro_ogrn", GetType(String))
                AddColumn("diploma_number", GetType(String))
                AddColumn("ensurence_name", GetType(String))
                AddColumn("ensurence_number", GetType(String))
                AddColumn("insurance_json", GetType(String))
                AddColumn("passport_series", GetType(String))
                AddColumn("passport_number", GetType(String))
                AddColumn("passport_given", GetType(String))
                ' AddColumn returns the DataColumn it created, which is why DefaultValue can be
                ' set in the same statement. A row made by NewManagerRow starts with an empty
                ' string here rather than DBNull. Rows filled from the database keep whatever the
                ' query returned, because column defaults apply only to new rows.
                AddColumn("efir_login", GetType(String)).DefaultValue = String.Empty
                AddColumn("efir_pswd", GetType(String))
                AddColumn("efir_regnum", GetType(String))
                AddColumn("analitics_login", GetType(String))
                AddColumn("analitics_pswd", GetType(String))
                AddColumn("arbitr_login", GetType(String))
                AddColumn("arbitr_pass", GetType(String))
                AddColumn("rsit_login", GetType(String))
                AddColumn("rsit_password", GetType(String))
                ' The three russian_post columns get the same default. String.Empty and "" are the
                ' same value, so the two spellings used here behave identically.
                AddColumn("russian_post_login", GetType(String)).DefaultValue = ""
                AddColumn("russian_post_password", GetType(String)).DefaultValue = ""
                AddColumn("russian_post_token", GetType(String)).DefaultValue = ""
                AddColumn("bankrotech_domain", GetType(String))
                AddColumn("bankrotech_email", GetType(String))
                AddColumn("bankrotech_password", GetType(String))
                AddColumn("need_account_register", GetType(Boolean))
                ' reception_time_begin and reception_time_end are full DateTime columns declared
                ' independently. No constraint relates them, so nothing at the table level keeps
                ' begin before end.
                AddColumn("reception_time_begin", GetType(DateTime))
                AddColumn("reception_time_end", GetType(DateTime))
                AddColumn("filestorage", GetType(String))
                AddColumn("deptor_info", GetType(String))
                AddColumn("deptor_check_sum", GetType(String))
                ' foto_image and sign_image hold raw bytes. They are the only columns for which
                ' ManagerRow also offers a SetxxxNull method.
                AddColumn("foto_image", GetType(Byte()))
                AddColumn("sign_image", GetType(Byte()))
                ' full_address is added through DataTable.Columns.Add directly, not AddColumn, so
                ' whatever AddColumn does beyond creating the column does not happen for it. It is
                ' the last ordinal, and ManagerRow has no property for it, so callers read and
                ' write it as row("full_address").
                Columns.Add("full_address", GetType(String))
            End Sub

            ''' <summary>
            ''' Returns a detached row carrying the table's schema and column defaults: empty
            ''' strings for the four defaulted login columns, DBNull elsewhere. The row is not yet
            ''' in Rows, so FindBymanager_id cannot see it until AddManagerRow adds it.
            ''' </summary>
            Public Function NewManagerRow() As ManagerRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add checks the row at this point. It throws ArgumentException if the row
            ''' already belongs to a table, ConstraintException if manager_id duplicates an existing
            ''' key, and NoNullAllowedException if the primary-key column is still DBNull. Fill in
            ''' manager_id before calling.
            ''' </summary>
            Public Sub AddManagerRow(ByVal row As ManagerRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find matches on the table's primary key, which the isKey flag on manager_id
            ''' declares. It returns Nothing when no row has that id, so callers must test for
            ''' Nothing. Without a primary key on the table, Find throws MissingPrimaryKeyException.
            ''' </summary>
            Public Function FindBymanager_id(ByVal manager_id As Guid) As ManagerRow
                Return CType(Rows.Find(manager_id), ManagerRow)
            End Function
        End Class

        ''' <summary>
        ''' Typed view of one manager row. Each property forwards to the base GetValue/SetValue by
        ''' column name, so a property whose name string does not match a declared column fails only
        ''' at run time, never at compile time.
        ''' </summary>
        Public Class ManagerRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, so only code in this assembly can call it. DataRowBuilder instances are
            ''' produced by DataTable during NewRow, so a ManagerRow always comes from a table's row
            ''' factory and never stands alone.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Changing manager_id on a row that is already in the table changes that row's primary
            ''' key. FindBymanager_id then finds the row only under the new id.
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
            ''' lastname, firstname and middlename are separate columns. Nothing in the row joins
            ''' them, so any full-name text is assembled by the code that displays it.
            ''' </summary>
            Public Property lastname As String
                Get
                    Return GetValue(Of String)("lastname")
                End Get
                Set(ByVal value As String)
                    SetValue("lastname", value)
                End Set
            End Property
            Public Function IslastnameNull() As Boolean
                Return IsNull("lastname")
            End Function
            Public Property firstname As String
                Get
                    Return GetValue(Of String)("firstname")
                End Get
                Set(ByVal value As String)
                    SetValue("firstname", value)
                End Set
            End Property
            Public Function IsfirstnameNull() As Boolean
                Return IsNull("firstname")
            End Function
            Public Property middlename As String
                Get
                    Return GetValue(Of String)("middlename")
                End Get
                Set(ByVal value As String)
                    SetValue("middlename", value)
                End Set
            End Property
            Public Function IsmiddlenameNull() As Boolean
                Return IsNull("middlename")
            End Function
            Public Property sex As Boolean
                Get
                    Return GetValue(Of Boolean)("sex")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("sex", value)
                End Set
            End Property
            ''' <summary>
            ''' Call IssexNull before relying on sex whenever the column may be NULL, since the
            ''' typed getter cannot express a missing value.
            ''' </summary>
            Public Function IssexNull() As Boolean
                Return IsNull("sex")
            End Function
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
            ''' <summary>
            ''' The a_ properties below each read and write one column only. Changing a_city, for
            ''' instance, leaves a_index, a_region and a_address as they were.
            ''' </summary>
            Public Property a_index As String
                Get
                    Return GetValue(Of String)("a_index")
                End Get
                Set(ByVal value As String)
                    SetValue("a_index", value)
                End Set
            End Property
            Public Function Isa_indexNull() As Boolean
                Return IsNull("a_index")
            End Function
            Public Property a_region As String
                Get
                    Return GetValue(Of String)("a_region")
                End Get
                Set(ByVal value As String)
                    SetValue("a_region", value)
                End Set
            End Property
            Public Function Isa_regionNull() As Boolean
                Return IsNull("a_region")
            End Function
            Public Property a_city As String
                Get
                    Return GetValue(Of String)("a_city")
                End Get
                Set(ByVal value As String)
                    SetValue("a_city", value)
                End Set
            End Property
            Public Function Isa_cityNull() As Boolean
                Return IsNull("a_city")
            End Function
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
            ''' <summary>
            ''' Like the a_ group, the h_ properties are independent. Setting h_address updates
            ''' neither h_address_json nor the h_index, h_region and h_city parts.
            ''' </summary>
            Public Property h_index As String
                Get
                    Return GetValue(Of String)("h_index")
                End Get
                Set(ByVal value As String)
                    SetValue("h_index", value)
                End Set
            End Property
            Public Function Ish_indexNull() As Boolean
                Return IsNull("h_index")
            End Function
            Public Property h_region As String
                Get
                    Return GetValue(Of String)("h_region")
                End Get
                Set(ByVal value As String)
                    SetValue("h_region", value)
                End Set
            End Property
            Public Function Ish_regionNull() As Boolean
                Return IsNull("h_region")
            End Function
            Public Property h_city As String
                Get
                    Return GetValue(Of String)("h_city")
                End Get
                Set(ByVal value As String)
                    SetValue("h_city", value)
                End Set
            End Property
            Public Function Ish_cityNull() As Boolean
                Return IsNull("h_city")
            End Function
            Public Property h_address As String
                Get
                    Return GetValue(Of String)("h_address")
                End Get
                Set(ByVal value As String)
                    SetValue("h_address", value)
                End Set
            End Property
            Public Function Ish_addressNull() As Boolean
                Return IsNull("h_address")
            End Function
            ''' <summary>
            ''' h_address_json has no IsNull method, unlike h_address. To test it for DBNull,
            ''' callers use the DataRow method row.IsNull("h_address_json").
            ''' </summary>
            Public Property h_address_json As String
                Get
                    Return GetValue(Of String)("h_address_json")
                End Get
                Set(ByVal value As String)
                    SetValue("h_address_json", value)
                End Set
            End Property
            ''' <summary>
            ''' c_address pairs with corresp_address_json below. Each setter writes only its own
            ''' column, so updating one form leaves the other unchanged.
            ''' </summary>
            Public Property c_address As String
                Get
                    Return GetValue(Of String)("c_address")
                End Get
                Set(ByVal value As String)
                    SetValue("c_address", value)
                End Set
            End Property
            Public Function Isc_addressNull() As Boolean
                Return IsNull("c_address")
            End Function
            Public Property corresp_address_json As String
                Get
                    Return GetValue(Of String)("corresp_address_json")
                End Get
                Set(ByVal value As String)
                    SetValue("corresp_address_json", value)
                End Set
            End Property
            Public Function Iscorresp_address_jsonNull() As Boolean
                Return IsNull("corresp_address_json")
            End Function
            ''' <summary>
            ''' Only a getter and setter exist for this column. The value is a plain Integer, and
            ''' nothing in the row limits it to the 0..2 range of enAdressType.
            ''' </summary>
            Public Property default_post_address As Integer
                Get
                    Return GetValue(Of Integer)("default_post_address")
                End Get
                Set(ByVal value As Integer)
                    SetValue("default_post_address", value)
                End Set
            End Property
            ''' <summary>
            ''' memberof, shortsro, member_no and the sro_ columns are stored side by side.
            ''' sro_address and sro_address_json are again a plain form and a JSON form that are
            ''' written independently.
            ''' </summary>
            Public Property memberof As String
                Get
                    Return GetValue(Of String)("memberof")
                End Get
                Set(ByVal value As String)
                    SetValue("memberof", value)
                End Set
            End Property
            Public Function IsmemberofNull() As Boolean
                Return IsNull("memberof")
            End Function
            Public Property shortsro As String
                Get
                    Return GetValue(Of String)("shortsro")
                End Get
                Set(ByVal value As String)
                    SetValue("shortsro", value)
                End Set
            End Property
            Public Function IsshortsroNull() As Boolean
                Return IsNull("shortsro")
            End Function
            Public Property member_no As String
                Get
                    Return GetValue(Of String)("member_no")
                End Get
                Set(ByVal value As String)
                    SetValue("member_no", value)
                End Set
            End Property
            Public Function Ismember_noNull() As Boolean
                Return IsNull("member_no")
            End Function
            Public Property sro_address As String
                Get
                    Return GetValue(Of String)("sro_address")
                End Get
                Set(ByVal value As String)
                    SetValue("sro_address", value)
                End Set
            End Property
            Public Function Issro_addressNull() As Boolean
                Return IsNull("sro_address")
            End Function
            Public Property sro_address_json As String
                Get
                    Return GetValue(Of String)("sro_address_json")
                End Get
                Set(ByVal value As String)
                    SetValue("sro_address_json", value)
                End Set
            End Property
            Public Function Issro_address_jsonNull() As Boolean
                Return IsNull("sro_address_json")
            End Function
            Public Property sro_inn As String
                Get
                    Return GetValue(Of String)("sro_inn")
                End Get
                Set(ByVal value As String)
                    SetValue("sro_inn", value)
                End Set
            End Property
            Public Function Issro_innNull() As Boolean
                Return IsNull("sro_inn")
            End Function
            Public Property sro_ogrn As String
                Get
                    Return GetValue(Of String)("sro_ogrn")
                End Get
                Set(ByVal value As String)
                    SetValue("sro_ogrn", value)
                End Set
            End Property
            Public Function Issro_ogrnNull() As Boolean
                Return IsNull("sro_ogrn")
            End Function
            Public Property diploma_number As String
                Get
                    Return GetValue(Of String)("diploma_number")
                End Get
                Set(ByVal value As String)
                    SetValue("diploma_number", value)
                End Set
            End Property
            Public Function Isdiploma_numberNull() As Boolean
                Return IsNull("diploma_number")
            End Function
            ''' <summary>
            ''' ensurence_name has no IsNull method, while ensurence_number has one. insurance_json
            ''' is a further separate column, spelled differently, and neither ensurence_ setter
            ''' touches it.
            ''' </summary>
            Public Property ensurence_name As String
                Get
                    Return GetValue(Of String)("ensurence_name")
                End Get
                Set(ByVal value As String)
                    SetValue("ensurence_name", value)
                End Set
            End Property
            Public Property ensurence_number As String
                Get
                    Return GetValue(Of String)("ensurence_number")
                End Get
                Set(ByVal value As String)
                    SetValue("ensurence_number", value)
                End Set
            End Property
            Public Function Isensurence_numberNull() As Boolean
                Return IsNull("ensurence_number")
            End Function
            Public Property insurance_json As String
                Get
                    Return GetValue(Of String)("insurance_json")
                End Get
                Set(ByVal value As String)
                    SetValue("insurance_json", value)
                End Set
            End Property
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
            ''' <summary>
            ''' No IsNull method exists for efir_login. Because of its column default, a new row
            ''' reads an empty string here until it is set, while a loaded row may still hold
            ''' DBNull.
            ''' </summary>
            Public Property efir_login As String
                Get
                    Return GetValue(Of String)("efir_login")
                End Get
                Set(ByVal value As String)
                    SetValue("efir_login", value)
                End Set
            End Property
            Public Property efir_pswd As String
                Get
                    Return GetValue(Of String)("efir_pswd")
                End Get
                Set(ByVal value As String)
                    SetValue("efir_pswd", value)
                End Set
            End Property
            Public Function Isefir_pswdNull() As Boolean
                Return IsNull("efir_pswd")
            End Function
            Public Property efir_regnum As String
                Get
                    Return GetValue(Of String)("efir_regnum")
                End Get
                Set(ByVal value As String)
                    SetValue("efir_regnum", value)
                End Set
            End Property
            Public Function Isefir_regnumNull() As Boolean
                Return IsNull("efir_regnum")
            End Function
            ''' <summary>
            ''' analitics_login has no IsNull method; analitics_pswd has one. In this and the
            ''' following login/password pairs, each setter writes one column, so setting a login
            ''' never clears or changes its password.
            ''' </summary>
            Public Property analitics_login As String
                Get
                    Return GetValue(Of String)("analitics_login")
                End Get
                Set(ByVal value As String)
                    SetValue("analitics_login", value)
                End Set
            End Property
            Public Property analitics_pswd As String
                Get
                    Return GetValue(Of String)("analitics_pswd")
                End Get
                Set(ByVal value As String)
                    SetValue("analitics_pswd", value)
                End Set
            End Property
            Public Function Isanalitics_pswdNull() As Boolean
                Return IsNull("analitics_pswd")
            End Function
            Public Property arbitr_login As String
                Get
                    Return GetValue(Of String)("arbitr_login")
                End Get
                Set(ByVal value As String)
                    SetValue("arbitr_login", value)
                End Set
            End Property
            Public Function Isarbitr_loginNull() As Boolean
                Return IsNull("arbitr_login")
            End Function
            Public Property arbitr_pass As String
                Get
                    Return GetValue(Of String)("arbitr_pass")
                End Get
                Set(ByVal value As String)
                    SetValue("arbitr_pass", value)
                End Set
            End Property
            Public Function Isarbitr_passNull() As Boolean
                Return IsNull("arbitr_pass")
            End Function
            Public Property rsit_login As String
                Get
                    Return GetValue(Of String)("rsit_login")
                End Get
                Set(ByVal value As String)
                    SetValue("rsit_login", value)
                End Set
            End Property
            Public Function Isrsit_loginNull() As Boolean
                Return IsNull("rsit_login")
            End Function
            Public Property rsit_password As String
                Get
                    Return GetValue(Of String)("rsit_password")
                End Get
                Set(ByVal value As String)
                    SetValue("rsit_password", value)
                End Set
            End Property
            Public Function Isrsit_passwordNull() As Boolean
                Return IsNull("rsit_password")
            End Function
            ''' <summary>
            ''' None of the three russian_post properties has an IsNull method. New rows read an
            ''' empty string from them because of the defaults set in the table constructor, while
            ''' rows loaded from the database may still hold DBNull.
            ''' </summary>
            Public Property russian_post_login As String
                Get
                    Return GetValue(Of String)("russian_post_login")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_login", value)
                End Set
            End Property
            Public Property russian_post_password As String
                Get
                    Return GetValue(Of String)("russian_post_password")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_password", value)
                End Set
            End Property
            Public Property russian_post_token As String
                Get
                    Return GetValue(Of String)("russian_post_token")
                End Get
                Set(ByVal value As String)
                    SetValue("russian_post_token", value)
                End Set
            End Property
            ''' <summary>
            ''' The three bankrotech columns each have their own IsNull check. They are independent
            ''' values, with no relation between them enforced in the row.
            ''' </summary>
            Public Property bankrotech_domain As String
                Get
                    Return GetValue(Of String)("bankrotech_domain")
                End Get
                Set(ByVal value As String)
                    SetValue("bankrotech_domain", value)
                End Set
            End Property
            Public Function Isbankrotech_domainNull() As Boolean
                Return IsNull("bankrotech_domain")
            End Function
            Public Property bankrotech_email As String
                Get
                    Return GetValue(Of String)("bankrotech_email")
                End Get
                Set(ByVal value As String)
                    SetValue("bankrotech_email", value)
                End Set
            End Property
            Public Function Isbankrotech_emailNull() As Boolean
                Return IsNull("bankrotech_email")
            End Function
            Public Property bankrotech_password As String
                Get
                    Return GetValue(Of String)("bankrotech_password")
                End Get
                Set(ByVal value As String)
                    SetValue("bankrotech_password", value)
                End Set
            End Property
            Public Function Isbankrotech_passwordNull() As Boolean
                Return IsNull("bankrotech_password")
            End Function
            ''' <summary>
            ''' Unlike sex, need_account_register has no IsNull method. Use
            ''' row.IsNull("need_account_register") to tell DBNull apart from a stored value.
            ''' </summary>
            Public Property need_account_register As Boolean
                Get
                    Return GetValue(Of Boolean)("need_account_register")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("need_account_register", value)
                End Set
            End Property
            ''' <summary>
            ''' The begin and end times are written separately. Setting one does not adjust or check
            ''' the other, so callers that need an ordered pair must compare the two themselves.
            ''' </summary>
            Public Property reception_time_begin As DateTime
                Get
                    Return GetValue(Of DateTime)("reception_time_begin")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("reception_time_begin", value)
                End Set
            End Property
            Public Function Isreception_time_beginNull() As Boolean
                Return IsNull("reception_time_begin")
            End Function
            Public Property reception_time_end As DateTime
                Get
                    Return GetValue(Of DateTime)("reception_time_end")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("reception_time_end", value)
                End Set
            End Property
            Public Function Isreception_time_endNull() As Boolean
                Return IsNull("reception_time_end")
            End Function
            Public Property filestorage As String
                Get
                    Return GetValue(Of String)("filestorage")
                End Get
                Set(ByVal value As String)
                    SetValue("filestorage", value)
                End Set
            End Property
            Public Function IsfilestorageNull() As Boolean
                Return IsNull("filestorage")
            End Function
            ''' <summary>
            ''' Setting deptor_info leaves deptor_check_sum as it was. Nothing in this row computes
            ''' or compares the two, so a caller that changes one keeps the other in step.
            ''' </summary>
            Public Property deptor_info As String
                Get
                    Return GetValue(Of String)("deptor_info")
                End Get
                Set(ByVal value As String)
                    SetValue("deptor_info", value)
                End Set
            End Property
            Public Function Isdeptor_infoNull() As Boolean
                Return IsNull("deptor_info")
            End Function
            ''' <summary>
            ''' deptor_check_sum has only a getter and setter. Use row.IsNull("deptor_check_sum") to
            ''' test it for DBNull.
            ''' </summary>
            Public Property deptor_check_sum As String
                Get
                    Return GetValue(Of String)("deptor_check_sum")
                End Get
                Set(ByVal value As String)
                    SetValue("deptor_check_sum", value)
                End Set
            End Property
            ''' <summary>
            ''' Assign a Byte() to store an image. To remove one, use Setfoto_imageNull, which
            ''' states the intent explicitly rather than depending on how SetValue treats Nothing.
            ''' </summary>
            Public Property foto_image As Byte()
                Get
                    Return GetValue(Of Byte())("foto_image")
                End Get
                Set(ByVal value As Byte())
                    SetValue("foto_image", value)
                End Set
            End Property
            Public Function Isfoto_imageNull() As Boolean
                Return IsNull("foto_image")
            End Function
            ''' <summary>
            ''' Clears foto_image through the base SetNull, after which Isfoto_imageNull is the
            ''' check that matters. With Setsign_imageNull, this is one of only two such methods in
            ''' the row, so other columns are cleared through the DataRow API.
            ''' </summary>
            Public Sub Setfoto_imageNull()
                SetNull("foto_image")
            End Sub
            ''' <summary>
            ''' Same pattern as foto_image, for the second binary column: a Byte() in, a Byte() out,
            ''' with its own IsNull and SetNull helpers below.
            ''' </summary>
            Public Property sign_image As Byte()
                Get
                    Return GetValue(Of Byte())("sign_image")
                End Get
                Set(ByVal value As Byte())
                    SetValue("sign_image", value)
                End Set
            End Property
            Public Function Issign_imageNull() As Boolean
                Return IsNull("sign_image")
            End Function
            ''' <summary>
            ''' Clears sign_image through the base SetNull. Issign_imageNull then reports the column
            ''' as empty.
            ''' </summary>
            Public Sub Setsign_imageNull()
                SetNull("sign_image")
            End Sub
        End Class

    End Class

End Namespace
