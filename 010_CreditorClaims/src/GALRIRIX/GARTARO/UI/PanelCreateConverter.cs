/*
 * Maps a bound value to a WPF visibility: a CreateProcedureItem shows the element, while anything
 * else, including null, collapses it. Converting back always yields null.
 */
using System;
using System.Windows.Data;
using System.Windows;
using System.Globalization;
using GALRIRIX.GARTARO;
using GALRIRIX.GARTARO.Procedures;
using Microsoft.VisualBasic;


namespace GALRIRIX.GARTARO.UI
{
    [ValueConversion(typeof(object), typeof(bool))]
    public class PanelCreateConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // IIf returns the chosen Visibility boxed as an object.
            return Interaction.IIf( ( value is CreateProcedureItem) , Visibility.Visible, Visibility.Collapsed); 
        }

        public object ConvertBack(object value, Type targetType,
        object parameter, CultureInfo culture)
        {
            return null;
        }
    }

}
