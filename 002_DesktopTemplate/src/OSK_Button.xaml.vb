' Provides a user control that exposes its text, corner radius and text padding as dependency
' properties, and turns raw mouse input into Pressed, Released and Clicked events. One flag tracks
' whether a press is in progress. Mouse down starts a press, and either mouse up or leaving the
' control ends it. Only mouse up also raises Clicked, so dragging off the control cancels the
' click.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class OSK_Button : Inherits UserControl
    ''' <summary>
    ''' The default is "?", so an instance with no Text set shows that value.
    ''' </summary>
    Public Shared TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(OSK_Button), New UIPropertyMetadata("?"))
    <Category("Common")> Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Shared Corner_RadiusProperty As DependencyProperty = DependencyProperty.Register("Corner_Radius", GetType(CornerRadius), GetType(OSK_Button), New UIPropertyMetadata(New CornerRadius(10)))
    <Category("Common")> Public Property Corner_Radius() As CornerRadius
        Get
            Return GetValue(Corner_RadiusProperty)
        End Get
        Set(ByVal value As CornerRadius)
            SetValue(Corner_RadiusProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Thickness takes left, top, right, bottom, so the default padding is 10 at the sides and 5
    ''' above and below.
    ''' </summary>
    Public Shared TextPaddingProperty As DependencyProperty = DependencyProperty.Register("TextPadding", GetType(Thickness), GetType(OSK_Button), New UIPropertyMetadata(New Thickness(10, 5, 10, 5)))
    <Category("Common")> Public Property TextPadding() As Thickness
        Get
            Return GetValue(TextPaddingProperty)
        End Get
        Set(ByVal value As Thickness)
            SetValue(TextPaddingProperty, value)
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' True only between a Pressed event and its matching Released, which keeps any press from
    ''' raising Released twice.
    ''' </summary>
    Dim IsMouseDown As Boolean = False
    Event Pressed(ByVal sender As OSK_Button)
    Event Released(ByVal sender As OSK_Button)
    Event Clicked(ByVal sender As OSK_Button)
    Private Sub OSK_Button_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        ' A second down event during a press, such as another mouse button, raises no new Pressed.
        If IsMouseDown = False Then
            IsMouseDown = True
            RaiseEvent Pressed(Me)
        End If
    End Sub

    ''' <summary>
    ''' Ends the press with no Clicked. A later MouseUp finds the flag false and does nothing.
    ''' </summary>
    Private Sub OSK_Button_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If IsMouseDown = True Then
            IsMouseDown = False
            RaiseEvent Released(Me)
        End If
    End Sub

    Private Sub OSK_Button_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        If IsMouseDown = True Then
            IsMouseDown = False
            ' Released comes before Clicked, so handlers see the press end first.
            RaiseEvent Released(Me)
            RaiseEvent Clicked(Me)
        End If
    End Sub

End Class
