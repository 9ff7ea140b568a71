' Defines a typed DataSet with a single Header table, whose rows carry a manager_id, a
' document_id, a name and logo settings: a Boolean flag, a string, image bytes and three integers.
' The DataSet constructor creates and registers the table, and the Header property looks it up
' again by name and casts it. A row is created detached with NewHeaderRow, filled through the
' typed properties of HeaderRow and attached with AddHeaderRow. After that, FindBymanager_id can
' return it.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class HeaderDS
        Inherits DataSet

        ''' <summary>
        ''' The one table is registered here, so a new HeaderDS is ready to receive rows with no
        ''' further setup. The Header property below depends on this table being present under the
        ''' name it looks up.
        ''' </summary>
        Public Sub New()
            DataSetName = "HeaderDS"
            Tables.Add(New HeaderDataTable())
        End Sub

        ''' <summary>
        ''' The table is looked up by name on every call, not cached. If no table named Header were
        ''' present, the indexer returns Nothing and CType passes it through, so the failure only
        ''' shows later as a NullReferenceException in the caller.
        ''' </summary>
        Public ReadOnly Property Header As HeaderDataTable
            Get
                Return CType(Tables("Header"), HeaderDataTable)
            End Get
        End Property

        Public Class HeaderDataTable
            Inherits TypedTable(Of HeaderRow)

            ''' <summary>
            ''' Columns are added in this order, and DataRow.ItemArray uses the same order, so code
            ''' that fills rows by position must follow it.
            ''' </summary>
            Public Sub New()
                MyBase.New("Header", "Header")
                AddColumn("manager_id", GetType(Guid), True)
                AddColumn("document_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("dont_use_logo", GetType(Boolean))
                AddColumn("logo", GetType(String))
                AddColumn("logo_image", GetType(Byte()))
                AddColumn("logo_zoom", GetType(Integer))
                AddColumn("logo_width", GetType(Integer))
                AddColumn("logo_height", GetType(Integer))
            End Sub

            ''' <summary>
            ''' The returned row has this table's columns but is not yet in Rows. FindBymanager_id
            ''' won't see it until AddHeaderRow attaches it.
            ''' </summary>
            Public Function NewHeaderRow() As HeaderRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table. When the table has a primary
            ''' key, a second row with the same key value raises a ConstraintException.
            ''' </summary>
            Public Sub AddHeaderRow(ByVal row As HeaderRow)
                Rows.Add(row)
            End Sub

            ''' <summary>
            ''' Rows.Find searches by the table's primary key and throws MissingPrimaryKeyException
            ''' if none is set. manager_id is the only column added with the extra True argument. An
            ''' unmatched Guid gives Nothing, which CType passes through, so callers must test the
            ''' result.
            ''' </summary>
            Public Function FindBymanager_id(ByVal manager_id As Guid) As HeaderRow
                Return CType(Rows.Find(manager_id), HeaderRow)
            End Function
        End Class

        Public Class HeaderRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps other assemblies from building rows directly. The table supplies the
            ''' DataRowBuilder when a row is created, as through NewHeaderRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            ''' <summary>
            ''' Each property reads and writes its column by a string name, so renaming a column in
            ''' HeaderDataTable's constructor needs the same change here. The error would only show
            ''' at run time. The Is...Null and Set...Null pair after each property is the typed way
            ''' to test or clear a column.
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
            Public Sub Setmanager_idNull()
                SetNull("manager_id")
            End Sub
            Public Property document_id As Guid
                Get
                    Return GetValue(Of Guid)("document_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("document_id", value)
                End Set
            End Property
            Public Function Isdocument_idNull() As Boolean
                Return IsNull("document_id")
            End Function
            Public Sub Setdocument_idNull()
                SetNull("document_id")
            End Sub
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
            ''' <summary>
            ''' In Visual Basic, assigning Nothing to this Boolean or to the Guid and Integer
            ''' properties passes False, Guid.Empty or 0, not a null. Only Setdont_use_logoNull and
            ''' its siblings clear a column.
            ''' </summary>
            Public Property dont_use_logo As Boolean
                Get
                    Return GetValue(Of Boolean)("dont_use_logo")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("dont_use_logo", value)
                End Set
            End Property
            Public Function Isdont_use_logoNull() As Boolean
                Return IsNull("dont_use_logo")
            End Function
            Public Sub Setdont_use_logoNull()
                SetNull("dont_use_logo")
            End Sub
            Public Property logo As String
                Get
                    Return GetValue(Of String)("logo")
                End Get
                Set(ByVal value As String)
                    SetValue("logo", value)
                End Set
            End Property
            Public Function IslogoNull() As Boolean
                Return IsNull("logo")
            End Function
            Public Sub SetlogoNull()
                SetNull("logo")
            End Sub
            ''' <summary>
            ''' logo_image keeps raw bytes beside the string logo column, and each has its own null
            ''' test and clear. A row can therefore hold either one, both or neither.
            ''' </summary>
            Public Property logo_image As Byte()
                Get
                    Return GetValue(Of Byte())("logo_image")
                End Get
                Set(ByVal value As Byte())
                    SetValue("logo_image", value)
                End Set
            End Property
            Public Function Islogo_imageNull() As Boolean
                Return IsNull("logo_image")
            End Function
            Public Sub Setlogo_imageNull()
                SetNull("logo_image")
            End Sub
            ''' <summary>
            ''' logo_zoom, logo_width and logo_height each keep their own null flag. An unset size
            ''' and a size of 0 can therefore be told apart only through Islogo_zoomNull and the
            ''' like, not by the value read.
            ''' </summary>
            Public Property logo_zoom As Integer
                Get
                    Return GetValue(Of Integer)("logo_zoom")
                End Get
                Set(ByVal value As Integer)
                    SetValue("logo_zoom", value)
                End Set
            End Property
            Public Function Islogo_zoomNull() As Boolean
                Return IsNull("logo_zoom")
            End Function
            Public Sub Setlogo_zoomNull()
                SetNull("logo_zoom")
            End Sub
            Public Property logo_width As Integer
                Get
                    Return GetValue(Of Integer)("logo_width")
                End Get
                Set(ByVal value As Integer)
                    SetValue("logo_width", value)
                End Set
            End Property
            Public Function Islogo_widthNull() As Boolean
                Return IsNull("logo_width")
            End Function
            Public Sub Setlogo_widthNull()
                SetNull("logo_width")
            End Sub
            Public Property logo_height As Integer
                Get
                    Return GetValue(Of Integer)("logo_height")
                End Get
                Set(ByVal value As Integer)
                    SetValue("logo_height", value)
                End Set
            End Property
            Public Function Islogo_heightNull() As Boolean
                Return IsNull("logo_height")
            End Function
            Public Sub Setlogo_heightNull()
                SetNull("logo_height")
            End Sub
        End Class

    End Class

End Namespace
