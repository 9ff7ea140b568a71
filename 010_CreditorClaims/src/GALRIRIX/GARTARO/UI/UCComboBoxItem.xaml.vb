' Visual for a single combo-box entry. A mouse-up on it makes its bound ComboBoxItem the current
' item of the state object stored in Tag.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace GALRIRIX.GARTARO.UI
Partial Public Class UCComboBoxItem
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(ByVal _sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
        If TypeOf _sender Is UCComboBoxItem Then
            Dim item = CType(_sender, UCComboBoxItem)
            Dim state As UCComboBoxBaseState = CType(item.Tag, UCComboBoxBaseState)
            Dim dataItem As ComboBoxItem = CType(item.DataContext, ComboBoxItem)
            ' Nothing happens unless both Tag and DataContext hold the expected objects.
            If state IsNot Nothing AndAlso dataItem IsNot Nothing Then
                state.CurrentItem = dataItem
            End If
        End If
    End Sub
    
End Class
End Namespace
