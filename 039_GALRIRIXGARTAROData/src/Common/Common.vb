Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The edition the program runs as. The start sets the flag of its edition (StartupModule:
    ''' g_IsPro); the enterprise edition (a managing company: several managers, users with access
    ''' levels and record authors) turns on the checks that ask g_IsEnterprise.
    ''' </summary>
    Public Module Common

        Public g_IsEnterprise As Boolean = False
        Public g_IsPro As Boolean = False
        Public g_IsProPlus As Boolean = False
        Public g_IsLite As Boolean = False

    End Module

End Namespace
