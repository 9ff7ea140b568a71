' Shows the procedure's other documents as a grid. It passes the other document type, its grid
' name, a grouping by counterparty and its columns to MailDocumentContentControl. It takes its
' controller from MailOtherController's shared instance.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

    ''' <summary>
    ''' Grid of the procedure's other documents (the MailOther rows of document_type 5), as MailAgreementView.
    ''' </summary>
    Public Class MailOtherContentControl : Inherits MailDocumentContentControl

        Private Shared m_groupingInfo As GroupingInfo() =
        {
            New GroupingInfo("По контрагенту", "contact_name")
        }

        ''' <summary>
        ''' Same layout as the order grid plus a counterparty column; sorted by date (index 0) and
        ''' then by number (index 1), both ascending.
        ''' </summary>
        Private Shared m_columnsInfo As ColumnInfo() =
        {
            New ColumnInfo("mail_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
            New ColumnInfo("send_date", "Дата", 100, True, True, GridColumnTypes.DateColumn, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("contact_name", "Контрагент", 200, True, True),
            New ColumnInfo("document_name", "Документ", 300, True, True),
            New ColumnInfo("notes", "Заметки", 100, True, False),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.BoolColumn)
        }

        Public Sub New()
            MyBase.New(MailOtherDS.document_enum.other, "MailOther grid", m_groupingInfo, m_columnsInfo)
        End Sub

        Public Overrides Property Controller() As IController
            Get
                ' Reads the shared MailOtherControllerInstance on each call and ignores the value
                ' given to the setter.
                Return MailOtherController.MailOtherControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

    End Class
End Namespace
