Imports System.Windows

Namespace GALRIRIX.GARTARO.UI
''' <summary>The template of a section in the section lists: the "section" template of the list's resources for each GARTAROSection.</summary>
Public Class DataTemplateSelector
    Inherits System.Windows.Controls.DataTemplateSelector

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        Dim element = TryCast(container, FrameworkElement)
        If TypeOf item Is GARTAROSection AndAlso element IsNot Nothing Then Return TryCast(element.TryFindResource("section"), DataTemplate)
        Return MyBase.SelectTemplate(item, container)
    End Function
End Class
End Namespace
