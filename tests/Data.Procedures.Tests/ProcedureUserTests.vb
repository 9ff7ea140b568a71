''' <summary>A procedure made on the procedure form is bound to the user who made it.</summary>
Public Class ProcedureUserTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub TheUserWhoCreatesAProcedureIsBoundToIt()
        ' A random user id with no user row behind it.
        Dim userId = Guid.NewGuid()
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie)
        ' The creating user is passed as an object with an Id property. The transaction is
        ' committed before the checks, so the UserProcedure link they read is already stored.
        Dim trans = DBCommon.GetConnection().BeginTransaction()
        Dim manProcId = ManagerProcedureBO.Create(ds, New With {.Id = userId}, trans)
        trans.Commit()

        Assert.True(UserProcedureBO.CheckUserProcedure(userId, manProcId))
        ' Any other user id is not bound to the procedure.
        Assert.False(UserProcedureBO.CheckUserProcedure(Guid.NewGuid(), manProcId))
    End Sub

End Class
