' Stand-in for the Extended WPF Toolkit's CheckListBox with its Selector and SelectorItem: a scrolling list whose items are check boxes, kept in step with the SelectedItemsOverride list.
Imports System.Collections.Specialized

Namespace Xceed.Wpf.Toolkit.Primitives

    Public Class Selector
        Inherits ItemsControl

        Public Shared ReadOnly SelectedItemsOverrideProperty As DependencyProperty = DependencyProperty.Register("SelectedItemsOverride", GetType(IList), GetType(Selector),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, Selector).OnSelectedItemsOverrideChanged(e.OldValue, e.NewValue)))

        Public Sub New()
            Dim scroller As New FrameworkElementFactory(GetType(ScrollViewer))
            scroller.AppendChild(New FrameworkElementFactory(GetType(ItemsPresenter)))
            Template = New ControlTemplate(GetType(Selector)) With {.VisualTree = scroller}
        End Sub

        Public Property SelectedItemsOverride As IList
            Get
                Return GetValue(SelectedItemsOverrideProperty)
            End Get
            Set(value As IList)
                SetValue(SelectedItemsOverrideProperty, value)
            End Set
        End Property

        Friend Sub Mark(container As SelectorItem, isChecked As Boolean)
            Dim item = ItemContainerGenerator.ItemFromContainer(container)
            Dim list = SelectedItemsOverride
            ' When no SelectedItemsOverride list is set, this stub records a check nowhere. The
            ' toolkit's Selector keeps the check in its own SelectedItems list and raises
            ' ItemSelectionChanged, which this stub lacks.
            If list Is Nothing OrElse list.Contains(item) = isChecked Then Return
            If isChecked Then list.Add(item) Else list.Remove(item)
        End Sub

        Private Sub OnSelectedItemsOverrideChanged(oldList As Object, newList As Object)
            If TypeOf oldList Is INotifyCollectionChanged Then RemoveHandler CType(oldList, INotifyCollectionChanged).CollectionChanged, AddressOf SyncChecks
            If TypeOf newList Is INotifyCollectionChanged Then AddHandler CType(newList, INotifyCollectionChanged).CollectionChanged, AddressOf SyncChecks
            SyncChecks(Nothing, Nothing)
        End Sub

        Private Sub SyncChecks(sender As Object, e As NotifyCollectionChangedEventArgs)
            For Each item In Items
                Dim box = TryCast(ItemContainerGenerator.ContainerFromItem(item), SelectorItem)
                If box IsNot Nothing Then box.IsChecked = IsMarked(item)
            Next
        End Sub

        Private Function IsMarked(item As Object) As Boolean
            Return SelectedItemsOverride IsNot Nothing AndAlso SelectedItemsOverride.Contains(item)
        End Function

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New SelectorItem
        End Function

        Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
            Return TypeOf item Is SelectorItem
        End Function

        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            CType(element, SelectorItem).IsChecked = IsMarked(item)
        End Sub

    End Class

    ''' <summary>
    ''' In this stub each item container is itself a CheckBox, and IsChecked plays the part of
    ''' selection. In the toolkit, SelectorItem is a ContentControl with an IsSelected property.
    ''' </summary>
    Public Class SelectorItem
        Inherits CheckBox

        Protected Overrides Sub OnChecked(e As RoutedEventArgs)
            MyBase.OnChecked(e)
            TryCast(ItemsControl.ItemsControlFromItemContainer(Me), Selector)?.Mark(Me, True)
        End Sub

        Protected Overrides Sub OnUnchecked(e As RoutedEventArgs)
            MyBase.OnUnchecked(e)
            TryCast(ItemsControl.ItemsControlFromItemContainer(Me), Selector)?.Mark(Me, False)
        End Sub

    End Class

End Namespace

Namespace Xceed.Wpf.Toolkit

    Public Class CheckListBox
        Inherits Primitives.Selector
    End Class

End Namespace
