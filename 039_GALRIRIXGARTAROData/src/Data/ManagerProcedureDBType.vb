Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The kinds of a document parameter's value as the Props table and the parameter editor name them ("text", "date", "int", "currency").</summary>
    Public NotInheritable Class ManagerProcedureDBType

        Public Const DateTime As String = "date"

        Private Sub New()
        End Sub

    End Class

End Namespace
