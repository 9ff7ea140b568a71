Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The procedures a user is bound to (UserProcedure).</summary>
    Public NotInheritable Class UserProcedureBO

        Private Sub New()
        End Sub

        ''' <summary>True when the user is bound to the procedure.</summary>
        Public Shared Function CheckUserProcedure(ByVal userId As Guid, ByVal manprocId As Guid) As Boolean
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM UserProcedure WHERE user_id = @p0 AND manproc_id = @p1", Nothing, userId, manprocId)) > 0
        End Function

    End Class

End Namespace
