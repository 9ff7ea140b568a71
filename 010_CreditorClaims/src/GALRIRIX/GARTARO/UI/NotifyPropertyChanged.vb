' Base for the UI view models: OnPropertyChanged raises PropertyChanged with this object as
' sender, and subclasses pass the exact property name that bindings listen for.
Imports System.ComponentModel

Namespace GALRIRIX.GARTARO.UI
    Public Class NotifyPropertyChanged
        Implements INotifyPropertyChanged

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
