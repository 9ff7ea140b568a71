Namespace GALRIRIX.GARTARO.Domain.Deals
''' <summary>
''' The ground the deals page picks for contesting a deal (sent from the page as a number): each
''' has its own claim template; any other value takes the plain one.
''' </summary>
Public Enum PreferenceType
    UnequalCounter = 1
    PreferenceP2 = 2
    PreferenceP3 = 3
End Enum
End Namespace
