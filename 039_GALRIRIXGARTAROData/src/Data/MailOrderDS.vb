' Holds order documents in a one-table DataSet whose table declares the same columns as
' MailOtherDS's MailOther table, and whose rows reuse MailOtherDS.MailOtherRow's typed properties.
' The constructor adds the table, the MailOrder property fetches it by name, and the table
' creates, adds and finds rows by mail_id.
Namespace GALRIRIX.GARTARO.Data

    ' The orders of a procedure (MailOther rows of document_type 4). Pattern: ManagerDS.vb.
    Partial Public Class MailOrderDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "MailOrderDS"
            ' Without this table in Tables, the MailOrder property below gets Nothing from the
            ' lookup by name and returns Nothing.
            Tables.Add(New MailOrderDataTable())
        End Sub

        Public ReadOnly Property MailOrder As MailOrderDataTable
            Get
                Return CType(Tables("MailOrder"), MailOrderDataTable)
            End Get
        End Property

        Public Class MailOrderDataTable
            Inherits TypedTable(Of MailOrderRow)

            Public Sub New()
                ' The MailOrder property looks the table up by "MailOrder", so that must stay the
                ' name passed first here.
                MyBase.New("MailOrder", "MailOther")
                AddColumn("mail_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("mail_number", GetType(String))
                AddColumn("document_name", GetType(String))
                AddColumn("send_date", GetType(DateTime))
                AddColumn("receipt_date", GetType(DateTime))
                AddColumn("sender", GetType(String))
                AddColumn("contact_name", GetType(String))
                AddColumn("contact_id", GetType(Guid))
                AddColumn("original_document_id", GetType(Guid))
                AddColumn("document_type", GetType(Short))
                AddColumn("notes", GetType(String))
                AddColumn("author", GetType(Guid))
                AddColumn("has_pinned_file", GetType(Boolean))
                ' _mail_no is added through Columns.Add rather than AddColumn, so nothing
                ' AddColumn does for the other columns applies to it.
                Columns.Add("_mail_no", GetType(Long))
            End Sub

            Public Function NewMailOrderRow() As MailOrderRow
                Return NewTypedRow()
            End Function

            Public Sub AddMailOrderRow(ByVal row As MailOrderRow)
                ' Rows.Add throws for a row already in a table and for a row that breaks the
                ' table's constraints.
                Rows.Add(row)
            End Sub

            Public Function FindBymail_id(ByVal mail_id As Guid) As MailOrderRow
                ' Returns Nothing when no row holds this mail_id. Rows.Find throws if the table
                ' has no primary key.
                Return CType(Rows.Find(New Object() {mail_id}), MailOrderRow)
            End Function
        End Class

        ''' <summary>A document row of the MailOther table, as MailOtherDS's rows.</summary>
        Public Class MailOrderRow
            Inherits MailOtherDS.MailOtherRow

            ''' <summary>
            ''' Friend keeps creation in this assembly. Every inherited MailOtherRow property finds
            ''' its column here, because this table declares each of those column names.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
        End Class

    End Class

End Namespace
