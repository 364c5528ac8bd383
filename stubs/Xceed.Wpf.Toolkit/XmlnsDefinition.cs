// Stand-in for the Xceed WPF toolkit (not served by any registry here): maps the
// toolkit's XAML namespace, used by 025's ToleranzWindow.xaml, onto this assembly.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]
