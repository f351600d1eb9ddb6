' Handles load-time setup and mouse input for a canvas that edits a graph of node ellipses and
' arcs. Loaded adds hidden, non-hit-testable helper visuals to TempPanel and binds ImageMap to
' this control's MapImage. MouseDown drops presses on scroll bars, text and chrome, then picks an
' action from GraphMode, GlobalDisplaySettings.Mode, the button and the modifier keys: node
' picking, route-test endpoints, info popups, waypoint toggles, rubber-band select or erase,
' moving, or starting a new edge. It leaves its decision in shared fields such as _mouseDownPos,
' DidMouseDownOccur, DoDragAll, tempN1 and the doIgnoreMouseMove/doIgnoreMouseUp flags. MouseMove
' reads those fields while a button is held to grow SelectBox or EraserBox, to move nodes by
' incremental deltas, or to draw a preview edge, so it depends on MouseDown having run first for
' the same gesture.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl

#Region " MouseEvents "



#End Region

    Private Sub GraphPanel_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Hit testing is off so these helpers never become e.OriginalSource and presses pass
        ' through to whatever lies beneath them; MouseMove skips rubber-band selection while
        ' either spot is Visible.
        tempSpot1 = New EllipseControl
        tempSpot1.DisplayName = "tempSpot1"
        tempSpot1.IsHitTestVisible = False
        tempSpot1.Visibility = Windows.Visibility.Hidden
        TempPanel.Children.Add(tempSpot1)

        tempSpot2 = New EllipseControl
        tempSpot2.DisplayName = "tempSpot2"
        tempSpot2.IsHitTestVisible = False
        tempSpot2.Visibility = Windows.Visibility.Hidden
        TempPanel.Children.Add(tempSpot2)

        ' The polyline starts hidden and non-hit-testable for the same reason as the two spots.
        dashLine = New System.Windows.Shapes.Polyline()
        dashLine.IsHitTestVisible = False
        dashLine.Visibility = Windows.Visibility.Hidden
        TempPanel.Children.Add(dashLine)

        'Bind the ImageMap to this class

        Dim b As New System.Windows.Data.Binding("MapImage")
        ' Setting Source to Me makes the "MapImage" path resolve against this control instead of
        ' the inherited DataContext.
        b.Source = Me
        ImageMap.SetBinding(Image.SourceProperty, b)

        GlobalFunctions.DoEvents()

    End Sub

    Private Sub TglBtnRouteTester(sender As Object, e As RoutedEventArgs)
        ' Checked selects "RouteTestTool"; any other state selects "PathTool".
        ToolBoxCursorHelper(False) = If(TglBtnRouteTest.IsChecked, "RouteTestTool", "PathTool")
    End Sub

    Private Sub GraphPanel_Unloaded(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub MainWindow_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub CanvasContextMenu_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs)
        ' Marking the event handled stops the context menu from opening while node and arc context
        ' menus are disabled.
        If Not NodeArcContextMenusEnabled Then e.Handled = True
    End Sub

    Private Sub MenuItem_BackgroundProperties_Click(sender As Object, e As RoutedEventArgs)
        ' Each parent is tested on its own, so if both are set, both options toggles are checked.
        If Not IsNothing(ParentFloor) Then ParentFloor.btnShowFloorOpts.IsChecked = True
        If Not IsNothing(ParentCampus) Then ParentCampus.btnShowFloorOpts.IsChecked = True
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub GraphPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown

        ' OriginalSource is the deepest element hit; the ancestor searches below walk up from it.
        Dim o As DependencyObject = e.OriginalSource
        Dim sv As ScrollViewer = o.FindAncestor(Of ScrollViewer)()

        ' Types are compared by full name; a press on text, button or scroll chrome, on
        ' ScrollViewerEx, or inside any ScrollViewer ends the handler before any state changes.
        If {GetType(TextBlock).FullName, GetType(Microsoft.Windows.Themes.ButtonChrome).FullName, GetType(Microsoft.Windows.Themes.ScrollChrome).FullName, GetType(ScrollViewerEx).FullName}.Contains(e.OriginalSource.GetType.FullName) OrElse
            Not IsNothing(sv) Then
            Exit Sub 'sv exists, that means that a scroll bar has been clicked
        End If

        ' In NodeSelector mode a press outside any node clears the selection and re-binds the
        ' default fill. A press on a node makes it the selected node, shown red.
        If Me.GraphMode = GraphPanelMode.NodeSelector Then
            Dim ee As EllipseControl = o.FindAncestor(Of EllipseControl)()
            If IsNothing(ee) AndAlso Not IsNothing(SelectedNode) Then
                SelectedNode.Selected = False
                ' Re-binding replaces the local Red fill so the node takes its colour from the
                ' display settings again.
                SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                SelectedNode = Nothing
            ElseIf Not IsNothing(ee) Then
                ' The previous selection is reset first, so at most one node is shown red.
                ClearSelectedNode()
                ee.Fill = Brushes.Red
                ee.Selected = True
                SelectedNode = ee
            End If
            Exit Sub
        ElseIf Me.GraphMode <> GraphPanelMode.Normal Then
            Exit Sub
        End If

        ' A press already handled by a child element is left alone.
        If e.Handled Then
            Exit Sub
        End If


        ' SelectBox and EraserBox are reset to empty rectangles so a rubber band from an earlier
        ' gesture does not carry into this one.
        Me.Focus()
        SelectBox = New Rect()
        EraserBox = New Rect()

        If GlobalDisplaySettings.IsNodePopupOpen Then
            'popup context menu is active so ignore everything
            Exit Sub
        End If

        ' While arcs are being split, presses are ignored.
        If isSplittingArcs Then
            Exit Sub
        End If

        If NodeArcContextMenusEnabled Then


            ' With context menus enabled, a right press is left for the menu and sets no drag or
            ' draw state.
            If e.ChangedButton = System.Windows.Input.MouseButton.Right Then

                Exit Sub
            End If

        End If

        ' Info edit, POI, destination and Rotate modes set no selection, drag or drawing state;
        ' a left press there opens the info popup or toggles the destination.
        If GlobalDisplaySettings.Mode <> Action.NodeArcInfoEdit AndAlso
            GlobalDisplaySettings.Mode <> Action.POI AndAlso GlobalDisplaySettings.Mode <> Action.ToggleNodeWayPoint AndAlso
            GlobalDisplaySettings.Mode <> Action.Rotate Then


            ' _mouseDownPos is later advanced by MouseMove during a drag so each step moves by an
            ' incremental delta; _OrigMouseDownPos keeps the press point. Both use
            ' ZoomControlContentBase coordinates, as MouseMove does.
            _mouseDownPos = e.GetPosition(ZoomControlContentBase)

            _OrigMouseDownPos = e.GetPosition(ZoomControlContentBase)

            ' Reset so each new gesture must again pass DragThreshold before anything moves.
            isDragging = False

            Dim node As EllipseControl = o.FindAncestor(Of EllipseControl)()
            Dim arc As ArcControl

            arc = o.FindAncestor(Of ArcControl)()

            If Not IsNothing(node) OrElse Not IsNothing(arc) Then

            Else

                ' Only a press on empty space reaches these checks; a right press there with menus
                ' enabled sets nothing more.
                If NodeArcContextMenusEnabled AndAlso e.ChangedButton = System.Windows.Input.MouseButton.Right Then


                    Exit Sub
                End If

                If GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then


                    Exit Sub
                End If

            End If

            ' Shift or SelectCursor skips this whole block, leaving only _mouseDownPos for
            ' MouseMove to build the selection rectangle from.
            If Keyboard.Modifiers <> ModifierKeys.Shift AndAlso GlobalDisplaySettings.Mode <> Action.SelectCursor Then

                ' A plain left press in a drawing mode (not Move, Pan or Zoom, no Ctrl or Alt)
                ' drops the current multi-selection first.
                If GlobalDisplaySettings.Mode <> Action.Move AndAlso e.ChangedButton = MouseButton.Left _
                    AndAlso Keyboard.Modifiers <> ModifierKeys.Control AndAlso GlobalDisplaySettings.Mode <> Action.Pan AndAlso
                    GlobalDisplaySettings.Mode <> Action.Zoom AndAlso Keyboard.Modifiers <> ModifierKeys.Control AndAlso Keyboard.Modifiers <> ModifierKeys.Alt Then

                    selectedNodes.Clear()
                    selectedArcs.Clear()

                End If

                ' Each branch in this chain sets both ignore flags and exits, so MouseMove takes
                ' no drag or draw action for presses on GraphPanel_1, on sources that are neither
                ' this panel, an ellipse nor a polyline, with Alt or Zoom, or in Pan with no
                ' modifier.
                If e.OriginalSource Is GraphPanel_1 Then
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    Exit Sub
                ElseIf Not TypeOf e.Source Is GraphPanel AndAlso
                   Not TypeOf e.OriginalSource Is EllipseControl AndAlso
                   Not TypeOf e.OriginalSource Is System.Windows.Shapes.Polyline Then
                    doIgnoreMouseMove = True

                    doIgnoreMouseUp = True

                    Exit Sub
                ElseIf e.Source Is GraphPanel_1 Then
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    Exit Sub
                ElseIf Keyboard.Modifiers = ModifierKeys.Alt OrElse GlobalDisplaySettings.Mode = Action.Zoom Then
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    Exit Sub
                ElseIf GlobalDisplaySettings.Mode = Action.Pan AndAlso Keyboard.Modifiers <> ModifierKeys.Shift AndAlso Keyboard.Modifiers <> ModifierKeys.Control AndAlso Keyboard.Modifiers <> ModifierKeys.Alt Then
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    Exit Sub
                End If

                ' Pan reaches here only while a modifier such as Ctrl is held; clearing the flag
                ' lets MouseMove proceed, because it exits in Pan while the flag is True.
                If GlobalDisplaySettings.Mode = Action.Pan Then
                    ZoomControl1.ForceZoomViewModifierModePan = False
                End If

                ' Holds the arc under the press, or Nothing when none was hit.
                MouseDownArcControl = arc

                ' In route-test mode a press never draws or drags. On empty space the left button
                ' clears the start flag and any other button clears the end flag, and the drawn
                ' route is removed. A press on a node makes it the start (left) or end and finds the
                ' route.
                If TglBtnRouteTest.IsChecked = True Then

                    ' Route testing never drags or draws, so MouseMove is told to ignore this
                    ' gesture.
                    doIgnoreMouseMove = True
                    doIgnoreMouseUp = True

                    If IsNothing(node) Then

                        Dim el As EllipseControl

                        If e.ChangedButton = MouseButton.Left Then
                            el = PathStartEllipse
                        Else
                            el = PathEndEllipse
                        End If

                        ' The endpoint may still be Nothing if it was never picked; both flags are
                        ' cleared so either role is hidden.
                        If Not IsNothing(el) Then
                            el.ShowStartFlag = False
                            el.ShowEndFlag = False
                        End If

                        If e.ChangedButton = MouseButton.Left Then
                            NDepart = Nothing
                            Me.imgStartFlag.Visibility = Windows.Visibility.Collapsed
                        Else
                            NArrivee = Nothing
                            Me.imgEndFlag.Visibility = Windows.Visibility.Collapsed
                        End If

                        ' Removing PathPanel's children clears the drawn route.
                        Me.PathPanel.Children.Clear()

                        Exit Sub
                    End If

                    ' Left picks the start, any other button the end; for example a left press on
                    ' node A makes it PathStartEllipse with NDepart = A.Node, and a later right
                    ' press on node B makes B the end.
                    Dim isStart As Boolean = (e.ChangedButton = MouseButton.Left)
                    Dim flg As Image = If(isStart, imgStartFlag, imgEndFlag)
                    Dim prevEl As EllipseControl = If(isStart, PathStartEllipse, PathEndEllipse)
                    ' The node that last held the same role loses its flags, so only one start and
                    ' one end are shown.
                    If Not IsNothing(prevEl) Then prevEl.ShowStartFlag = False : prevEl.ShowEndFlag = False
                    If isStart Then PathStartEllipse = node : NDepart = node.Node Else PathEndEllipse = node : NArrivee = node.Node
                    node.ShowStartFlag = isStart : node.ShowEndFlag = Not isStart
                    ' The flag image is placed with its bottom centre on the node's point: a 20 by
                    ' 30 flag at (100, 200) gets Left 90 and Top 170.
                    Canvas.SetLeft(flg, node.Point.X - flg.Width / 2) : Canvas.SetTop(flg, node.Point.Y - flg.Height)
                    flg.Visibility = Windows.Visibility.Visible
                    ' ShowRoute runs after every endpoint change, even while the other endpoint is
                    ' still Nothing.
                    ShowRoute()
                    Exit Sub

                Else

                    ' DidMouseDownOccur opens the drag and draw branch in MouseMove; the cleared
                    ' ignore flags let it act.
                    DidMouseDownOccur = True

                    doIgnoreMouseMove = False
                    doIgnoreMouseUp = False


                    ' Both end ellipses are forgotten so nothing from the previous gesture is
                    ' reused.
                    downEllipse = Nothing
                    upellipse = Nothing

                    ' For the middle button or Eraser mode nothing more is set here; MouseMove
                    ' builds EraserBox from _mouseDownPos.
                    If e.MiddleButton = MouseButtonState.Pressed OrElse GlobalDisplaySettings.Mode = Action.Eraser Then
                        'default behavior is to select and erase rectangle around nodes/edges

                    Else


                        doIgnoreMouseMove = False


                        ' Ctrl or Move mode with a non-middle button starts a move rather than a
                        ' new edge.
                        If (Keyboard.Modifiers = ModifierKeys.Control OrElse GlobalDisplaySettings.Mode = Action.Move) AndAlso
                            e.ChangedButton <> MouseButton.Middle Then

                            DoDragAll = True
                            dragPoint = e.GetPosition(ZoomControlContentBase)


                            ' A press whose original source is a Grid does not pick a single node
                            ' to drag.
                            If Not TypeOf e.OriginalSource Is Grid Then

                                If Not IsNothing(node) Then
                                    Dim tmpEllipse As EllipseControl
                                    tmpEllipse = node
                                    downEllipse = tmpEllipse

                                    ' DraggingEllipseEx is set only if the pressed node is one of
                                    ' NodesPanel's children.
                                    For Each el As EllipseControl In Me.NodesPanel.Children

                                        If el Is tmpEllipse Then
                                            DraggingEllipseEx = el
                                            Exit For
                                        End If

                                    Next

                                End If
                            End If

                            ' Warns when a move without a node under the pointer would shift many
                            ' items: no selection with more than 15 nodes and arcs in total (for
                            ' example 10 nodes and 6 arcs), or more than 15 selected nodes. The
                            ' exit skips nothing that a move needs, since DoDragAll is already
                            ' True.
                            If IsNothing(node) AndAlso
                                ((selectedNodes.Count = 0 AndAlso NodesPanel.Children.Count + ArcsPanel.Children.Count > 15) OrElse
                                    selectedNodes.Count > 15) Then

                                Dim hw2 As HomeWindow2 = My.Application.MainWindow

                                ' The warning is shown only if the info bar is not already open;
                                ' AutoClose False keeps it up.
                                If hw2.InfoBarControl1.IsOpen = False Then
                                    hw2.InfoBarControl1.AutoClose = False
                                    hw2.InfoBarControl1.ShowWarning("A visual delay may occur while moving several items.")
                                End If

                                Exit Sub
                            End If

                        Else

                            ' Any other press starts a new edge, with tempN1 as its first end and
                            ' tempN2 filled in by MouseMove.
                            DoDragAll = False

                            tempN1 = Nothing
                            tempN2 = Nothing
                            doCreateNewTempN1 = False
                            doCreateNewTempN2 = False

                            If Not IsNothing(node) Then
                                doCreateNewTempN1 = False
                                Dim tmpEllipse As EllipseControl
                                tmpEllipse = node
                                downEllipse = tmpEllipse
                                ' The start is the node's centre: X 40 with Width 10 gives 45,
                                ' assuming X and Y are its top-left corner.
                                tempN1 = New Node(tmpEllipse.X + tmpEllipse.Width / 2, tmpEllipse.Y + tmpEllipse.Height / 2, 0)
                            Else
                                ' doCreateNewTempN1 marks that the edge starts at a new point
                                ' rather than an existing node; a green temporary node is drawn at
                                ' the press point in TempPanel.
                                doCreateNewTempN1 = True
                                Dim pt As Point = e.GetPosition(ZoomControlContentBase)
                                tempN1 = New Node(pt.X, pt.Y, 0)


                                If IsNothing(Me.AddNodeControl(TempPanel, tempN1, Colors.Green, True, False, True)) Then
                                End If

                            End If

                        End If

                    End If

                End If

            End If

        ElseIf e.ChangedButton = MouseButton.Left AndAlso GlobalDisplaySettings.Mode <> Action.Rotate Then
            ' Reached for a left press in info edit, POI or waypoint-toggle mode, which set no
            ' selection, drag or drawing state.
            Dim ec As EllipseControl = o.FindAncestor(Of EllipseControl)()
            If GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint Then
                ' In waypoint mode only nodes respond; a press elsewhere does nothing.
                If Not IsNothing(ec) Then ec.IsWayPoint = Not ec.IsWayPoint
            ElseIf Not IsNothing(ec) Then
                ' In info edit and POI modes a node opens its popup; an arc does so only in info
                ' edit mode.
                ShowNodeInfoPopUpControl(ec)
            ElseIf GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit AndAlso Not IsNothing(o.FindAncestor(Of ArcControl)()) Then
                ShowNodeInfoPopUpControl(o.FindAncestor(Of ArcControl)())
            End If
        End If

    End Sub

    ''' <summary>
    ''' The handler works only in Normal mode and only while a button is held.
    ''' </summary>
    Private Sub GraphPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        If Me.GraphMode = GraphPanelMode.NodeSelector Then
            Exit Sub
        ElseIf Me.GraphMode <> GraphPanelMode.Normal Then
            Exit Sub
        End If

        Dim o As DependencyObject = e.OriginalSource
        Dim sv As ScrollViewer = o.FindAncestor(Of ScrollViewer)()
        ' Uses the same filter as MouseDown, so moves over scroll bars, text or chrome are
        ' ignored.
        If {GetType(TextBlock).FullName,
            GetType(Microsoft.Windows.Themes.ButtonChrome).FullName,
            GetType(Microsoft.Windows.Themes.ScrollChrome).FullName,
            GetType(ScrollViewerEx).FullName}.Contains(e.OriginalSource.GetType.FullName) OrElse
                Not IsNothing(sv) Then Exit Sub 'sv exists, that means that a scroll bar has been clicked

        If e.LeftButton <> MouseButtonState.Released OrElse
            e.MiddleButton <> MouseButtonState.Released OrElse
            e.RightButton <> MouseButtonState.Released Then


            ' A right drag with context menus enabled is left for the menu.
            If NodeArcContextMenusEnabled AndAlso e.RightButton = MouseButtonState.Pressed Then

                Exit Sub
            End If

            If GlobalDisplaySettings.Mode <> Action.NodeArcInfoEdit AndAlso
                GlobalDisplaySettings.Mode <> Action.POI AndAlso
            GlobalDisplaySettings.Mode <> Action.Rotate Then

                ' While a node popup is open, moves change nothing.
                If GlobalDisplaySettings.IsNodePopupOpen Then
                Else
                    ' Alt disables all drag and selection work for the move.
                    If Keyboard.Modifiers <> ModifierKeys.Alt Then

                        Dim node As EllipseControl = o.FindAncestor(Of EllipseControl)()
                        Dim arc As ArcControl = o.FindAncestor(Of ArcControl)()

                        ' Rubber-band selection is skipped while either helper spot is visible.
                        If tempSpot1.Visibility <> Visibility.Visible AndAlso
                        tempSpot2.Visibility <> Visibility.Visible Then

                            ' Shift or SelectCursor with the left or right button draws a
                            ' selection rectangle and never falls through to moving or drawing.
                            If Keyboard.Modifiers = ModifierKeys.Shift OrElse GlobalDisplaySettings.Mode = Action.SelectCursor Then
                                If e.LeftButton = MouseButtonState.Pressed OrElse e.RightButton = MouseButtonState.Pressed Then
                                    ' When an ellipse has reported a click, no rectangle is built
                                    ' and the move ends.
                                    If IsNothing(EllipseControlReported_ClickedEllipseControl) AndAlso Not IsNothing(_mouseDownPos) Then


                                        'we can select now

                                        If IsOpenFileDialogOpen Then
                                            'File Dialog is Open so don't run select tool
                                            'Just reset the rect to ignore open dialogs


                                            SelectBox = New Rect
                                            ' While a file dialog is open, both rectangles are
                                            ' reset instead of grown.
                                            EraserBox = New Rect

                                            Exit Sub

                                        Else

                                            Dim currentMouseCursorPos As Point = e.GetPosition(ZoomControlContentBase)

                                            ' The rectangle is normalised whichever way the
                                            ' pointer moves: press at (100, 50) and cursor at (60,
                                            ' 80) give Rect(60, 50, 40, 30).
                                            Dim tmpx As Double = Math.Min(_mouseDownPos.X, currentMouseCursorPos.X)
                                            Dim tmpy As Double = Math.Min(_mouseDownPos.Y, currentMouseCursorPos.Y)
                                            Dim tmpWidth As Double = Math.Abs(_mouseDownPos.X - currentMouseCursorPos.X)
                                            Dim tmpHeight As Double = Math.Abs(_mouseDownPos.Y - currentMouseCursorPos.Y)

                                            SelectBox = New Rect(tmpx, tmpy, tmpWidth, tmpHeight)

                                            Exit Sub
                                        End If
                                    Else
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                        ' Middle button or Eraser mode grows EraserBox with the same corner
                        ' arithmetic as SelectBox.
                        If e.MiddleButton = MouseButtonState.Pressed OrElse GlobalDisplaySettings.Mode = Action.Eraser Then

                            'default behavior is to select and erase rectangle around nodes/edges
                            If Not IsNothing(_mouseDownPos) Then


                                If IsOpenFileDialogOpen Then
                                    'File Dialog is Open so don't run select tool
                                    'Just reset the rect to ignore open dialogs
                                    SelectBox = New Rect
                                    EraserBox = New Rect
                                Else

                                    Dim currentMouseCursorPos As Point = e.GetPosition(ZoomControlContentBase)

                                    Dim tmpx As Double = Math.Min(_mouseDownPos.X, currentMouseCursorPos.X)
                                    Dim tmpy As Double = Math.Min(_mouseDownPos.Y, currentMouseCursorPos.Y)
                                    Dim tmpWidth As Double = Math.Abs(_mouseDownPos.X - currentMouseCursorPos.X)
                                    Dim tmpHeight As Double = Math.Abs(_mouseDownPos.Y - currentMouseCursorPos.Y)

                                    EraserBox = New Rect(tmpx, tmpy, tmpWidth, tmpHeight)



                                    Exit Sub
                                End If

                            End If

                        Else


                            ' Only a press that MouseDown accepted for dragging or drawing enables
                            ' this branch.
                            If DidMouseDownOccur Then

                                Select Case GlobalDisplaySettings.Mode

                                    Case Action.Pan
                                        ' In Pan mode with the forced pan flag set, the zoom
                                        ' control handles the move.
                                        If ZoomControl1.ForceZoomViewModifierModePan = True Then
                                            Exit Sub
                                        End If
                                End Select

                                If Keyboard.Modifiers <> ModifierKeys.Alt AndAlso
                                    GlobalDisplaySettings.Mode <> Action.Zoom AndAlso
                            GlobalDisplaySettings.Mode <> Action.Eraser Then


                                    If Not doIgnoreMouseMove Then

                                        ' Route testing and presses that MouseDown marked to
                                        ' ignore take no action here.
                                        If TglBtnRouteTest.IsChecked = True OrElse doIgnoreMouseUp = True Then

                                            Exit Sub
                                        End If

                                        If DoDragAll = True Then


                                            Dim tmp As Point
                                            tmp = e.GetPosition(ZoomControlContentBase)
                                            ' The delta is measured from _mouseDownPos, which
                                            ' starts at the press point and then tracks the last
                                            ' handled position.
                                            Dim delta As Vector = tmp - _mouseDownPos


                                            If isDragging = False Then
                                                ' Nothing moves until the pointer has left the press
                                                ' point by more than DragThreshold; after that every
                                                ' event moves.
                                                If Not Abs(delta.Length) > DragThreshold Then

                                                    Exit Sub
                                                End If
                                                isDragging = True
                                            End If




                                            ' Advancing the base makes the next delta incremental:
                                            ' with a threshold below 5, a press at (0, 0) and a
                                            ' move to (3, 4) shift nodes by (3, 4), and a
                                            ' following move to (5, 4) shifts them by (2, 0).
                                            _mouseDownPos = tmp

                                            Dim dragBiasX As Double = delta.X
                                            Dim dragBiasY As Double = delta.Y

                                            ' With no selection, only the pressed node moves;
                                            ' otherwise the selected nodes move, or every node in
                                            ' NodesPanel when nothing is selected and no node was
                                            ' pressed. The moving-started event is raised on every
                                            ' step.
                                            If (IsNothing(selectedNodes) OrElse selectedNodes.Count = 0) AndAlso
                                                Not IsNothing(DraggingEllipseEx) Then
                                                GlobalEventThingy.Raise_NodeMovingStarted_Event()
                                                DraggingEllipseEx.X += dragBiasX
                                                DraggingEllipseEx.Y += dragBiasY
                                            Else
                                                GlobalEventThingy.Raise_NodeMovingStarted_Event()
                                                If Not IsNothing(selectedNodes) AndAlso selectedNodes.Count > 0 Then
                                                    For Each el As EllipseControl In selectedNodes
                                                        el.X += dragBiasX
                                                        el.Y += dragBiasY
                                                    Next
                                                Else
                                                    For Each el As EllipseControl In Me.NodesPanel.Children
                                                        el.X += dragBiasX
                                                        el.Y += dragBiasY
                                                    Next
                                                End If
                                            End If


                                            dragPoint = tmp


                                            Exit Sub

                                        ElseIf (e.LeftButton = MouseButtonState.Pressed OrElse e.RightButton = MouseButtonState.Pressed) _
                                            AndAlso GlobalDisplaySettings.Mode = Action.Design AndAlso Not IsNothing(tempN1) Then

                                            Dim mouseClickPoint As Point = e.GetPosition(ZoomControlContentBase)

                                            If IsNothing(tempN2) Then
                                                ' tempN2 is created on the first move and then
                                                ' updated in place.
                                                tempN2 = New Node(mouseClickPoint.X, mouseClickPoint.Y, 0)
                                            Else
                                                tempN2.ChangeXYZ(mouseClickPoint.X, mouseClickPoint.Y, 0)
                                            End If

                                            ' When diagonal edges are off, or Shift is held, the
                                            ' end is snapped to a multiple of 45 degrees around
                                            ' tempN1; if SnapToAngle returns Nothing, the raw
                                            ' cursor point is kept.
                                            If GlobalToolSettings.PathAllowDiagEdge = False OrElse
                                                Keyboard.Modifiers = ModifierKeys.Shift Then
                                                Dim tmpn As Node = Me.SnapToAngle(tempN1, New Node(mouseClickPoint.X, mouseClickPoint.Y, 0), 45)
                                                If Not IsNothing(tmpn) Then
                                                    tempN2.ChangeXYZ(tmpn.X, tmpn.Y, 0)
                                                End If
                                            End If

                                            ' The end of the preview edge is drawn as a red
                                            ' temporary node in TempPanel.
                                            If IsNothing(Me.AddNodeControl(TempPanel, tempN2, Colors.Red, False, True, True)) Then
                                            End If

                                            ' The two ends are passed to showDashLine as a
                                            ' two-point collection.
                                            Dim points As New PointCollection
                                            points.Add(tempN1.ToPoint)
                                            points.Add(tempN2.ToPoint)

                                            showDashLine(points)

                                        End If
                                    End If

                                End If

                            End If

                        End If

                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies one move step: dragXY(0) is added to X and dragXY(1) to Y, so the array needs at
    ''' least two elements. The targets are the selected nodes, or every node in NodesPanel when
    ''' nothing is selected; unlike the drag in MouseMove, it has no single-node case and raises no
    ''' event.
    ''' </summary>
    Private Sub ProcessMultipleNodeMoves(ByVal dragXY() As Double)

        Dim dragBiasX As Double = dragXY(0)
        Dim dragBiasY As Double = dragXY(1)

        If Not IsNothing(selectedNodes) AndAlso selectedNodes.Count > 0 Then
            For Each e As EllipseControl In selectedNodes
                e.X += dragBiasX
                e.Y += dragBiasY
            Next
        Else
            For Each e As EllipseControl In Me.NodesPanel.Children
                e.X += dragBiasX
                e.Y += dragBiasY
            Next

        End If

    End Sub

End Class
