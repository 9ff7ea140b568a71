Namespace GARTARO.Data.CS.LivingWage.Model
''' <summary>What the living wage page asks of the program (LivingWageBridge); answers are strings or JSON.</summary>
Public Interface ILivingWageBridge
    Function OpenDeptorProps() As String
    Function OpenDependetsDeptorProps() As String
    Function GetLivingWageDeptor(region As String) As String
    Sub OpenEditRegionInDataMart(region As String)
    Sub OpenReglamentURL(region As String)
End Interface
End Namespace
