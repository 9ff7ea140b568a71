/*
 * Turns bound values into WPF display state. Two converters map a bool to Visibility, one directly
 * and one inverted. Two text elements rebuild their inline content whenever a string property
 * changes. That string is parsed by one shared static routine, which splits it into plain runs,
 * line breaks, and runs styled by a small set of bold, italic and gray-italic tags. The paragraph
 * variant calls the text block's routine, so both render the same markup the same way.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Controls;

namespace GALRIRIX.GARTARO.Search
{
    [ValueConversion(typeof(bool), typeof(Visibility))]
    public class VisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null source hides the element instead of failing on the cast; a non-bool value
            // would throw at the unboxing cast.
            if (null == value) return Visibility.Collapsed;
            else return (bool)value ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Only Visible maps back to true; Hidden and Collapsed both give false.
            if (null == value) return false;
            else return (Visibility)value == Visibility.Visible;
        }
    }

    [ValueConversion(typeof(bool), typeof(Visibility))]
    public class InverseVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null still yields Collapsed here, not the inverse, so a missing value hides the
            // element under both converters.
            if (null == value) return Visibility.Collapsed;
            else return (bool)value ? Visibility.Collapsed : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Hidden and Collapsed both map back to true, the inverse of the direct converter;
            // null gives false.
            if (null == value) return false;
            else return (Visibility)value != Visibility.Visible;
        }
    }

    public class HtmlTextBlock : TextBlock
    {
        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        /// <summary>
        /// Registered with a change callback, so every new Html value, whether set from code or a
        /// binding, rebuilds the inlines.
        /// </summary>
        public static readonly DependencyProperty HtmlProperty =
            DependencyProperty.Register(
                "Html",
                typeof(string),
                typeof(HtmlTextBlock),
                new PropertyMetadata(new PropertyChangedCallback(HtmlChanged))
            );

        private static void HtmlChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            CreateRunsFromHtml((o as HtmlTextBlock).Inlines, o, e);
        }

        internal static void CreateRunsFromHtml(InlineCollection inlines, DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            // Clearing first makes each change a full replacement rather than an append to the
            // previous runs; a null value therefore leaves the element empty.
            inlines.Clear();

            string text = (string)e.NewValue;
            if (null == text) return;

            string regex = string.Format("(<(?<sim1>B|I|IGRAY)>(?'text'.*?)</(?<sim2>B|I|IGRAY)>)|({0})", Environment.NewLine);
            System.Text.RegularExpressions.MatchCollection matches = System.Text.RegularExpressions.Regex.Matches(text, regex);

            if (matches.Count > 0)
            {
                int index = 0;

                foreach (System.Text.RegularExpressions.Match match in matches)
                {
                    // A pair whose opening and closing names differ, such as <B>x</I>, is skipped
                    // without moving index, so its characters end up in the plain run before the
                    // next accepted match.
                    if (match.Groups["sim1"].Value != match.Groups["sim2"].Value && match.Value != Environment.NewLine)
                        continue;

                    // Text between the previous accepted match and this one. Example: for
                    // "a<B>b</B>c" this yields Run "a", then a bold Run "b", and after the loop a
                    // plain Run "c".
                    string left = text.Substring(index, match.Index - index);
                    if (left.Length > 0)
                    {
                        inlines.Add(new Run() { Text = left });
                    }

                    if (match.Value == Environment.NewLine)
                    {
                        inlines.Add(new LineBreak());
                    }
                    else
                    {
                        string middle = match.Groups["text"].Value;
                        string sim = match.Groups["sim1"].Value;

                        if (middle.Length > 0)
                        {
                            switch (sim)
                            {
                                case "B":
                                    inlines.Add(new Run() { Text = middle, FontWeight = FontWeights.Bold });
                                    break;
                                case "I":
                                    inlines.Add(new Run() { Text = middle, FontStyle = FontStyles.Italic });
                                    break;
                                case "IGRAY":
                                    inlines.Add(new Run() { Text = middle, FontStyle = FontStyles.Italic, Foreground = Brushes.Gray });
                                    break;
                                default:
                                    inlines.Add(new Run() { Text = middle });
                                    break;
                            }
                        }
                    }

                    index = match.Index + match.Length;
                }

                // Whatever follows the last accepted match becomes a final plain run, added even
                // when it is empty.
                string right = text.Substring(index);
                inlines.Add(new Run() { Text = right });
            }
            else
            {
                string right = text;
                inlines.Add(new Run() { Text = right });
            }

        }
    }

    public class HtmlParagraph : Paragraph
    {
        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        public static readonly DependencyProperty HtmlProperty =
            DependencyProperty.Register(
                "Html",
                typeof(string),
                typeof(HtmlParagraph),
                new PropertyMetadata(new PropertyChangedCallback(HtmlChanged))
            );

        private static void HtmlChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            HtmlTextBlock.CreateRunsFromHtml((o as HtmlParagraph).Inlines, o, e);
        }
    }
}
