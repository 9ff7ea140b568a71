Namespace GARTARO.ServerLicense.Models

    ''' <summary>
    ''' The answer of ManagerBO.CreateManagerRecord: the manager record of the database for a
    ''' manager of the licence (its id as text) and the login of its user (empty: none made).
    ''' </summary>
    Public Class create_manager_record
        Public Property manager_id As String = String.Empty
        Public Property login As String = String.Empty
    End Class

End Namespace
