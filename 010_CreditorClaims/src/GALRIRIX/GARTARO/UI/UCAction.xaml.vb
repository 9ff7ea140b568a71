' All behaviour comes from UCActionBase; this class only pairs it with its XAML.
Namespace GALRIRIX.GARTARO.UI
Public Class UCAction
    Inherits UCActionBase
End Class
End Namespace
