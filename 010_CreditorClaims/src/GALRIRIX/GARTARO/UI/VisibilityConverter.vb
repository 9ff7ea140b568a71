' Three WPF value converters for XAML bindings: two map a Boolean to Visibility in opposite
' directions, and the third reports whether a value is null or has an empty string form. In both
' Visibility converters a null source yields Collapsed, so a missing value hides the element in
' either direction, and converting back treats null as False.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Namespace GALRIRIX.GARTARO.UI
<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class VisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If
        ' CBool accepts any value Visual Basic can convert, so the string "True" also shows the
        ' element.
        Return If((CBool(value)), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Only Visible maps back to True; Hidden and Collapsed both give False.
        Return If((Nothing Is value), False, ((CType(value, Visibility)) = Visibility.Visible))
    End Function
End Class


<ValueConversion(GetType(Boolean), GetType(Visibility))>
Public Class InverseVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Visibility.Collapsed
        End If
        Return If((CBool(value)), Visibility.Collapsed, Visibility.Visible)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Hidden and Collapsed both give True here, and Visible gives False.
        Return If((Nothing Is value), False, ((CType(value, Visibility)) <> Visibility.Visible))
    End Function
End Class


Public Class StringIsNullConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return True
        End If
        ' Non-string values are judged by their ToString text, so 0 gives False while "" gives
        ' True.
        Return (String.IsNullOrEmpty(value.ToString()))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Returning UnsetValue leaves the source untouched, so the binding works one way only.
        Return DependencyProperty.UnsetValue
    End Function

End Class
End Namespace
