' Action item view whose State reads DataContext as a UIActionBase; any other type throws
' InvalidCastException.
Imports System.Windows
Imports System.Windows.Controls
Imports GALRIRIX.GARTARO.UIBase

Namespace GALRIRIX.GARTARO.UI
Public Class UCActionItemSimple
    Private ReadOnly Property State As UIActionBase
        Get
            Return DirectCast(Me.DataContext, UIActionBase)
        End Get
    End Property
End Class
End Namespace
