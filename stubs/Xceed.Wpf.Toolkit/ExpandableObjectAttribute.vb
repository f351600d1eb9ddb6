' Stand-in for the Extended WPF Toolkit's ExpandableObject attribute: marks a property whose object a property grid shows as expandable.
Namespace Xceed.Wpf.Toolkit.PropertyGrid.Attributes

    <AttributeUsage(AttributeTargets.Property)>
    Public Class ExpandableObjectAttribute
        Inherits Attribute
    End Class

End Namespace
