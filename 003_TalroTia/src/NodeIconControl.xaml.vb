' Keeps the HalfWidth and HalfHeight dependency properties at half of the control's rendered size.
' Both are recomputed on every SizeChanged event, so bindings can read the half extents directly.
Imports UIControls

Public Class NodeIconControl

    Public Shared HalfWidthProperty As DependencyProperty = _
    System.Windows.DependencyProperty.Register("HalfWidth", GetType(Double), GetType(NodeIconControl), New PropertyMetadata(0.0))
    Public Shared HalfHeightProperty As DependencyProperty = _
    System.Windows.DependencyProperty.Register("HalfHeight", GetType(Double), GetType(NodeIconControl), New PropertyMetadata(0.0))

    Public Property HalfWidth() As Double
        Get
            Return CDbl(MyBase.GetValue(HalfWidthProperty))
        End Get
        Set(ByVal value As Double)
            MyBase.SetValue(HalfWidthProperty, value)
        End Set
    End Property
    Public Property HalfHeight() As Double
        Get
            Return CDbl(MyBase.GetValue(HalfHeightProperty))
        End Get
        Set(ByVal value As Double)
            MyBase.SetValue(HalfHeightProperty, value)
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Uses the rendered sizes, so a 40 by 30 control gives HalfWidth 20 and HalfHeight 15. Both
    ''' values stay 0.0 until the first layout pass.
    ''' </summary>
    Private Sub NodeIconControl_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        HalfHeight = ActualHeight / 2
        HalfWidth = ActualWidth / 2
    End Sub
End Class
