' Holds contacts with name parts, registration numbers, two parallel address sets, bank details
' and passport data, in a DataSet whose constructor adds one typed table, later found by name
' through Contact. The table constructor declares the stored columns through AddColumn, gives
' type_id and bank_is_structured defaults, and adds ContactFullName and ContactTypeName by
' Columns.Add, so these two start as DBNull. Rows come from NewContactRow, enter the table through
' AddContactRow and are found by id with FindBycontact_id. Every column but sex pairs its typed
' property with Is...Null and Set...Null, and inn, ogrn and ContactFullName return an empty string
' for a null.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ContactDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ContactDS"
            ' Only the one table is added; adding a second table named Contact would make
            ' Tables.Add throw DuplicateNameException.
            Tables.Add(New ContactDataTable())
        End Sub

        Public ReadOnly Property Contact As ContactDataTable
            Get
                ' Returns Nothing if no table named Contact is in the set, and throws
                ' InvalidCastException if the table under that name is not a ContactDataTable.
                Return CType(Tables("Contact"), ContactDataTable)
            End Get
        End Property

        Public Class ContactDataTable
            Inherits TypedTable(Of ContactRow)

            ''' <summary>
            ''' AddColumn returns the column it creates, which is how type_id and bank_is_structured
            ''' get their DefaultValue on the same line.
            ''' </summary>
            Public Sub New()
                MyBase.New("Contact", "Contact")
                AddColumn("contact_id", GetType(Guid), True)
                ' The default is fixed when the table is constructed: the value that
                ' DBCommon.GetGuid returns for DBCommon.ContactType.Иное becomes the type_id of
                ' every new row unless the caller writes another.
                AddColumn("type_id", GetType(Guid)).DefaultValue = DBCommon.GetGuid(DBCommon.ContactType.Иное)
                AddColumn("lastname", GetType(String))
                AddColumn("firstname", GetType(String))
                AddColumn("middlename", GetType(String))
                AddColumn("shortname", GetType(String))
                ' inn, kpp and ogrn are stored as strings, so leading zeros survive and no numeric
                ' check is made on them here.
                AddColumn("inn", GetType(String))
                AddColumn("kpp", GetType(String))
                AddColumn("ogrn", GetType(String))
                AddColumn("director", GetType(String))
                ' Phone parts are separate columns, and nothing in this file combines phone_code
                ' with phone.
                AddColumn("phone_code", GetType(String))
                AddColumn("phone", GetType(String))
                AddColumn("fax", GetType(String))
                AddColumn("celphone", GetType(String))
                AddColumn("email", GetType(String))
                AddColumn("description", GetType(String))
                AddColumn("post_index", GetType(String))
                ' region1 holds text while id_region holds an Integer; the table keeps both, and
                ' nothing here keeps them in step.
                AddColumn("region1", GetType(String))
                AddColumn("city", GetType(String))
                AddColumn("a_address", GetType(String))
                AddColumn("country", GetType(String))
                ' The columns ending in 2 repeat post_index, region as region2, city, a_address
                ' and country as a second, independent address; writing one set never changes the
                ' other.
                AddColumn("post_index2", GetType(String))
                AddColumn("region2", GetType(String))
                AddColumn("city2", GetType(String))
                AddColumn("a_address2", GetType(String))
                AddColumn("country2", GetType(String))
                AddColumn("id_region", GetType(Integer))
                AddColumn("id_region_postal", GetType(Integer))
                ' fulladdress is a column of its own, not built from the address parts here, so
                ' writing the parts leaves it unchanged.
                AddColumn("fulladdress", GetType(String))
                AddColumn("bank_name", GetType(String))
                AddColumn("bank_bik", GetType(String))
                AddColumn("bank_korrschet", GetType(String))
                AddColumn("bank_schet", GetType(String))
                AddColumn("bank_licschet", GetType(String))
                AddColumn("bank_branch_name", GetType(String))
                AddColumn("bank_requisites", GetType(String))
                ' bank_is_structured starts as False on every new row, so its property returns a
                ' value even when it was never written.
                AddColumn("bank_is_structured", GetType(Boolean)).DefaultValue = False
                ' account_contact_id and passport_id hold Guid references; the set declares no
                ' relation for them in its constructor.
                AddColumn("account_contact_id", GetType(Guid))
                AddColumn("passport_id", GetType(Guid))
                AddColumn("passport_series", GetType(String))
                AddColumn("passport_number", GetType(String))
                AddColumn("passport_given", GetType(String))
                AddColumn("author", GetType(Guid))
                ' sex is a Boolean with no default set here, so it has three states: True, False
                ' and null, and the null state is seen only through IssexNull.
                AddColumn("sex", GetType(Boolean))
                ' Added with Columns.Add, ContactFullName and ContactTypeName allow nulls and
                ' start as DBNull, and no code in this file fills them.
                Columns.Add("ContactFullName", GetType(String))
                Columns.Add("ContactTypeName", GetType(String))
            End Sub

            Public Function NewContactRow() As ContactRow
                Return NewTypedRow()
            End Function

            Public Sub AddContactRow(ByVal row As ContactRow)
                ' Rows.Add throws ArgumentNullException for Nothing, ArgumentException for a row
                ' already in a table, and ConstraintException when contact_id repeats a value in a
                ' unique or primary-key column.
                Rows.Add(row)
            End Sub

            Public Function FindBycontact_id(ByVal contact_id As Guid) As ContactRow
                ' Rows.Find searches the primary key for contact_id and returns Nothing when no
                ' row matches; it throws MissingPrimaryKeyException if the table has no primary
                ' key, and CType only narrows the DataRow to ContactRow.
                Return CType(Rows.Find(contact_id), ContactRow)
            End Function
        End Class

        Public Class ContactRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend limits construction to this assembly; each row is built by the table from a
            ''' DataRowBuilder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property contact_id As Guid
                Get
                    Return GetValue(Of Guid)("contact_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("contact_id", value)
                End Set
            End Property
            ''' <summary>
            ''' A Guid property cannot hold null, so Setcontact_idNull is the only way shown to
            ''' clear the id, and Iscontact_idNull is the test before reading it.
            ''' </summary>
            Public Function Iscontact_idNull() As Boolean
                Return IsNull("contact_id")
            End Function
            Public Sub Setcontact_idNull()
                SetNull("contact_id")
            End Sub
            ''' <summary>
            ''' Until overwritten, this holds the default Guid set in the table constructor;
            ''' Settype_idNull replaces even that default with DBNull.
            ''' </summary>
            Public Property type_id As Guid
                Get
                    Return GetValue(Of Guid)("type_id")
                End Get
                Set(ByVal value As Guid)
                    ' Any Guid can be written here; the setter does not compare it with the values
                    ' DBCommon.GetGuid yields.
                    SetValue("type_id", value)
                End Set
            End Property
            Public Function Istype_idNull() As Boolean
                Return IsNull("type_id")
            End Function
            Public Sub Settype_idNull()
                SetNull("type_id")
            End Sub
            ''' <summary>
            ''' lastname, firstname and middlename are separate columns, and ContactFullName is not
            ''' derived from them anywhere in this file.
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
            Public Sub SetlastnameNull()
                SetNull("lastname")
            End Sub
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
            Public Sub SetfirstnameNull()
                SetNull("firstname")
            End Sub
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
            Public Sub SetmiddlenameNull()
                SetNull("middlename")
            End Sub
            Public Property shortname As String
                Get
                    Return GetValue(Of String)("shortname")
                End Get
                Set(ByVal value As String)
                    SetValue("shortname", value)
                End Set
            End Property
            Public Function IsshortnameNull() As Boolean
                Return IsNull("shortname")
            End Function
            Public Sub SetshortnameNull()
                SetNull("shortname")
            End Sub
            Public Property inn As String
                Get
                    ' The If operator evaluates only the chosen branch, so GetValue is never
                    ' reached for a null inn: an unset inn reads as String.Empty, and a stored
                    ' "123" reads as "123".
                    Return If(IsinnNull(), String.Empty, GetValue(Of String)("inn"))
                End Get
                Set(ByVal value As String)
                    SetValue("inn", value)
                End Set
            End Property
            ''' <summary>
            ''' The inn getter returns an empty string both for DBNull and for a stored empty
            ''' string, so only IsinnNull tells the two apart.
            ''' </summary>
            Public Function IsinnNull() As Boolean
                Return IsNull("inn")
            End Function
            Public Sub SetinnNull()
                SetNull("inn")
            End Sub
            Public Property kpp As String
                Get
                    ' Unlike inn and ogrn, this getter passes the stored value through GetValue
                    ' unchanged, so what a null kpp reads as depends on GetValue; test IskppNull
                    ' first.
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
                    ' This getter has the same guard as inn: an unset ogrn reads as String.Empty,
                    ' and only IsogrnNull separates that from a stored empty string.
                    Return If(IsogrnNull(), String.Empty, GetValue(Of String)("ogrn"))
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
            Public Property director As String
                Get
                    Return GetValue(Of String)("director")
                End Get
                Set(ByVal value As String)
                    SetValue("director", value)
                End Set
            End Property
            Public Function IsdirectorNull() As Boolean
                Return IsNull("director")
            End Function
            Public Sub SetdirectorNull()
                SetNull("director")
            End Sub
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
            ''' email is stored exactly as written; the row does not check its format.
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
            Public Property description As String
                Get
                    Return GetValue(Of String)("description")
                End Get
                Set(ByVal value As String)
                    SetValue("description", value)
                End Set
            End Property
            Public Function IsdescriptionNull() As Boolean
                Return IsNull("description")
            End Function
            Public Sub SetdescriptionNull()
                SetNull("description")
            End Sub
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
            Public Property country As String
                Get
                    Return GetValue(Of String)("country")
                End Get
                Set(ByVal value As String)
                    SetValue("country", value)
                End Set
            End Property
            Public Function IscountryNull() As Boolean
                Return IsNull("country")
            End Function
            Public Sub SetcountryNull()
                SetNull("country")
            End Sub
            ''' <summary>
            ''' The second address set has the same shape as the first: five string properties, each
            ''' with Is...Null and Set...Null, read and written independently of their counterparts.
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
            Public Property country2 As String
                Get
                    Return GetValue(Of String)("country2")
                End Get
                Set(ByVal value As String)
                    SetValue("country2", value)
                End Set
            End Property
            Public Function Iscountry2Null() As Boolean
                Return IsNull("country2")
            End Function
            Public Sub Setcountry2Null()
                SetNull("country2")
            End Sub
            ''' <summary>
            ''' id_region is an Integer and cannot show a missing value itself, so Isid_regionNull
            ''' is the test before reading; a zero is a stored value, not a null.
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
            ''' id_region_postal follows the same rule as id_region: test Isid_region_postalNull
            ''' before reading, since the Integer property has no null.
            ''' </summary>
            Public Property id_region_postal As Integer
                Get
                    Return GetValue(Of Integer)("id_region_postal")
                End Get
                Set(ByVal value As Integer)
                    SetValue("id_region_postal", value)
                End Set
            End Property
            Public Function Isid_region_postalNull() As Boolean
                Return IsNull("id_region_postal")
            End Function
            Public Sub Setid_region_postalNull()
                SetNull("id_region_postal")
            End Sub
            Public Property fulladdress As String
                Get
                    ' fulladdress is read back exactly as written; unlike BuildingDS, where
                    ' fulladdress defaults to an empty string, this table sets no default for it.
                    Return GetValue(Of String)("fulladdress")
                End Get
                Set(ByVal value As String)
                    SetValue("fulladdress", value)
                End Set
            End Property
            Public Function IsfulladdressNull() As Boolean
                Return IsNull("fulladdress")
            End Function
            Public Sub SetfulladdressNull()
                SetNull("fulladdress")
            End Sub
            ''' <summary>
            ''' bank_name through bank_branch_name are independent strings, and bank_bik,
            ''' bank_korrschet, bank_schet and bank_licschet are kept as text, so leading zeros are
            ''' not lost.
            ''' </summary>
            Public Property bank_name As String
                Get
                    Return GetValue(Of String)("bank_name")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_name", value)
                End Set
            End Property
            Public Function Isbank_nameNull() As Boolean
                Return IsNull("bank_name")
            End Function
            Public Sub Setbank_nameNull()
                SetNull("bank_name")
            End Sub
            Public Property bank_bik As String
                Get
                    Return GetValue(Of String)("bank_bik")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_bik", value)
                End Set
            End Property
            Public Function Isbank_bikNull() As Boolean
                Return IsNull("bank_bik")
            End Function
            Public Sub Setbank_bikNull()
                SetNull("bank_bik")
            End Sub
            Public Property bank_korrschet As String
                Get
                    Return GetValue(Of String)("bank_korrschet")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_korrschet", value)
                End Set
            End Property
            Public Function Isbank_korrschetNull() As Boolean
                Return IsNull("bank_korrschet")
            End Function
            Public Sub Setbank_korrschetNull()
                SetNull("bank_korrschet")
            End Sub
            Public Property bank_schet As String
                Get
                    Return GetValue(Of String)("bank_schet")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_schet", value)
                End Set
            End Property
            Public Function Isbank_schetNull() As Boolean
                Return IsNull("bank_schet")
            End Function
            Public Sub Setbank_schetNull()
                SetNull("bank_schet")
            End Sub
            Public Property bank_licschet As String
                Get
                    Return GetValue(Of String)("bank_licschet")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_licschet", value)
                End Set
            End Property
            Public Function Isbank_licschetNull() As Boolean
                Return IsNull("bank_licschet")
            End Function
            Public Sub Setbank_licschetNull()
                SetNull("bank_licschet")
            End Sub
            Public Property bank_branch_name As String
                Get
                    Return GetValue(Of String)("bank_branch_name")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_branch_name", value)
                End Set
            End Property
            Public Function Isbank_branch_nameNull() As Boolean
                Return IsNull("bank_branch_name")
            End Function
            Public Sub Setbank_branch_nameNull()
                SetNull("bank_branch_name")
            End Sub
            ''' <summary>
            ''' bank_requisites is one free-text column beside the separate bank fields, and nothing
            ''' here ties the value of bank_is_structured to which of the two is filled.
            ''' </summary>
            Public Property bank_requisites As String
                Get
                    Return GetValue(Of String)("bank_requisites")
                End Get
                Set(ByVal value As String)
                    SetValue("bank_requisites", value)
                End Set
            End Property
            Public Function Isbank_requisitesNull() As Boolean
                Return IsNull("bank_requisites")
            End Function
            Public Sub Setbank_requisitesNull()
                SetNull("bank_requisites")
            End Sub
            Public Property bank_is_structured As Boolean
                Get
                    ' Because the column defaults to False, a new row reads False here; after
                    ' Setbank_is_structuredNull, Isbank_is_structuredNull returns True.
                    Return GetValue(Of Boolean)("bank_is_structured")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("bank_is_structured", value)
                End Set
            End Property
            Public Function Isbank_is_structuredNull() As Boolean
                Return IsNull("bank_is_structured")
            End Function
            Public Sub Setbank_is_structuredNull()
                SetNull("bank_is_structured")
            End Sub
            Public Property account_contact_id As Guid
                Get
                    ' A missing link has to be detected with Isaccount_contact_idNull, because a
                    ' Guid property has no null to return.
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
            ''' passport_id is a Guid, while passport_series, passport_number and passport_given are
            ''' plain strings stored beside it; nothing here keeps the strings in step with the id.
            ''' </summary>
            Public Property passport_id As Guid
                Get
                    Return GetValue(Of Guid)("passport_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("passport_id", value)
                End Set
            End Property
            Public Function Ispassport_idNull() As Boolean
                Return IsNull("passport_id")
            End Function
            Public Sub Setpassport_idNull()
                SetNull("passport_id")
            End Sub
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
            Public Sub SetauthorNull()
                SetNull("author")
            End Sub
            ''' <summary>The person's sex: True a man, False a woman.</summary>
            Public Property sex As Boolean
                Get
                    Return GetValue(Of Boolean)("sex")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("sex", value)
                End Set
            End Property
            ''' <summary>
            ''' sex has no Set...Null method, so a missing value can be detected here, but the typed
            ''' setter can only write True or False.
            ''' </summary>
            Public Function IssexNull() As Boolean
                Return IsNull("sex")
            End Function
            Public Property ContactFullName As String
                Get
                    ' The column starts as DBNull and nothing here fills it, so the If guard lets
                    ' a fresh row read String.Empty instead of reaching GetValue with a null.
                    Return If(IsContactFullNameNull(), String.Empty, GetValue(Of String)("ContactFullName"))
                End Get
                Set(ByVal value As String)
                    SetValue("ContactFullName", value)
                End Set
            End Property
            Public Function IsContactFullNameNull() As Boolean
                Return IsNull("ContactFullName")
            End Function
            Public Sub SetContactFullNameNull()
                SetNull("ContactFullName")
            End Sub
            Public Property ContactTypeName As String
                Get
                    ' Unlike ContactFullName, this getter has no guard, so on a fresh row, where
                    ' the column is DBNull, the result depends on GetValue; test
                    ' IsContactTypeNameNull first.
                    Return GetValue(Of String)("ContactTypeName")
                End Get
                Set(ByVal value As String)
                    SetValue("ContactTypeName", value)
                End Set
            End Property
            Public Function IsContactTypeNameNull() As Boolean
                Return IsNull("ContactTypeName")
            End Function
            Public Sub SetContactTypeNameNull()
                SetNull("ContactTypeName")
            End Sub
        End Class

    End Class

End Namespace
