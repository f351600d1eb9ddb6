' The tree-walking helpers of VisualTreeHelperExtensions in the call form the controls use: element.FindAncestor(Of T)().
Imports System.Runtime.CompilerServices

Public Module ExtensionMethods
    <Extension()>
    Public Function FindAncestor(Of T As Class)(ByVal dependencyObject As DependencyObject) As T
        Return VisualTreeHelperExtensions.FindAncestor(Of T)(dependencyObject)
    End Function

    <Extension()>
    Public Function FindDescendant(Of T As DependencyObject)(ByVal obj As DependencyObject) As T
        Return VisualTreeHelperExtensions.FindDescendant(Of T)(obj)
    End Function
End Module
