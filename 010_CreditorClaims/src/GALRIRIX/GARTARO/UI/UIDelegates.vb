Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' Decides whether a UIAction is enabled; when set, UIAction.IsEnabled asks it each time.
    ''' </summary>
    Public Delegate Function CheckEnabled() As Boolean

    ''' <summary>
    ''' Raised by UCComboBoxBaseState when its current item changes.
    ''' </summary>
    Public Delegate Sub ChangeCurrentItem()
End Namespace
