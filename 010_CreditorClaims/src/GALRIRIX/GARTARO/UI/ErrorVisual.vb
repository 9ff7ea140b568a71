' Attached properties that mark any WPF element as in error. Setting HasError, Message or
' ErrorColor on an element runs the same OnChanged, which recomputes the element's tooltip from
' all three values together and, for controls, its foreground as well. OnChanged is raised only by
' a change, so elements that never set one of these properties are left untouched.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace GALRIRIX.GARTARO.UI
    ''' <summary>
    ''' Marks an element that shows an error: while it has an error (HasError, or a non-empty Message) the
    ''' message is its tooltip and its text takes the error colour.
    ''' </summary>
    Public NotInheritable Class ErrorVisual
        ''' <summary>
        ''' All three register OnChanged, so the order in which XAML sets them does not matter: the
        ''' last change sees the final values.
        ''' </summary>
        Public Shared ReadOnly HasErrorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("HasError", GetType(Boolean), GetType(ErrorVisual), New PropertyMetadata(False, AddressOf OnChanged))
        Public Shared ReadOnly MessageProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Message", GetType(String), GetType(ErrorVisual), New PropertyMetadata(Nothing, AddressOf OnChanged))
        Public Shared ReadOnly ErrorColorProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ErrorColor", GetType(Brush), GetType(ErrorVisual), New PropertyMetadata(Brushes.Red, AddressOf OnChanged))

        Public Shared Function GetHasError(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(HasErrorProperty))
        End Function
        Public Shared Sub SetHasError(element As DependencyObject, value As Boolean)
            element.SetValue(HasErrorProperty, value)
        End Sub
        Public Shared Function GetMessage(element As DependencyObject) As String
            Return CStr(element.GetValue(MessageProperty))
        End Function
        Public Shared Sub SetMessage(element As DependencyObject, value As String)
            element.SetValue(MessageProperty, value)
        End Sub
        Public Shared Function GetErrorColor(element As DependencyObject) As Brush
            Return CType(element.GetValue(ErrorColorProperty), Brush)
        End Function
        Public Shared Sub SetErrorColor(element As DependencyObject, value As Brush)
            element.SetValue(ErrorColorProperty, value)
        End Sub

        Private Shared Sub OnChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim element = TryCast(d, FrameworkElement)
            If element Is Nothing Then Return
            Dim message As String = GetMessage(d)
            ' Either condition makes the element failed: HasError True with an empty Message
            ' colours the text but gives no tooltip.
            Dim failed As Boolean = GetHasError(d) OrElse Not String.IsNullOrEmpty(message)
            ' Setting the tooltip to Nothing when not failed removes an earlier error message.
            element.ToolTip = If(failed AndAlso Not String.IsNullOrEmpty(message), message, Nothing)
            Dim control = TryCast(d, Control)
            ' Elements that are not Controls, such as a TextBlock, only get the tooltip.
            If control Is Nothing Then Return
            If failed Then
                control.Foreground = GetErrorColor(d)
            Else
                ' ClearValue drops the local value so the style or inherited foreground comes
                ' back, instead of pinning a normal colour.
                control.ClearValue(Control.ForegroundProperty)
            End If
        End Sub
    End Class
End Namespace
