Namespace GALRIRIX.GARTARO.Common

    ''' <summary>The log of timings (which step of a screen or report took how long), a log4net logger of its own.</summary>
    Public NotInheritable Class OptimizationLog

        Public Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("OptimizationLog")

        Private Sub New()
        End Sub

        Public Shared Sub InfoFormat(ByVal format As String, ByVal ParamArray args() As Object)
            Log.InfoFormat(format, args)
        End Sub

    End Class

End Namespace
