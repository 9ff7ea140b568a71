' Reads a procedure's agreements, the MailOther rows of the agreement document type, through a
' caller's filter, sorted by send date.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The agreements of a procedure: the MailOther rows of document_type 3 (see MailOtherBO).</summary>
    Public NotInheritable Class MailAgreementBO

        Private Sub New()
        End Sub

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IEnumerable) As MailAgreementDS
            Try
                Dim ds As New MailAgreementDS()
                ' The procedure id and the document type, as a Short, are the fixed values @p0 and
                ' @p1. The caller's filter clause and its values go to MailOutBO's helpers along
                ' with them.
                MailOutBO.FillFiltered(ds.MailAgreement, "SELECT * FROM MailOther" &
                                       MailOutBO.JoinWhere(filterWhere, "manproc_id = @p0 AND document_type = @p1") & " ORDER BY send_date",
                                       filterParams, manProcId, CShort(MailOtherDS.document_enum.agreement))
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении соглашений", ex)
            End Try
        End Function

    End Class

End Namespace
