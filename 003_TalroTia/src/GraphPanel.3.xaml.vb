' Handles mouse presses and moves on the graph surface and turns them into node selection,
' waypoint toggles, info popups, route endpoints, group drags, selection and eraser rectangles,
' and previews of a new arc. The press handler chooses what the gesture is from GraphMode, the
' global action mode, the modifier keys and the node or arc under the cursor. It then records that
' choice in shared fields: _mouseDownPos, DoDragAll, DraggingEllipseEx, tempN1, DidMouseDownOccur
' and the two ignore flags. The move handler only reads those fields, so it has no drag or preview
' effect unless a press got through first. ProcessMultipleNodeMoves applies a given offset with
' the same target rule the drag uses.
Imports TalroTia.GlobalFunctions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Ink
Imports System.Windows.Shapes
Imports System.Collections.Generic
Imports System.Windows.Threading
Imports WPFExtensions.Controls
Imports Microsoft.Windows.Themes

Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl


#Region "Events"

    Private Sub GraphPanel_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown


        'Stop GraphPanel from swallowing scrollbar clicks
        Dim sv = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()
        ' The match is on full type names, so text, button chrome, scroll chrome and the extended
        ' scroll viewer return without touching panel state. Any other element with a ScrollViewer
        ' ancestor is left alone as well.
        Select Case e.OriginalSource.GetType().FullName
            Case GetType(TextBlock).FullName,
            GetType(ButtonChrome).FullName,
            GetType(ScrollChrome).FullName,
            GetType(ScrollViewerEx).FullName
                Exit Sub
            Case Else
                If Not IsNothing(sv) Then
                    Exit Sub
                End If
        End Select

        ' In NodeSelector mode, a press on empty space clears the selected node and rebinds its
        ' fill to the display-settings brush. A press on a node makes it the selected node. Both
        ' paths exit before normal handling.
        If GraphMode = GraphPanelMode.NodeSelector Then
            ' The clicked element is resolved to its enclosing EllipseControl, so a press on part
            ' of a node still selects that node.
            Dim fcannode = CType(e.OriginalSource, DependencyObject).FindAncestor(Of EllipseControl)()
            If IsNothing(fcannode) Then
                If Not IsNothing(SelectedNode) Then
                    SelectedNode.Selected = False
                    ' The red Fill assigned on selection replaces the brush binding, so the
                    ' binding has to be restored here or the deselected node would stay red.
                    SelectedNode.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                    SelectedNode = Nothing
                End If
                Exit Sub
            End If
            ' The previous selection goes through ClearSelectedNode before SelectedNode is
            ' overwritten.
            ClearSelectedNode()
            SelectedNode = fcannode : fcannode.Fill = Brushes.Red : fcannode.Selected = True
            Exit Sub
        ElseIf Not GraphMode = GraphPanelMode.Normal Then
            Exit Sub 'if not normal (and not NodeSelector), let the window handle mouse clicks
        End If

        If e.Handled Then Exit Sub

        Focus()
        ' Both rectangles are emptied at the start of each gesture, so a box left from the
        ' previous drag does not persist.
        SelectBox = New Rect()
        EraserBox = New Rect()

        If GlobalDisplaySettings.IsNodePopupOpen Then Exit Sub

        If isSplittingArcs Then
            Exit Sub
        End If

        ' With context menus enabled, a right press is left to the menu and sets no gesture state.
        If NodeArcContextMenusEnabled AndAlso e.ChangedButton = MouseButton.Right Then Exit Sub

        Dim ellipseEditLabelEx = CType(e.OriginalSource, DependencyObject).FindAncestor(Of EllipseControl)()
        Dim arcEditLabelEx = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ArcControl)()
        ' A left click on a node in waypoint mode flips its flag. In info-edit mode it opens the
        ' popup for a node or an arc, while POI mode opens it only for nodes. The three mode exits
        ' that follow stop these modes from starting drags or temporary nodes even when nothing
        ' was hit.
        If e.ChangedButton = MouseButton.Left AndAlso GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint AndAlso Not IsNothing(ellipseEditLabelEx) Then
            ellipseEditLabelEx.IsWayPoint = Not ellipseEditLabelEx.IsWayPoint
        ElseIf e.ChangedButton = MouseButton.Left AndAlso (GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit OrElse GlobalDisplaySettings.Mode = Action.POI) Then
            If Not IsNothing(ellipseEditLabelEx) Then ShowNodeInfoPopUpControl(ellipseEditLabelEx) Else If GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit AndAlso Not IsNothing(arcEditLabelEx) Then ShowNodeInfoPopUpControl(arcEditLabelEx)
        End If
        If GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then
            Exit Sub
        End If
        If GlobalDisplaySettings.Mode = Action.POI Then
            Exit Sub
        End If
        If GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint Then
            Exit Sub
        End If

        ' Both positions start at the press point, but MouseMove advances _mouseDownPos on every
        ' drag step, while _OrigMouseDownPos is not changed here.
        _mouseDownPos = e.GetPosition(ZoomControlContentBase)
        _OrigMouseDownPos = e.GetPosition(ZoomControlContentBase)
        isDragging = False

        If IsNothing(ellipseEditLabelEx) AndAlso IsNothing(arcEditLabelEx) Then
            If NodeArcContextMenusEnabled AndAlso e.ChangedButton = MouseButton.Right Then Exit Sub

            If GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then
                Exit Sub
            End If
        End If

        ' A Shift press keeps _mouseDownPos but returns before DidMouseDownOccur is set, so
        ' MouseMove can only draw the selection rectangle from it.
        If Keyboard.Modifiers = ModifierKeys.Shift Then
            Exit Sub
        End If

        'Select
        If GlobalDisplaySettings.Mode = Action.SelectCursor Then Exit Sub
        ' A plain left press outside Move, Pan and Zoom starts a fresh selection. Holding Ctrl
        ' keeps the selection lists so the group can be dragged.
        If Not GlobalDisplaySettings.Mode = Action.Move AndAlso
            e.ChangedButton = MouseButton.Left AndAlso
            Not Keyboard.Modifiers = ModifierKeys.Control AndAlso
            Not GlobalDisplaySettings.Mode = Action.Pan AndAlso
            Not GlobalDisplaySettings.Mode = Action.Zoom AndAlso
            Not Keyboard.Modifiers = ModifierKeys.Control AndAlso
            Not Keyboard.Modifiers = ModifierKeys.Alt Then
            selectedNodes.Clear()
            selectedArcs.Clear()
        End If

        ' The three checks that follow give the same result. A press whose source is GraphPanel_1,
        ' or which comes from something other than the panel, a node or a Polyline, sets both
        ' ignore flags so the rest of the gesture does nothing.
        If e.OriginalSource Is GraphPanel_1 Then
            doIgnoreMouseMove = True
            doIgnoreMouseUp = True
            Exit Sub
        End If

        If Not (TypeOf e.Source Is GraphPanel) AndAlso
           Not (TypeOf e.OriginalSource Is EllipseControl) AndAlso
           Not (TypeOf e.OriginalSource Is Polyline) Then
            doIgnoreMouseMove = True
            doIgnoreMouseUp = True
            Exit Sub
        End If


        If e.Source Is GraphPanel_1 Then
            doIgnoreMouseMove = True
            doIgnoreMouseUp = True
            Exit Sub
        End If


        ' Alt or Zoom mode also ends the gesture here with both ignore flags set.
        If Keyboard.Modifiers = ModifierKeys.Alt OrElse
            GlobalDisplaySettings.Mode = Action.Zoom Then
            doIgnoreMouseMove = True
            doIgnoreMouseUp = True
            Exit Sub
        End If

        ' A Pan-mode press with no Shift, Ctrl or Alt is ignored. Reaching the next check in Pan
        ' mode means a modifier is held, and clearing ForceZoomViewModifierModePan lets MouseMove
        ' get past its Pan exit.
        If GlobalDisplaySettings.Mode = Action.Pan Then
            If Not Keyboard.Modifiers = ModifierKeys.Shift AndAlso
                Not Keyboard.Modifiers = ModifierKeys.Control AndAlso
                Not Keyboard.Modifiers = ModifierKeys.Alt Then
                doIgnoreMouseMove = True
                doIgnoreMouseUp = True
                Exit Sub
            End If
        End If
        If GlobalDisplaySettings.Mode = Action.Pan Then
            ZoomControl1.ForceZoomViewModifierModePan = False
        End If

        MouseDownArcControl = arcEditLabelEx

        ' In route-test mode a left press picks the start and any other button picks the end. A
        ' press on empty space clears that end: both flags on its stored ellipse, the NDepart or
        ' NArrivee node, its flag image, and every drawn path segment.
        If TglBtnRouteTest.IsChecked Then
            doIgnoreMouseMove = True
            doIgnoreMouseUp = True
            If IsNothing(ellipseEditLabelEx) Then

                Dim tempEllipseControl As EllipseControl

                If e.ChangedButton = MouseButton.Left Then

                    tempEllipseControl = PathStartEllipse

                Else

                    tempEllipseControl = PathEndEllipse

                End If
                If Not IsNothing(tempEllipseControl) Then
                    tempEllipseControl.ShowStartFlag = False
                    tempEllipseControl.ShowEndFlag = False
                End If

                If e.ChangedButton = MouseButton.Left Then
                    NDepart = Nothing
                    imgStartFlag.Visibility = Visibility.Collapsed

                Else
                    NArrivee = Nothing
                    imgEndFlag.Visibility = Visibility.Collapsed

                End If
                PathPanel.Children.Clear()
                Exit Sub
            End If
            ' The Boolean is True for the left button, so SetRouteEnd is told whether the node is
            ' the start or the end.
            SetRouteEnd(ellipseEditLabelEx, e.ChangedButton = MouseButton.Left)
            Exit Sub
        End If

        ' From here on the gesture is live: the ignore flags are cleared for MouseMove, and the
        ' node references from the previous gesture are dropped.
        DidMouseDownOccur = True

        doIgnoreMouseMove = False
        doIgnoreMouseUp = False
        downEllipse = Nothing
        upellipse = Nothing


        ' A middle press returns at the bottom without further setup, and an Eraser-mode press
        ' returns just below. In both cases MouseMove grows EraserBox from _mouseDownPos.
        If Not e.MiddleButton = MouseButtonState.Pressed Then

            If GlobalDisplaySettings.Mode = Action.Eraser Then
                Exit Sub
            End If

            doIgnoreMouseMove = False

            ' Ctrl or Move mode starts a drag. A pressed node becomes downEllipse and, when found
            ' among NodesPanel's children, DraggingEllipseEx, which MouseMove moves alone if
            ' nothing is selected. The typed loop casts every child, so NodesPanel is expected to
            ' hold only EllipseControls.
            If Keyboard.Modifiers = ModifierKeys.Control OrElse GlobalDisplaySettings.Mode = Action.Move Then

                If Not e.ChangedButton = MouseButton.Middle Then
                    DoDragAll = True
                    dragPoint = e.GetPosition(ZoomControlContentBase)

                    If Not (TypeOf e.OriginalSource Is Grid) Then
                        Dim ellipseTag As EllipseControl = ellipseEditLabelEx
                        If Not IsNothing(ellipseTag) Then
                            Dim ellipse2 As EllipseControl
                            downEllipse = ellipseTag
                            For Each ellipse2 In NodesPanel.Children
                                If ellipse2 Is ellipseTag Then
                                    DraggingEllipseEx = ellipse2
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                    ' The warning appears only for a press off any node. With no selection, 10
                    ' nodes and 6 arcs give 16 > 15 and warn. With 16 selected nodes it warns
                    ' whatever the totals, and 5 selected nodes never warn. Turning AutoClose off
                    ' keeps the bar open.
                    If IsNothing(ellipseEditLabelEx) AndAlso (selectedNodes.Count = 0 AndAlso (NodesPanel.Children.Count + ArcsPanel.Children.Count > 15) OrElse selectedNodes.Count > 15) Then

                        Dim hw2 = CType(My.Application.MainWindow, HomeWindow2)

                        If hw2.InfoBarControl1.IsOpen = False Then
                            hw2.InfoBarControl1.AutoClose = False
                            hw2.InfoBarControl1.ShowWarning("A visual delay may occur while moving several items.")
                        End If
                    End If

                    Exit Sub
                End If
            End If

            ' Outside a drag the press begins a new arc, and any temporary nodes from before are
            ' discarded.
            DoDragAll = False
            tempN1 = Nothing
            tempN2 = Nothing
            doCreateNewTempN1 = False
            doCreateNewTempN2 = False

            ' On a node, tempN1 sits at the node's centre: X = 100 with Width = 20 gives 110. The
            ' flag stays False because an existing node is the anchor.
            If Not IsNothing(ellipseEditLabelEx) Then

                doCreateNewTempN1 = False

                Dim ellipseM As EllipseControl = ellipseEditLabelEx

                downEllipse = ellipseM

                Dim tempX = ellipseM.X + ellipseM.Width / 2
                Dim tempY = ellipseM.Y + ellipseM.Height / 2

                tempN1 = New Node(tempX, tempY, 0)

            Else

                ' On empty space, tempN1 is placed at the cursor and shown green in TempPanel, and
                ' the flag records that it is a new node rather than an existing one.
                doCreateNewTempN1 = True

                Dim point2 = e.GetPosition(ZoomControlContentBase)

                tempN1 = New Node(point2.X, point2.Y, 0)

                Dim tempSpot2 = AddNodeControl(TempPanel, tempN1, Colors.Green, True, False, True)
                If IsNothing(tempSpot2) Then

                    Dim s = "" 'Congrats. You get a free warning! 
                End If

            End If

        Else

            Exit Sub

        End If

    End Sub


    ''' <summary>
    ''' Works only in Normal mode with at least one button held. After the mode and popup exits it
    ''' takes one of three paths: grow a selection or eraser rectangle, translate nodes during a
    ''' drag, or in Design mode update the second temporary node and the dashed preview.
    ''' </summary>
    Private Sub GraphPanel_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove

        If GraphMode <> GraphPanelMode.Normal Then Exit Sub


        'Stop GraphPanel from swallowing scrollbar clicks
        Dim sv = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()
        Select Case e.OriginalSource.GetType().FullName
            Case GetType(TextBlock).FullName,
            GetType(ButtonChrome).FullName,
            GetType(ScrollChrome).FullName,
            GetType(ScrollViewerEx).FullName
                Exit Sub
            Case Else
                If Not IsNothing(sv) Then
                    Exit Sub
                End If
        End Select

        If e.LeftButton = MouseButtonState.Released AndAlso e.MiddleButton = MouseButtonState.Released AndAlso e.RightButton = MouseButtonState.Released Then Exit Sub
        If NodeArcContextMenusEnabled AndAlso e.RightButton = MouseButtonState.Pressed Then Exit Sub

        If GlobalDisplaySettings.Mode = Action.NodeArcInfoEdit Then
            Exit Sub
        End If
        If GlobalDisplaySettings.Mode = Action.POI Then
            Exit Sub
        End If
        If GlobalDisplaySettings.Mode = Action.ToggleNodeWayPoint Then
            Exit Sub
        End If
        If GlobalDisplaySettings.IsNodePopupOpen Then
            Exit Sub
        End If

        If Keyboard.Modifiers = ModifierKeys.Alt Then
            Exit Sub
        End If

        Dim ellipseEditLabelEx = CType(e.OriginalSource, DependencyObject).FindAncestor(Of EllipseControl)()
        Dim arcEditLabelEx = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ArcControl)()

        ' The selection box is drawn only while neither temporary spot is visible, meaning no arc
        ' is being drawn. The rectangle is normalised: a press at (50,80) and a cursor at (20,100)
        ' give x=20, y=80, w=30, h=20.
        If Not tempSpot1.Visibility = Visibility.Visible AndAlso _
          Not tempSpot2.Visibility = Visibility.Visible Then

            If Keyboard.Modifiers = ModifierKeys.Shift OrElse GlobalDisplaySettings.Mode = Action.SelectCursor Then

                If e.LeftButton = MouseButtonState.Pressed OrElse
                    e.RightButton = MouseButtonState.Pressed Then

                    ' While a clicked ellipse is reported, no selection box is drawn.
                    If Not IsNothing(EllipseControlReported_ClickedEllipseControl) Then
                        Exit Sub
                    End If

                    If IsNothing(_mouseDownPos) Then Exit Sub
                    ' While an open-file dialog is up, both boxes are emptied instead of grown.
                    If GlobalFunctions.IsOpenFileDialogOpen Then
                        SelectBox = New Rect()
                        EraserBox = New Rect()
                        Exit Sub
                    End If

                    Dim point5 = e.GetPosition(ZoomControlContentBase)

                    Dim x3 As Double = Math.Min(_mouseDownPos.X, point5.X)
                    Dim y3 As Double = Math.Min(_mouseDownPos.Y, point5.Y)

                    Dim w3 As Double = Math.Abs(_mouseDownPos.X - point5.X)
                    Dim h3 As Double = Math.Abs(_mouseDownPos.Y - point5.Y)

                    SelectBox = New Rect(x3, y3, w3, h3)
                    Exit Sub

                End If

            End If

        End If

        ' A held middle button or Eraser mode builds the same normalised rectangle into EraserBox
        ' and skips the drag and preview paths.
        If e.MiddleButton = MouseButtonState.Pressed OrElse GlobalDisplaySettings.Mode = Action.Eraser Then

            If IsNothing(_mouseDownPos) Then Exit Sub
            If GlobalFunctions.IsOpenFileDialogOpen Then
                SelectBox = New Rect()
                EraserBox = New Rect()
                Exit Sub
            End If
            Dim point5 = e.GetPosition(ZoomControlContentBase)

            Dim x3 As Double = Math.Min(_mouseDownPos.X, point5.X)
            Dim y3 As Double = Math.Min(_mouseDownPos.Y, point5.Y)

            Dim w3 As Double = Math.Abs(_mouseDownPos.X - point5.X)
            Dim h3 As Double = Math.Abs(_mouseDownPos.Y - point5.Y)

            EraserBox = New Rect(x3, y3, w3, h3)
            Exit Sub

        End If


        ' Every path below needs a press that passed MouseDown's filters and cleared the ignore
        ' flags.
        If Not DidMouseDownOccur Then
            Exit Sub
        End If

        If GlobalDisplaySettings.Mode = Action.Pan AndAlso ZoomControl1.ForceZoomViewModifierModePan Then Exit Sub
        If Not Keyboard.Modifiers = ModifierKeys.Alt Then

            If GlobalDisplaySettings.Mode = Action.Zoom Then Exit Sub
            If GlobalDisplaySettings.Mode = Action.Eraser Then Exit Sub

            If doIgnoreMouseMove Then Exit Sub

            If TglBtnRouteTest.IsChecked Then Exit Sub
            If doIgnoreMouseUp Then Exit Sub

            ' Until the pointer's distance from the press first exceeds DragThreshold, nothing
            ' moves and _mouseDownPos stays at the press, so small moves add up. For example, a
            ' press at (0,0) then moves to (2,1) and (5,3) give lengths 2.24 and 5.83. With a
            ' threshold between those two values, the nodes shift by (5,3) on the second move.
            ' After that, each move shifts by the change since the previous move.
            If DoDragAll Then
                Dim point6 = e.GetPosition(ZoomControlContentBase)

                Dim vector = point6 - _mouseDownPos
                If Not isDragging Then
                    Dim DotNetVector_Length = Math.Abs(vector.Length)
                    If DotNetVector_Length > DragThreshold Then
                        isDragging = True
                    Else
                        Exit Sub
                    End If
                End If

                _mouseDownPos = point6

                Dim x3 As Double = vector.X
                Dim y3 As Double = vector.Y

                ' The drag target is only the pressed node when nothing is selected; otherwise it
                ' is the selected nodes, or every node when none is selected. NodeMovingStarted is
                ' raised on every drag step, not once per drag.
                If (IsNothing(selectedNodes) OrElse Not selectedNodes.Count > 0) AndAlso Not IsNothing(DraggingEllipseEx) Then

                    GlobalEventThingy.Raise_NodeMovingStarted_Event()
                    With DraggingEllipseEx
                        .X += x3
                        .Y += y3
                    End With
                Else
                    GlobalEventThingy.Raise_NodeMovingStarted_Event()
                    If Not IsNothing(selectedNodes) AndAlso selectedNodes.Count > 0 Then
                        For Each ellipseX In selectedNodes
                            With ellipseX
                                .X += x3
                                .Y += y3
                            End With
                        Next

                    Else
                        For Each ellipseX As EllipseControl In NodesPanel.Children
                            With ellipseX
                                .X += x3
                                .Y += y3
                            End With
                        Next

                    End If

                End If

                dragPoint = point6

            ElseIf e.LeftButton = MouseButtonState.Pressed OrElse e.RightButton = MouseButtonState.Pressed Then

                ' tempN2 is created on the first move and then repositioned, so the same object
                ' follows the cursor. When diagonal edges are off or Shift is held, it takes
                ' SnapToAngle's result for 45 whenever that call returns a node.
                If GlobalDisplaySettings.Mode = Action.Design AndAlso Not IsNothing(tempN1) Then

                    Dim point7 = e.GetPosition(ZoomControlContentBase)

                    Dim tagN2 As Node
                    If IsNothing(tempN2) Then
                        tempN2 = New Node(point7.X, point7.Y, 0)
                    Else
                        tempN2.ChangeXYZ(point7.X, point7.Y, 0)
                    End If

                    If Not GlobalToolSettings.PathAllowDiagEdge OrElse Keyboard.Modifiers = ModifierKeys.Shift Then
                        tagN2 = SnapToAngle(tempN1, New Node(point7.X, point7.Y, 0), 45)
                        If Not IsNothing(tagN2) Then
                            tempN2.ChangeXYZ(tagN2.X, tagN2.Y, 0)
                        End If

                    End If


                    Dim tempSpot2 = AddNodeControl(TempPanel, tempN2, Colors.Red, False, True, True)
                    If IsNothing(tempSpot2) Then
                        Dim s = "" 'Congrats. You get a free warning!
                    End If


                    ' The dashed preview is rebuilt on each move from the anchor to the current
                    ' second point.
                    Dim dashLinePointColl = New PointCollection()

                    dashLinePointColl.Add(tempN1.ToPoint())
                    dashLinePointColl.Add(tempN2.ToPoint())

                    showDashLine(dashLinePointColl)

                End If


            End If
        End If


    End Sub

#End Region


    ''' <summary>
    ''' Takes an X offset at index 0 and a Y offset at index 1, so the array must have at least two
    ''' elements. Like a drag, it moves the selected nodes, or every node in NodesPanel when none is
    ''' selected. An input of (10,-5) moves each target 10 right and 5 up, since WPF's Y axis grows
    ''' downward.
    ''' </summary>
    Private Sub ProcessMultipleNodeMoves(dragXY() As Double)
        Dim x1, y1 As Double

        x1 = dragXY(0)
        y1 = dragXY(1)

        If Not IsNothing(selectedNodes) AndAlso selectedNodes.Count > 0 Then
            For Each ellipseXXX In selectedNodes
                With ellipseXXX
                    .X += x1
                    .Y += y1
                End With
            Next

        Else
            For Each ellipseXXX As EllipseControl In NodesPanel.Children
                With ellipseXXX
                    .X += x1
                    .Y += y1
                End With
            Next

        End If
    End Sub

End Class
