Namespace GARTARO.Data.CS.FedresursMessages.Interfaces
    ''' <summary>
    ''' What the bankruptcy-register message form asks of the program: the property dialogs of the
    ''' debtor, the manager, the procedure and the court, each giving back JSON (empty when
    ''' cancelled), and the usage statistics.
    ''' </summary>
    Public Interface IFedresursMessagePrepareBridge
        Function OpenDebtorProps(ByVal mp_id As Guid) As String
        Function OpenDebtorProps(ByVal mp_id As Guid, ByVal sectionName As String) As String
        Function OpenManagerProps(ByVal mp_id As Guid) As String
        Function OpenManagerProps(ByVal mp_id As Guid, ByVal sectionName As String) As String
        Function OpenManagerProcedureProps(ByVal mp_id As Guid, ByVal sectionName As String) As String
        Function OpenCourtContactProps(ByVal mp_id As Guid, ByVal sectionName As String) As String
        Sub SendDatamartStatistic(ByVal sec As Global.Interop.Datamart.DMStatisticSections)
    End Interface
End Namespace
