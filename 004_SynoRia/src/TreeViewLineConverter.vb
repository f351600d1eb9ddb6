' Binding converter that returns True when a TreeViewItem is the last container in its parent
' ItemsControl; ConvertBack always returns False.
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class TreeViewLineConverter
    Implements System.Windows.Data.IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Requires a TreeViewItem hosted in an ItemsControl, because any other value makes
        ' DirectCast throw.
        Dim item As TreeViewItem = DirectCast(value, TreeViewItem)
        Dim ic As ItemsControl = ItemsControl.ItemsControlFromItemContainer(item)
        Return ic.ItemContainerGenerator.IndexFromContainer(item) = ic.Items.Count - 1
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return False
    End Function

End Class
