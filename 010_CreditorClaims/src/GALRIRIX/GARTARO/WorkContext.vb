Namespace GALRIRIX.GARTARO
''' <summary>
''' The working context of the program as the settings and start screens read it: the
''' registration status GartaroState works out from the licences on this computer.
''' </summary>
Public Class WorkContext

    Public Enum StatusRegistred
        NotRegistred
        PureTrial
        PureTrialExpired
        IsSupported
        IsSupportedExpired
        NotSupported
    End Enum

End Class
End Namespace
