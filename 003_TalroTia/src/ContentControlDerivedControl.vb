' A ContentControl subclass that exposes three dependency properties for templates to bind.
' HasDropShadow is shared from ToolTipService through AddOwner, and its coercion ties it to the
' system drop-shadow setting. ImageSource and Text are plain registered properties. Each CLR
' property is a thin GetValue/SetValue wrapper, so bindings, styles and coercion all go through
' the property system.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Public Class ContentControlDerivedControl
    Inherits ContentControl


    'toolTipService 记录了工具提示是否有阴影需要设置。默认情况下，框架使用系统关闭效果设置，该设置在运行时可能会引发运行时。
    '当依赖项属性使用默认属性值和修改它的子系统时，通常用于所谓的“阴影属性”模式。


    '由于是阴影属性而不是直接DependencyProperty，它不能直接作为此属性的DependencyPropertyKey公开。
    '而是使用CoerceValueCallback来强制更改任何GetValue调用，以返回ToolTipService的任何真正的HasDropShadow值。


    '我们调用AddOwner和CoerceValueCallback来将我们自己附加到它。
    Public Shared ReadOnly HasDropShadowProperty As DependencyProperty =
      ToolTipService.HasDropShadowProperty.AddOwner(
          GetType(ContentControlDerivedControl),
          New FrameworkPropertyMetadata(Nothing,
              New CoerceValueCallback(AddressOf CoerceHasDropShadow)))

    'The cerce method simply returns false if the system property drop shadow is off
    Private Shared Function CoerceHasDropShadow(d As DependencyObject, value As Object) As Object

        Dim c As ContentControlDerivedControl = d

        ' We could access any other variables here prior to returning. Using basevalue
        ' to avoid editorbrowsable advanced member.

        If Not SystemParameters.DropShadow Then
            ' With system drop shadows off, any value is forced to False; setting True then reads
            ' back False.
            Return False
        Else
            ' With drop shadows on, the requested value passes through unchanged.
            Return value
        End If
    End Function


    '//the property that enables/disables drop shadows。
    Public Property HasDropShadow() As Boolean
        Get
            ' Returns the coerced value, so it can differ from the last value set.
            Return GetValue(HasDropShadowProperty)
        End Get
        Set(value As Boolean)
            SetValue(HasDropShadowProperty, value)
        End Set
    End Property


    '//一个示例自定义依赖项属性
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = _
        DependencyProperty.Register("ImageSource", GetType(ImageSource), GetType(ContentControlDerivedControl), New UIPropertyMetadata(Nothing))

    ''' <summary>
    ''' Defaults to Nothing until a style, binding or caller sets it.
    ''' </summary>
    Public Property ImageSource() As ImageSource
        Get
            Return GetValue(ImageSourceProperty)
        End Get
        Set(value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to String.Empty rather than Nothing, so consumers that read Text get an empty
    ''' string before anything is set.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = _
        DependencyProperty.Register("Text", GetType(String), GetType(ContentControlDerivedControl), New UIPropertyMetadata(String.Empty))

    Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property


End Class
