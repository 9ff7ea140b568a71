' Declares an empty class with no members; Json.NET writes it as {}.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class ManProcCommon

    End Class
End Namespace
