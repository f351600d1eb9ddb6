' Stand-in for the Extended WPF Toolkit's IntegerUpDown and its UpDownBase: a text box with up and down buttons that edits a nullable Value, kept at or above Minimum, and raises ValueChanged.
Namespace Xceed.Wpf.Toolkit.Primitives

    Public MustInherit Class UpDownBase(Of T)
        Inherits Control

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(T), GetType(UpDownBase(Of T)),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                          Sub(d, e) CType(d, UpDownBase(Of T)).OnValueChanged(e.OldValue, e.NewValue),
                                          Function(d, v) CType(d, UpDownBase(Of T)).CoerceNumber(CType(v, T))))

        Public Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)

        Private ReadOnly _root As New DockPanel
        Private ReadOnly _text As New TextBox With {.VerticalContentAlignment = VerticalAlignment.Center}

        Public Sub New()
            Template = Nothing
            Dim buttons As New UniformGrid With {.Rows = 2}
            Dim up As New RepeatButton With {.Content = "▲", .FontSize = 7, .Focusable = False}
            Dim down As New RepeatButton With {.Content = "▼", .FontSize = 7, .Focusable = False}
            AddHandler up.Click, Sub() Value = Spin(ParseText(_text.Text), True)
            AddHandler down.Click, Sub() Value = Spin(ParseText(_text.Text), False)
            buttons.Children.Add(up)
            buttons.Children.Add(down)
            DockPanel.SetDock(buttons, Dock.Right)
            _root.Children.Add(buttons)
            _root.Children.Add(_text)
            AddHandler _text.LostFocus, Sub() CommitText()
            AddHandler _text.KeyDown, Sub(s, e) If e.Key = Key.Enter Then CommitText()
            AddVisualChild(_root)
        End Sub

        Public Property Value As T
            Get
                Return GetValue(ValueProperty)
            End Get
            Set(value As T)
                SetValue(ValueProperty, value)
            End Set
        End Property

        Protected Overridable Function CoerceNumber(value As T) As T
            Return value
        End Function

        Protected MustOverride Function Spin(value As T, up As Boolean) As T

        Protected MustOverride Function ParseText(text As String) As T

        Private Sub CommitText()
            Value = ParseText(_text.Text)
            _text.Text = If(Value Is Nothing, "", Value.ToString())
        End Sub

        Private Sub OnValueChanged(oldValue As Object, newValue As Object)
            _text.Text = If(newValue Is Nothing, "", newValue.ToString())
            RaiseEvent ValueChanged(Me, New RoutedPropertyChangedEventArgs(Of Object)(oldValue, newValue))
        End Sub

        Protected Overrides Sub OnGotKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnGotKeyboardFocus(e)
            If e.NewFocus Is Me Then _text.Focus()
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            Return _root
        End Function

    End Class

End Namespace

Namespace Xceed.Wpf.Toolkit

    Public Class IntegerUpDown
        Inherits Primitives.UpDownBase(Of Integer?)

        Private _minimum As Integer = Integer.MinValue

        Public Property Minimum As Integer
            Get
                Return _minimum
            End Get
            Set(value As Integer)
                _minimum = value
                CoerceValue(ValueProperty)
            End Set
        End Property

        Protected Overrides Function CoerceNumber(value As Integer?) As Integer?
            If value.HasValue AndAlso value.Value < _minimum Then Return _minimum
            Return value
        End Function

        ''' <summary>
        ''' Steps by exactly one with no upper bound; the toolkit's IntegerUpDown steps by its
        ''' Increment property and also clamps to Maximum, neither of which this stub has.
        ''' </summary>
        Protected Overrides Function Spin(value As Integer?, up As Boolean) As Integer?
            Return If(value, 0) + If(up, 1, -1)
        End Function

        Protected Overrides Function ParseText(text As String) As Integer?
            Dim number As Integer
            If Integer.TryParse(text, number) Then Return number
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Return Value
        End Function

    End Class

End Namespace
