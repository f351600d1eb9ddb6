' Wraps an inner TextBox with a separately drawn caret element on a canvas, and moves that caret
' whenever the inner box's selection changes. Layout-dependent work happens on Loaded. The caret
' width is sized to one "0" glyph, and a background worker is started. The caret index is then
' moved to the end of the text, whose SelectionChanged runs MoveCustomCaret. When the worker's
' short delay ends, the vertical caret position is computed once more on the UI thread. The inner
' box's TextChanged is passed on as this control's own event.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Partial Public Class CustomCaretTextBox

#Region " Dependency Property "

    ''' <summary>
    ''' The registered default is String.Empty, so an unset Text reads back as empty text.
    ''' </summary>
    Public Shared TextProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="Text",
            propertyType:=GetType(String),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(String.Empty))

    ''' <summary>
    ''' The default is taken from the framework Control metadata, so an unset value matches an
    ''' ordinary TextBox.
    ''' </summary>
    Public Shared TextBox_VerticalContentAlignmentProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="TextBox_VerticalContentAlignment",
            propertyType:=GetType(VerticalAlignment),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(Control.VerticalContentAlignmentProperty.DefaultMetadata.DefaultValue))

    ''' <summary>
    ''' The default font size likewise comes from the framework Control metadata, and
    ''' GetCaretBestWidth reads this value to size the caret.
    ''' </summary>
    Public Shared TextBox_FontSizeProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="TextBox_FontSize",
            propertyType:=GetType(Double),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(Control.FontSizeProperty.DefaultMetadata.DefaultValue))

    Public Shared CaretIndexProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="CaretIndex",
            propertyType:=GetType(Integer),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(0))

    Public Shared IsReadOnlyProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="IsReadOnly",
            propertyType:=GetType(Boolean),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(False))

    Public Shared IsReadOnlyCaretVisibleProperty As DependencyProperty =
        DependencyProperty.Register(
            name:="IsReadOnlyCaretVisible",
            propertyType:=GetType(Boolean),
            ownerType:=GetType(CustomCaretTextBox),
            typeMetadata:=New UIPropertyMetadata(False))
#End Region

#Region " Backgroundworker "

    Private WithEvents bw As New BackgroundWorker

#End Region

#Region " Event "

    Public Event TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

#End Region

#Region " Property "

    <Category("Common")>
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(ByVal Value As String)
            SetValue(TextProperty, Value)
        End Set
    End Property

    <Category("Common")>
    Public Property TextBox_VerticalContentAlignment As VerticalAlignment
        Get
            Return CType(GetValue(TextBox_VerticalContentAlignmentProperty), VerticalAlignment)
        End Get
        Set(ByVal Value As VerticalAlignment)
            SetValue(TextBox_VerticalContentAlignmentProperty, Value)
        End Set
    End Property

    <Category("Common")>
    Public Property TextBox_FontSize As Double
        Get
            Return CType(GetValue(TextBox_FontSizeProperty), Double)
        End Get
        Set(ByVal Value As Double)
            SetValue(TextBox_FontSizeProperty, Value)
        End Set
    End Property

    <Category("Common")>
    Public Property CaretIndex As Integer
        Get
            Return CInt(GetValue(CaretIndexProperty))
        End Get
        Set(ByVal Value As Integer)
            SetValue(CaretIndexProperty, Value)
            ' Only assignments through this wrapper reach the inner TextBox. WPF bindings and
            ' direct SetValue calls on CaretIndexProperty change the stored value without running
            ' this setter.
            CustomTextBox.CaretIndex = Value
        End Set
    End Property

    <Category("Common")>
    Public Property IsReadOnly As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(ByVal Value As Boolean)
            SetValue(IsReadOnlyProperty, Value)
        End Set
    End Property

    <Category("Common")>
    Public Property IsReadOnlyCaretVisible As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyCaretVisibleProperty))
        End Get
        Set(ByVal Value As Boolean)
            SetValue(IsReadOnlyCaretVisibleProperty, Value)
        End Set
    End Property

#End Region

#Region " Constructor "

    Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region " Methods "

    Private Sub CustomCaretTextBox_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' The width is set only here, so a later change to TextBox_FontSize or the font family
        ' does not resize the caret.
        Caret.Width = GetCaretBestWidth()

        ' The worker only pauses. Its completion handler runs back on the UI thread and reapplies
        ' the vertical caret position after the inner box has had time to lay out.
        bw.RunWorkerAsync()

        ' Placing the index after the last character moves the caret to the end of any preset
        ' text, and the resulting SelectionChanged positions the custom caret there.
        CustomTextBox.CaretIndex = CustomTextBox.Text.Length
    End Sub

    Public Sub Clear()
        ' This goes through the Text dependency property rather than clearing the inner box
        ' directly.
        Text = String.Empty
    End Sub

    ''' <summary>
    ''' Shadows hides rather than overrides the base method. A call through a UIElement or Control
    ''' reference runs the base Focus on this control instead of focusing the inner box, and unlike
    ''' the base method this one returns nothing.
    ''' </summary>
    Public Shadows Sub Focus()
        CustomTextBox.Focus()
    End Sub

    ''' <summary>
    ''' Measures a single "0" in the control's FontFamily at TextBox_FontSize, using the current
    ''' culture's reading direction. The brush colour has no effect on the width.
    ''' </summary>
    Private Function GetCaretBestWidth() As Double
        Return New FormattedText("0",
            System.Globalization.CultureInfo.CurrentCulture,
            CInt(IIf(System.Globalization.CultureInfo.CurrentCulture.TextInfo.IsRightToLeft, FlowDirection.RightToLeft, FlowDirection.LeftToRight)),
            New Typeface(FontFamily.ToString()),
            TextBox_FontSize,
            New SolidColorBrush(Windows.Media.Colors.White)).Width
    End Function

    Private Sub MoveCustomCaret()
        ' GetRectFromCharacterIndex yields Rect.Empty, whose coordinates are infinite, when the
        ' inner box has no layout yet. Each axis is therefore applied only when its value is
        ' finite.
        Dim loc As Point = CustomTextBox.GetRectFromCharacterIndex(CustomTextBox.CaretIndex).Location

        If Not Double.IsInfinity(loc.X) Then
            Canvas.SetLeft(Caret, loc.X)
        End If

        If Not Double.IsInfinity(loc.Y) Then
            Dim lineHeight As Double = CustomTextBox.FontSize * CustomTextBox.FontFamily.LineSpacing

            ' The caret's top sits two caret-heights above the bottom of the line box. For
            ' example, FontSize 20 and LineSpacing 1.2 give a lineHeight of 24, and with a caret
            ' height of 3 the top lands at loc.Y + 18.
            Canvas.SetTop(Caret, loc.Y + (lineHeight - Caret.Height * 2))
        End If
    End Sub

    ''' <summary>
    ''' Typing, arrow keys, clicks and selection changes in the inner box all arrive here.
    ''' </summary>
    Private Sub CustomTextBox_SelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CustomTextBox.SelectionChanged
        MoveCustomCaret()
    End Sub

    ''' <summary>
    ''' This runs on a thread-pool thread, so the pause does not block the UI.
    ''' </summary>
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        ' Wait until all item is rendered...
        System.Threading.Thread.Sleep(100)
    End Sub

    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        ' Repeats only the vertical half of MoveCustomCaret and leaves the horizontal position as
        ' SelectionChanged set it.
        Dim loc As Point = CustomTextBox.GetRectFromCharacterIndex(CustomTextBox.CaretIndex).Location

        If Not Double.IsInfinity(loc.Y) Then
            Dim lineHeight As Double = CustomTextBox.FontSize * CustomTextBox.FontFamily.LineSpacing

            Canvas.SetTop(Caret, loc.Y + (lineHeight - Caret.Height * 2))
        End If
    End Sub

    Private Sub CustomTextBox_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles CustomTextBox.TextChanged
        ' The sender passed on is the inner TextBox, not this control.
        RaiseEvent TextChanged(sender, e)
    End Sub

#End Region

End Class
