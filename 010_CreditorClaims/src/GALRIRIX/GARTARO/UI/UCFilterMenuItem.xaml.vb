' Exposes its DataContext as a UIActionBase through the private State property.
Namespace GALRIRIX.GARTARO.UI
Public Class UCFilterMenuItem
    Private ReadOnly Property State As UIActionBase
        Get
            Return CType(DataContext, UIActionBase)
        End Get
    End Property
End Class
End Namespace
