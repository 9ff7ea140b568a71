' Holds agreement documents in a one-table DataSet whose table has the MailOther column set plus a
' Decimal summ column, and whose rows reuse MailOtherDS.MailOtherRow's typed properties. The
' constructor adds the table, the MailAgreement property fetches it back by name, and the table
' creates, adds and finds rows by mail_id.
Namespace GALRIRIX.GARTARO.Data

    ' The agreements of a procedure (MailOther rows of document_type 3). Pattern: ManagerDS.vb.
    Partial Public Class MailAgreementDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "MailAgreementDS"
            ' Without this table in Tables, the MailAgreement property below gets Nothing from the
            ' lookup by name and returns Nothing.
            Tables.Add(New MailAgreementDataTable())
        End Sub

        Public ReadOnly Property MailAgreement As MailAgreementDataTable
            Get
                Return CType(Tables("MailAgreement"), MailAgreementDataTable)
            End Get
        End Property

        Public Class MailAgreementDataTable
            Inherits TypedTable(Of MailAgreementRow)

            Public Sub New()
                MyBase.New("MailAgreement", "MailOther")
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
                AddColumn("summ", GetType(Decimal))
                ' _mail_no is added through Columns.Add rather than AddColumn, so nothing
                ' AddColumn does for the other columns is applied to it.
                Columns.Add("_mail_no", GetType(Long))
            End Sub

            Public Function NewMailAgreementRow() As MailAgreementRow
                Return NewTypedRow()
            End Function

            Public Sub AddMailAgreementRow(ByVal row As MailAgreementRow)
                ' Rows.Add throws for a row already in a table and for a row that breaks the
                ' table's constraints, such as a repeated key value.
                Rows.Add(row)
            End Sub

            Public Function FindBymail_id(ByVal mail_id As Guid) As MailAgreementRow
                ' Rows.Find throws when the table has no primary key, and returns Nothing when no
                ' row holds this mail_id. mail_id is the only column added with the True flag.
                Return CType(Rows.Find(New Object() {mail_id}), MailAgreementRow)
            End Function
        End Class

        ''' <summary>A document row of the MailOther table, as MailOtherDS's rows.</summary>
        Public Class MailAgreementRow
            Inherits MailOtherDS.MailOtherRow

            ''' <summary>
            ''' Friend keeps row creation inside this assembly; the row gets its builder from the
            ''' owning table and passes it on to MailOtherRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
        End Class

    End Class

End Namespace
