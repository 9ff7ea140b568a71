/*
 * Adds a bindable string property to a text Run and copies each new value into the Run's Text, so
 * a data binding can drive inline text.
 */
using System.Windows;
using System.Windows.Documents;

namespace GALRIRIX.GARTARO.Search
{
    public class BindableRun : Run
    {
        public static readonly DependencyProperty BoundTextProperty = DependencyProperty.Register("BoundText", typeof(string), typeof (BindableRun), new PropertyMetadata(BoundTextChanged));

        public string BoundText
        {
            get
            {
                return (string) GetValue(BoundTextProperty);
            }
            set
            {
                SetValue(BoundTextProperty, value);
            }
        }
        /// <summary>
        /// The callback is registered only for BindableRun, so d is always a Run here. A null new
        /// value is passed to Text unchanged.
        /// </summary>
        private static void BoundTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Run)d).Text = (string)e.NewValue;
        }
    }
}
