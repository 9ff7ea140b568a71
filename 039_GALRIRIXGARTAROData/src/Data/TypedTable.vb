Imports System.Reflection

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' Base of the tables of the typed DataSets (see ManagerDS.vb for the pattern): a table
    ''' declares its columns with AddColumn, names its database table, and enumerates, indexes
    ''' and creates its typed rows.
    ''' </summary>
    Public MustInherit Class TypedTable(Of TRow As DataRow)
        Inherits DataTable
        Implements IEnumerable(Of TRow)


        Protected Sub New(ByVal tableName As String, ByVal dbTableName As String)
            Me.TableName = tableName
            Me.DbTableName = dbTableName
        End Sub

        ''' <summary>The table of the database that the rows come from and go to.</summary>
        Public Property DbTableName As String
            Get
                Return CStr(ExtendedProperties(DataAccess.DbTableProperty))
            End Get
            Set(ByVal value As String)
                ExtendedProperties(DataAccess.DbTableProperty) = value
            End Set
        End Property

        ''' <summary>Declares a column of the database table; key columns make the primary key.</summary>
        Protected Function AddColumn(ByVal name As String, ByVal type As Type, Optional ByVal isKey As Boolean = False) As DataColumn
            Dim column = Columns.Add(name, type)
            column.ExtendedProperties(DataAccess.DbColumnProperty) = True
            If isKey Then
                Dim keys = PrimaryKey.ToList()
                keys.Add(column)
                PrimaryKey = keys.ToArray()
            End If
            Return column
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
            Get
                Return CType(Rows(index), TRow)
            End Get
        End Property

        Public Function NewTypedRow() As TRow
            Return CType(NewRow(), TRow)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TRow) Implements IEnumerable(Of TRow).GetEnumerator
            Return Rows.Cast(Of TRow)().GetEnumerator()
        End Function

        ''' <summary>The typed rows (one method, where C# would else see two AsEnumerable extensions).</summary>
        Public Function AsEnumerable() As IEnumerable(Of TRow)
            Return Me
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(TRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return CType(Activator.CreateInstance(GetType(TRow), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                  Nothing, New Object() {builder}, Nothing), DataRow)
        End Function

    End Class

    ''' <summary>Base of the rows of the typed DataSets: typed reads that take NULL as generated rows take it by their NullValue.</summary>
    Public MustInherit Class TypedRow
        Inherits DataRow

        Protected Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>The column's value; NULL reads as the column's default, else as "" in a text column (NullValue
        ''' "(Empty)"), and throws StrongTypingException where neither is (IsXxxNull still tells NULL).</summary>
        Protected Function GetValue(Of T)(ByVal columnName As String) As T
            Dim value = Me(columnName)
            If IsDBNull(value) Then value = Table.Columns(columnName).DefaultValue
            If IsDBNull(value) AndAlso GetType(T) Is GetType(String) Then value = String.Empty
            If IsDBNull(value) Then
                Throw New StrongTypingException(String.Format("The value for column '{0}' in table '{1}' is DBNull.", columnName, Table.TableName))
            End If
            Return CType(value, T)
        End Function

        ''' <summary>Sets the column; Nothing gives the column's default (NULL where it has none), as DBCommon.SetDbValue does.</summary>
        Protected Sub SetValue(ByVal columnName As String, ByVal value As Object)
            Me(columnName) = If(value, Table.Columns(columnName).DefaultValue)
        End Sub

        Protected Overloads Sub SetNull(ByVal columnName As String)
            Me(columnName) = DBNull.Value
        End Sub

    End Class

End Namespace
