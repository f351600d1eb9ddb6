''' <summary>
''' Exposes a single NavPaneContent dependency property that holds any object and defaults to
''' Nothing, so markup can set or bind the pane's content.
''' </summary>
Public Class NavPane


    Public Shared NavPaneContentProperty As DependencyProperty = DependencyProperty.Register("NavPaneContent", GetType(Object), GetType(NavPane), New UIPropertyMetadata(Nothing))

    Public Property NavPaneContent() As Object
        Get
            Return MyBase.GetValue(NavPaneContentProperty)
        End Get
        Set(ByVal value As Object)
            MyBase.SetValue(NavPaneContentProperty, value)
        End Set
    End Property

End Class
