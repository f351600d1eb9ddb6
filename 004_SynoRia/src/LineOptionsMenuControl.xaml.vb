' A WPF user control that groups color pickers for paths, routes, nodes and stars with width and
' size inputs. It also offers a dependency property that shows or hides a hide button, and an
' event raised when that button is released. Open pickers are closed the same way from two places:
' a mouse-down inside the control, or a click outside a picker that has captured the mouse, moves
' focus to the path width box. Its GotFocus handler then closes every open picker held in the list
' the constructor fills.
Imports System.Windows
Imports Xceed.Wpf.Toolkit

Public Class LineOptionsMenuControl

    ''' <summary>
    ''' Holds all eight pickers, including the star pickers, so the focus handler can close any open
    ''' one.
    ''' </summary>
    Private ColorPickerList As New List(Of ColorPicker)
    Public Event BtnHideClicked()

    ''' <summary>
    ''' Defaults to True, so the hide button is visible unless a caller sets it to False.
    ''' </summary>
    Public Shared ShowHideButtonProperty As DependencyProperty = DependencyProperty.Register("ShowHideButton", GetType(Boolean), GetType(LineOptionsMenuControl), New UIPropertyMetadata(True, New PropertyChangedCallback(AddressOf ShowHideButton_Changed)))

    Public Property ShowHideButton As Boolean
        Get
            Return GetValue(ShowHideButtonProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowHideButtonProperty, value)
        End Set
    End Property

    Private Shared Sub ShowHideButton_Changed(ByVal o As DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim obj As LineOptionsMenuControl = DirectCast(o, LineOptionsMenuControl)

        ' NewValue arrives as Object and is compared through VB conversion. True shows the button
        ' and False hides it while keeping its layout space. Any other value falls through to
        ' Visible.
        If e.NewValue = True Then
            obj.btnHide.Visibility = Windows.Visibility.Visible
            Return
        End If
        If e.NewValue = False Then
            obj.btnHide.Visibility = Windows.Visibility.Hidden
            Return
        Else
            obj.btnHide.Visibility = Windows.Visibility.Visible
            Return
        End If
    End Sub


    Private Sub btnHide_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnHide.MouseUp
        RaiseEvent BtnHideClicked()
    End Sub

    Sub New()
        InitializeComponent()
        ' Bindings in the XAML resolve against the application object, not against this control.
        Me.DataContext = Application.Current

        AddHandler pathColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp
        AddHandler pathBorderColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp
        AddHandler RouteColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp
        AddHandler RouteBorderColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp
        AddHandler NodeFillColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp
        AddHandler NodeBorderColor.PreviewMouseUp, AddressOf ColorPicker_PreviewMouseUp

        'add all coloPickers to list to allow single click open
        ColorPickerList.Add(pathColor)
        ColorPickerList.Add(pathBorderColor)
        ColorPickerList.Add(RouteColor)
        ColorPickerList.Add(RouteBorderColor)
        ColorPickerList.Add(NodeFillColor)
        ColorPickerList.Add(NodeBorderColor)
        ColorPickerList.Add(StarColor)
        ColorPickerList.Add(StarBorderColor)
    End Sub

    Private Sub LineOptionsMenuControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'workaround to fix issue with combobox not populated on load
        If cbxFlagSize.IsLoaded = False Then
            ' Opening and closing the drop-down at once forces the combo box to build its items
            ' when it has not loaded yet.
            cbxFlagSize.IsDropDownOpen = True
            cbxFlagSize.IsDropDownOpen = False
        End If

    End Sub

    Private Sub LineOptionsMenuControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown
        Dim flyout As LineOptionsMenuControl = Nothing

        ' The cast throws if the original source is not a DependencyObject. The empty catch then
        ' leaves flyout as Nothing, so nothing happens.
        Try
            flyout = CType(e.OriginalSource, DependencyObject).FindAncestor(Of LineOptionsMenuControl)()
        Catch ex As Exception
            'do nothing
        End Try

        ' if flyout isnot nothing then it is inside a propertymenu
        If (IsNothing(flyout)) = False Then

            ' if flyout is open, unless clicked on a colorpicker, close flyout
            If StarColor.IsOpen OrElse StarBorderColor.IsOpen OrElse pathColor.IsOpen OrElse pathBorderColor.IsOpen OrElse RouteColor.IsOpen OrElse RouteBorderColor.IsOpen OrElse NodeFillColor.IsOpen OrElse NodeBorderColor.IsOpen Then
                ' Focusing pathWidth raises NodeSize_GotFocus, which closes all open pickers.
                Me.pathWidth.Focus()
            End If
        End If

    End Sub

    Private Sub ColorPicker_PreviewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Private Sub NodeSize_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles pathWidth.GotFocus, RouteWidth.GotFocus, NodeSize.GotFocus
        'close unseleted pickers on focus
        For Each c As ColorPicker In ColorPickerList
            ' The sender is always one of the three focused inputs and never a picker, so every
            ' open picker is closed.
            If c IsNot sender Then
                If c.IsOpen Then
                    c.IsOpen = False
                End If
            End If
        Next
    End Sub

    Private Sub ColorPicker_MouseDownOutsideCapturedElement(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles StarColor.MouseDownOutsideCapturedElement, pathColor.MouseDownOutsideCapturedElement, pathBorderColor.MouseDownOutsideCapturedElement, RouteColor.MouseDownOutsideCapturedElement, RouteBorderColor.MouseDownOutsideCapturedElement, NodeFillColor.MouseDownOutsideCapturedElement, NodeBorderColor.MouseDownOutsideCapturedElement, StarBorderColor.MouseDownOutsideCapturedElement
        ' clicks between controls in a proptertyMenu shuts the flyout
        Dim fromHere As LineOptionsMenuControl = Nothing
        Dim toHere As LineOptionsMenuControl = Nothing

        ' If the second cast throws, any value already found for fromHere is still used in the
        ' check below.
        Try
            fromHere = CType(e.OriginalSource, DependencyObject).FindAncestor(Of LineOptionsMenuControl)()
            toHere = CType(e.Source, DependencyObject).FindAncestor(Of LineOptionsMenuControl)()
        Catch ex As Exception
        End Try
        ' A click traced back to this control type through either its original source or its
        ' source moves focus away, which closes the pickers.
        If ((Not (IsNothing(fromHere))) OrElse (Not (IsNothing(toHere)))) Then
            Me.pathWidth.Focus()
        End If
    End Sub

End Class
