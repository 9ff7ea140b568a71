' Manages the placeholder text of the procedure search box: txtDefault is hidden while the box has
' focus or holds text, and shown again when focus leaves an empty box. Clicking the surrounding
' border while the placeholder is visible hides it and moves focus to the box.
Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' Логика взаимодействия для UCProcMenuSearch.xaml
    ''' </summary>
    Partial Public Class UCProcMenuSearch
        Public Sub New()
            ' Этот вызов является обязательным для конструктора.
            InitializeComponent()
        End Sub

        Private Sub txtSearch_GotFocus(sender As Object, e As Windows.RoutedEventArgs)
            UpdateVisibleDefaultSearch(False)
        End Sub

        Private Sub txtSearch_LostFocus(sender As Object, e As Windows.RoutedEventArgs)
            UpdateVisibleDefaultSearch(True)
        End Sub

        Private Sub Border_MouseDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
            If txtDefault.Visibility = Windows.Visibility.Visible Then
                UpdateVisibleDefaultSearch(False)
                txtSearch.Focus()
            End If
        End Sub


        Private Sub UpdateVisibleDefaultSearch(setVisibleText As Boolean)
            ' The check guards against calls made before the named XAML elements exist.
            If txtDefault IsNot Nothing Then
                If setVisibleText AndAlso txtSearch.Text = String.Empty Then
                    txtDefault.Visibility = Windows.Visibility.Visible
                Else
                    txtDefault.Visibility = Windows.Visibility.Hidden
                End If

            End If
        End Sub

    End Class
End Namespace
