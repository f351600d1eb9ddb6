' Stand-in for AvalonDock's DockingManager: lays out its Layout's panels and pane groups side by side with splitters, and each document pane as tabs (closable where CanClose).
Imports System.Windows.Markup
Imports AvalonDock.Layout

Namespace AvalonDock

    ''' <summary>
    ''' Only panels and document panes are shown, as grids and tabs. Unlike AvalonDock, there is no
    ''' dragging, floating or auto-hide.
    ''' </summary>
    <ContentProperty("Layout")>
    Public Class DockingManager
        Inherits ContentControl

        Private _layout As LayoutRoot

        ''' <summary>
        ''' This is a plain property, unlike AvalonDock's Layout dependency property, so it can't be
        ''' data-bound. Setting it after initialization rebuilds the whole view.
        ''' </summary>
        Public Property Layout As LayoutRoot
            Get
                Return _layout
            End Get
            Set(value As LayoutRoot)
                _layout = value
                If IsInitialized Then Content = Build(_layout.RootPanel)
            End Set
        End Property

        Protected Overrides Sub OnInitialized(e As EventArgs)
            MyBase.OnInitialized(e)
            If _layout IsNot Nothing Then Content = Build(_layout.RootPanel)
        End Sub

        Private Shared Function Build(element As Object) As UIElement
            If element Is Nothing Then Return Nothing
            If TypeOf element Is LayoutDocumentPane Then
                Dim tabs As New TabControl
                For Each document As LayoutDocument In element.Children
                    Dim tab As New TabItem With {.Header = document.Title, .Content = document.Content}
                    If document.CanClose Then
                        Dim header As New StackPanel With {.Orientation = Orientation.Horizontal}
                        Dim close As New Button With {.Content = "x", .Margin = New Thickness(6, 0, 0, 0), .Padding = New Thickness(3, 0, 3, 0)}
                        AddHandler close.Click, Sub()
                                                    tabs.Items.Remove(tab)
                                                    element.Children.Remove(document)
                                                End Sub
                        header.Children.Add(New TextBlock With {.Text = document.Title})
                        header.Children.Add(close)
                        tab.Header = header
                    End If
                    tabs.Items.Add(tab)
                Next
                Return tabs
            End If
            Dim grid As New Grid
            Dim horizontal As Boolean = element.Orientation = Orientation.Horizontal
            For Each child In element.Children
                If grid.Children.Count > 0 Then
                    Place(grid, New GridSplitter With {.ResizeDirection = If(horizontal, GridResizeDirection.Columns, GridResizeDirection.Rows), .ResizeBehavior = GridResizeBehavior.PreviousAndNext,
                          .HorizontalAlignment = HorizontalAlignment.Stretch, .Width = If(horizontal, 4, Double.NaN), .Height = If(horizontal, Double.NaN, 4)}, horizontal, GridLength.Auto)
                End If
                Place(grid, Build(child), horizontal, New GridLength(1, GridUnitType.Star))
            Next
            Return grid
        End Function

        Private Shared Sub Place(grid As Grid, element As UIElement, horizontal As Boolean, size As GridLength)
            If horizontal Then
                grid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = size})
                Grid.SetColumn(element, grid.ColumnDefinitions.Count - 1)
            Else
                grid.RowDefinitions.Add(New RowDefinition With {.Height = size})
                Grid.SetRow(element, grid.RowDefinitions.Count - 1)
            End If
            grid.Children.Add(element)
        End Sub

    End Class

End Namespace
