' Base for entries in the procedure list. Subclasses supply Title, and an entry whose title equals
' TitleCreateProc counts as the "register procedure" item rather than a real procedure.
Namespace GALRIRIX.GARTARO.UI
Public Class BaseProcedureItem
    Public Const TitleCreateProc As String = "+ Зарегистрировать процедуру"
    Public Id As Guid = Guid.Empty
    Public ReadOnly Property IsCreateProcedure() As Boolean
        Get
            Return Title = TitleCreateProc
        End Get
    End Property

    Public Overridable ReadOnly Property Title As String
        Get
            Return String.Empty
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(id As Guid)
        Me.Id = id
    End Sub
End Class
End Namespace
