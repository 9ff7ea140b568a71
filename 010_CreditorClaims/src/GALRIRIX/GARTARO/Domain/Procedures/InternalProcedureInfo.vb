Namespace GALRIRIX.GARTARO.Domain.Procedures
''' <summary>A procedure as the planning page lists it (SchedulingPage), titled by its debtor and kind.</summary>
Public Class InternalProcedureInfo
    Public Property ManProcID As Guid
    Public Property ManagerID As Guid
    Public Property Debtor As String
    Public Property ProcedureType As Guid
    Public Property ProcedureTpl As String
    Public Property OrderNumber As String
    Public Property OrderDate As String
    Public Property IsClosed As Boolean
    Public Property IsSelected As Boolean
    Public Property NextSessionDate As Date
    Public Property NextSessionTimeHours As Integer
    Public Property NextSessionTimeMinutes As Integer
    Public Property FinishDate As Date
    Public Property ResolutionDate As Date
    Public Property ResolutioManagerAssignDatenDate As Date

    ''' <summary>"debtor, kind of procedure", the text the list is sorted by.</summary>
    Public ReadOnly Property Title As String
        Get
            Return String.Format("{0}, {1}", Debtor, ProcedureTpl)
        End Get
    End Property
End Class
End Namespace
