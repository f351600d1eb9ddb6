' Stand-in for the Extended WPF Toolkit's XAML namespace: maps http://schemas.xceed.com/wpf/xaml/toolkit to the namespaces the parts' XAML uses through it.
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit.Primitives")>
