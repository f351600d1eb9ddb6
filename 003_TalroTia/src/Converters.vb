' WPF binding helpers: converters that fold booleans into one boolean or a Visibility, a template
' selector that tells node items from arc items, a converter that flags the last item at a tree
' level, and extension functions that search the visual tree. Each visibility converter applies
' the same two switches in order: the combined boolean is first negated when IsReversed is set,
' then a false result becomes Hidden when UseHidden is set and Collapsed otherwise. These switches
' are the only state the converters keep.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Folds a whole Boolean array into its logical And, for one-way bindings to a single Boolean
''' target.
''' </summary>
Public Class BooleanArrayConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Both checks run before any element is read, so a wrong target type or a value that is
        ' not an array fails at once with InvalidOperationException.
        If targetType IsNot GetType(Boolean) AndAlso targetType IsNot GetType(Boolean?) Then Throw New InvalidOperationException("The target must be a boolean or boolean?")
        If Not TypeOf value Is Boolean() AndAlso Not TypeOf value Is Boolean?() Then Throw New InvalidOperationException("The value must be a boolean or boolean? array")

        Dim result As Boolean = True

        ' In a Boolean?() array, an element with no value boxes to Nothing, which is not Boolean,
        ' so it throws here rather than being read as False.
        For Each item In DirectCast(value, System.Collections.IEnumerable)
            If TypeOf item IsNot Boolean Then Throw New InvalidOperationException("Provided values must be boolean or boolean?")
        Next

        result = True

        ' The And starts from True, so an empty array gives True, and {True, False, True} gives
        ' False.
        For Each item In DirectCast(value, System.Collections.IEnumerable)
            Dim current As Boolean = CBool(item)
            result = result And current
        Next

        Return result
    End Function

    ''' <summary>
    ''' Always throws, so bindings that use this converter must stay one-way.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

''' <summary>
''' Reads the input through System.Convert.ToBoolean with the invariant culture, so strings such as
''' "True" or "false" parse, nonzero numbers give True and Nothing gives False; IsReversed then
''' negates the result.
''' </summary>
Public NotInheritable Class ReversableBooleanConverter
    Implements IValueConverter

    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(ByVal value As Boolean)
            m_IsReversed = value
        End Set
    End Property
    Private m_IsReversed As Boolean

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim theValue As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        If Me.IsReversed Then
            theValue = (Not theValue)
        End If

        Return theValue
    End Function
    ''' <summary>
    ''' Applies the same negation as Convert, so a value sent through Convert and then ConvertBack
    ''' comes back unchanged, which lets two-way bindings work.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim theValue As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        If Me.IsReversed Then
            theValue = (Not theValue)
        End If

        Return theValue
    End Function

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Lets the reversal be chosen at construction instead of through the property.
    ''' </summary>
    Public Sub New(ByVal DoReverse As Boolean)
        Me.IsReversed = DoReverse
    End Sub
End Class


''' <summary>
''' Maps one boolean to Visibility. For example, with IsReversed set and UseHidden clear, an input
''' of True becomes Collapsed.
''' </summary>
Public NotInheritable Class BooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim theValue As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        If Me.IsReversed Then
            theValue = (Not theValue)
        End If

        If theValue Then
            Return Visibility.Visible
        Else
            ' Hidden keeps the element's layout space, while Collapsed gives it up, so UseHidden
            ' decides whether the surrounding content shifts.
            Return If(Me.UseHidden, Visibility.Hidden, Visibility.Collapsed)
        End If
    End Function
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(ByVal value As Boolean)
            m_IsReversed = value
        End Set
    End Property
    Private m_IsReversed As Boolean


    Public Property UseHidden() As Boolean
        Get
            Return m_UseHidden
        End Get
        Set(ByVal value As Boolean)
            m_UseHidden = value
        End Set
    End Property
    Private m_UseHidden As Boolean

End Class

''' <summary>
''' Multi-binding converter that shows the element only when all inputs are True, using the same
''' IsReversed and UseHidden switches.
''' </summary>
Public NotInheritable Class CombinedBooleanToVisibilityConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Any input that is not a Boolean, such as Nothing or the placeholder from an unresolved
        ' binding, returns Visible at once, and reversal is not applied on this path.
        For Each value In values
            If Not TypeOf value Is Boolean Then
                Return Visibility.Visible
            End If
        Next

        Dim result As Boolean = True
        ' Ands all inputs, so with no inputs the result is True. For example, {True, False} gives
        ' False; with IsReversed set that becomes True, so Visible.
        For Each value In values
            Dim current = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            result = result And current
        Next

        If Me.IsReversed Then
            result = (Not result)
        End If

        If result Then
            Return Visibility.Visible
        Else
            Return If(Me.UseHidden, Visibility.Hidden, Visibility.Collapsed)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(ByVal value As Boolean)
            m_IsReversed = value
        End Set
    End Property
    Private m_IsReversed As Boolean

    Public Property UseHidden() As Boolean
        Get
            Return m_UseHidden
        End Get
        Set(ByVal value As Boolean)
            m_UseHidden = value
        End Set
    End Property
    Private m_UseHidden As Boolean
End Class

''' <summary>
''' Shows the element when at least one input is True. Unlike the combined converter, a non-Boolean
''' input throws instead of defaulting to Visible.
''' </summary>
Public NotInheritable Class AnyTrueBooleanToVisibilityVisibleConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        For Each value In values
            If Not TypeOf value Is Boolean Then
                Throw New InvalidOperationException("Provided values must be boolean")
            End If
        Next

        Dim result As Boolean = False
        ' Stops at the first True, since the result cannot change after it. An empty input list
        ' leaves False, which gives Hidden or Collapsed unless IsReversed is set.
        For Each value In values
            Dim current = CBool(value)

            If current Then
                result = True
                Exit For
            End If
        Next

        If Me.IsReversed Then
            result = (Not result)
        End If

        If result Then
            Return Visibility.Visible
        Else
            Return If(Me.UseHidden, Visibility.Hidden, Visibility.Collapsed)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(ByVal value As Boolean)
            m_IsReversed = value
        End Set
    End Property
    Private m_IsReversed As Boolean

    Public Property UseHidden() As Boolean
        Get
            Return m_UseHidden
        End Get
        Set(ByVal value As Boolean)
            m_UseHidden = value
        End Set
    End Property
    Private m_UseHidden As Boolean
End Class


''' <summary>
''' Chooses the template by runtime type: EllipseControl items get NodeTemplate, and every other
''' item, Nothing included, gets ArcTemplate.
''' </summary>
Public Class NodeArcTemplateSelector
    Inherits DataTemplateSelector

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        If TypeOf item Is EllipseControl Then
            Return NodeTemplate
        End If

        Return ArcTemplate
    End Function

    Public Property NodeTemplate() As DataTemplate
        Get
            Return m_NodeTemplate
        End Get
        Set(value As DataTemplate)
            m_NodeTemplate = value
        End Set
    End Property
    Private m_NodeTemplate As DataTemplate

    Public Property ArcTemplate() As DataTemplate
        Get
            Return m_ArcTemplate
        End Get
        Set(value As DataTemplate)
            m_ArcTemplate = value
        End Set
    End Property
    Private m_ArcTemplate As DataTemplate
End Class

''' <summary>
''' Returns True when the bound TreeViewItem is the last container of the ItemsControl that owns it,
''' found by comparing its generator index with Items.Count - 1. A value that is not a TreeViewItem
''' makes DirectCast throw.
''' </summary>
Public Class TreeViewLineConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim item As TreeViewItem = DirectCast(value, TreeViewItem)
        Dim itemsControl As ItemsControl = ItemsControl.ItemsControlFromItemContainer(item)
        Return itemsControl.ItemContainerGenerator.IndexFromContainer(item) = itemsControl.Items.Count - 1
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return False
    End Function
End Class

Public Module VisualTreeHelperExtensions
    ''' <summary>
    ''' Starts at the parent of the given object, so the object itself is never returned, and yields
    ''' the first ancestor of type T, or Nothing when the chain ends. At each step, if the visual
    ''' parent is not a T but its logical Parent, read through late binding, is a T, the walk jumps
    ''' to that logical parent.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function FindAncestor(Of T As Class)(ByVal dependencyObject As DependencyObject) As T
        Dim current As DependencyObject = dependencyObject

        Do
            current = VisualTreeHelper.GetParent(current)

            If Not IsNothing(current) AndAlso Not TypeOf current Is T AndAlso Not IsNothing(CObj(current).Parent) AndAlso TypeOf CObj(current).Parent Is T Then
                current = CObj(current).Parent
            End If
        Loop While current IsNot Nothing AndAlso Not TypeOf current Is T

        Return TryCast(current, T)
    End Function

    ''' <summary>
    ''' Returns obj itself when it is a T. Otherwise it checks every direct child before recursing
    ''' into each child in order, so a match one level down wins over a deeper match under an
    ''' earlier child. A leaf with no match gives Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function FindDescendant(Of T As DependencyObject)(ByVal obj As DependencyObject) As T
        If TypeOf obj Is T Then
            Return TryCast(obj, T)
        End If

        Dim childCount As Integer = VisualTreeHelper.GetChildrenCount(obj)
        If childCount < 1 Then
            Return Nothing
        End If

        For i As Integer = 0 To childCount - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(obj, i)
            If TypeOf child Is T Then
                Return TryCast(child, T)
            End If
        Next

        For i As Integer = 0 To childCount - 1
            Dim descendant As DependencyObject = FindDescendant(Of T)(VisualTreeHelper.GetChild(obj, i))
            If descendant IsNot Nothing AndAlso TypeOf descendant Is T Then
                Return TryCast(descendant, T)
            End If
        Next

        Return Nothing
    End Function
End Module
