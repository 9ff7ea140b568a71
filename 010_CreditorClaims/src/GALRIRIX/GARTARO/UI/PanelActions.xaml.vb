Namespace GALRIRIX.GARTARO.UI
Partial Public Class PanelActions

    ''' <summary>
    ''' The item list binds to Actions on whatever DataContext the host supplies; none is set here.
    ''' </summary>
    Public Sub New()
        ' Этот вызов является обязательным.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

End Class
End Namespace
