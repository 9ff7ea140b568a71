Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The incoming letters as the reports and the search read them (MailDS).</summary>
    Public NotInheritable Class MailBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll() As MailDS
            Dim ds As New MailDS()
            DataAccess.Fill(ds.MailIn, "SELECT * FROM MailIn", Nothing)
            Return ds
        End Function

        ''' <summary>The procedure's incoming letters; filter is SQL the caller builds.</summary>
        Public Shared Function GetFiltered(ByVal manProcId As Guid, ByVal filter As String) As MailDS
            Dim ds As New MailDS()
            DataAccess.Fill(ds.MailIn, "SELECT * FROM MailIn WHERE manproc_id = @p0" &
                            If(String.IsNullOrWhiteSpace(filter), "", " AND (" & filter & ")") & " ORDER BY receipt_date", Nothing, manProcId)
            Return ds
        End Function

    End Class

End Namespace
