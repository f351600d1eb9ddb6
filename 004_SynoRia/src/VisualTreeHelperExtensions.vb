' Extension methods that search the visual tree. FindAncestor walks upwards for the nearest T, and
' FindDescendant walks downwards for the first T; both return Nothing when no match is found.
Imports System.Windows
Imports System.Windows.Media

Public Module VisualTreeHelperExtensions

    'Straight from MSDN
    <Runtime.CompilerServices.Extension()>
    Public Function FindAncestor(Of T As Class)(ByVal dependencyObject As DependencyObject) As T
        Dim target As DependencyObject = dependencyObject

        Do
            ' The starting object itself is never tested. When a visual parent is not T but its
            ' logical parent is, the loop jumps to that logical parent.
            target = VisualTreeHelper.GetParent(target)
            If Not IsNothing(target) AndAlso Not TypeOf target Is T AndAlso
                Not IsNothing(LogicalTreeHelper.GetParent(target)) AndAlso TypeOf LogicalTreeHelper.GetParent(target) Is T Then
                target = LogicalTreeHelper.GetParent(target)
            End If
        Loop While target IsNot Nothing AndAlso Not TypeOf target Is T

        Return TryCast(target, T)
    End Function

    'From MSDN
    <Runtime.CompilerServices.Extension()>
    Public Function FindDescendant(Of T As DependencyObject)(ByVal obj As DependencyObject) As T
        ' The object passed in counts as a match, unlike in FindAncestor.
        If TypeOf obj Is T Then
            Return TryCast(obj, T)
        End If

        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(obj)
        If childrenCount < 1 Then
            Return Nothing
        End If

        ' Direct children are checked before any recursion, so a T one level down wins over a
        ' deeper T under an earlier child.
        For i As Integer = 0 To childrenCount - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(obj, i)
            If TypeOf child Is T Then
                Return TryCast(child, T)
            End If
        Next

        For i As Integer = 0 To childrenCount - 1
            Dim child As DependencyObject = FindDescendant(Of T)(VisualTreeHelper.GetChild(obj, i))
            If child IsNot Nothing AndAlso TypeOf child Is T Then
                Return TryCast(child, T)
            End If
        Next

        Return Nothing
    End Function
End Module
