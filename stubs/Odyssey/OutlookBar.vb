' Stand-in for Odyssey.Controls.OutlookBar and OutlookSection: a stack of sections with header and content, one open at a time.
Namespace Odyssey.Controls

    Public Class OutlookBar
        Inherits ItemsControl

        Public Sub New()
            [AddHandler](Expander.ExpandedEvent, New RoutedEventHandler(AddressOf Section_Expanded))
        End Sub

        Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
            Return TypeOf item Is OutlookSection
        End Function

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New OutlookSection
        End Function

        Private Sub Section_Expanded(sender As Object, e As RoutedEventArgs)
            If ItemContainerGenerator.IndexFromContainer(e.OriginalSource) < 0 Then Return
            For i = 0 To Items.Count - 1
                Dim section = TryCast(ItemContainerGenerator.ContainerFromIndex(i), OutlookSection)
                If section IsNot Nothing AndAlso section IsNot e.OriginalSource Then section.IsExpanded = False
            Next
        End Sub
    End Class

    Public Class OutlookSection
        Inherits Expander
    End Class

End Namespace
