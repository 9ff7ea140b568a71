Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The procedure in which the message is published (short procedure name).</summary>
    Public Class Procedure
        Public Property ProcedureType As String
    End Class
End Namespace
