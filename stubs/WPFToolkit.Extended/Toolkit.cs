// Compile-only stand-in for the Xceed WPF toolkit (assembly WPFToolkit.Extended), written from the
// WPF views of the project: they map the namespace Xceed.Wpf.Toolkit (by clr-namespace and by the
// toolkit's xmlns) and use a glyph toggle button. WPF does not run under Mono.
using System.Windows.Markup;
using System.Windows.Controls.Primitives;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]

namespace Xceed.Wpf.Toolkit
{
    /// <summary>A toggle button that shows a glyph; its look comes from the style it is given.</summary>
    public class GlyphToggleButton : ToggleButton
    {
    }
}
