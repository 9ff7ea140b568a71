' Builds a plain list of claim objects from one query that joins each claim to its registry line
' and the creditor's contact. Each result row becomes a CaseBookCreditorClaim, with a null sum
' read as 0 and a null date as Nothing.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>A creditor's claim taken from a court document of the case (CreditorClaim.casebook_doc_id), as the court documents page lists it.</summary>
    Public Class CaseBookCreditorClaim
        Public Property ClaimId As Guid
        Public Property CourtDocId As Guid
        Public Property CreditorName As String
        Public Property ClaimSum As Decimal
        Public Property DateIn As DateTime?
    End Class

    Public NotInheritable Class CaseBookCreditorClaimBO

        Private Sub New()
        End Sub

        ''' <summary>The procedure's current claims that come from a court document.</summary>
        Public Shared Function GetClaimsByManProcId(ByVal manProcId As Guid) As List(Of CaseBookCreditorClaim)
            ' The LEFT JOIN keeps a claim whose registry line has no contact; a null is_archive
            ' counts as current.
            Dim table = DataAccess.Fill(New DataTable(), "SELECT cc.claim_id, cc.casebook_doc_id, " & CreditorClaimBO.ContactNameSql & " AS name, cc.claim_sum, cc.date_in " &
                                        "FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id LEFT JOIN Contact c ON c.contact_id = cr.contact_id " &
                                        "WHERE cc.manproc_id = @p0 AND cc.casebook_doc_id IS NOT NULL AND NOT COALESCE(cc.is_archive, FALSE) ORDER BY cc.date_in", Nothing, manProcId)
            ' casebook_doc_id can be cast directly because the WHERE excludes nulls;
            ' CType(Nothing, DateTime?) keeps both If branches nullable, as a bare Nothing would
            ' become DateTime.MinValue.
            Return table.Rows.Cast(Of DataRow)().Select(Function(r) New CaseBookCreditorClaim With {
                .ClaimId = CType(r("claim_id"), Guid), .CourtDocId = CType(r("casebook_doc_id"), Guid), .CreditorName = Convert.ToString(r("name")),
                .ClaimSum = If(IsDBNull(r("claim_sum")), 0D, CDec(r("claim_sum"))), .DateIn = If(IsDBNull(r("date_in")), CType(Nothing, DateTime?), CDate(r("date_in")))}).ToList()
        End Function

    End Class

End Namespace
