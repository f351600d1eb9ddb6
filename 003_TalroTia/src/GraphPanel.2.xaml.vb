Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Input
Imports System.Windows.Controls
Imports WPFExtensions.Controls
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Controls.Primitives


Partial Class GraphPanel
    Inherits System.Windows.Controls.UserControl
#Region " old stuff not used anymore"
#End Region

    ''' <summary>
    ''' Handles when a user switches between different action Modes (i.e. the toolbar).
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GlobalDisplaySettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only Mode changes are handled here; all other display-setting changes are ignored.
        If e.PropertyName = "Mode" Then
            If GlobalDisplaySettings.Mode = Action.Route Then
                TglBtnRouteTest.IsChecked = True
            Else
                TglBtnRouteTest.IsChecked = False
            End If

            'If we're Zooming or Panning, enable that functionality on the ZoomControl
            If GlobalDisplaySettings.Mode = Action.Zoom Then
                ' In each branch the other forced mode is cleared before this one is set, so the
                ' two are never both forced at the same time.
                ZoomControl1.ForceZoomViewModifierModePan = False
                ZoomControl1.ForceZoomViewModifierModeZoomBox = True
            ElseIf GlobalDisplaySettings.Mode = Action.Pan Then
                ZoomControl1.ForceZoomViewModifierModeZoomBox = False
                ZoomControl1.ForceZoomViewModifierModePan = True
            Else
                ZoomControl1.ForceZoomViewModifierModeZoomBox = False
                ZoomControl1.ForceZoomViewModifierModePan = False
            End If

            'If we're going to the Route, Eraser, or Elevator modes, that means we
            'have to deselect all nodes and arcs that have been selected on the GraphPanel
            If GlobalDisplaySettings.Mode = Action.Route OrElse _
               GlobalDisplaySettings.Mode = Action.Eraser OrElse _
               GlobalDisplaySettings.Mode = Action.Elevator OrElse _
               GlobalDisplaySettings.Mode = Action.Design Then
                Dim ec As EllipseControl

                For Each ec In selectedNodes
                    ec.Selected = False
                    ' The Fill binding is restored because highlighting set Fill directly and so
                    ' removed it.
                    ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                Next

                selectedNodes.Clear()

                Dim ac As ArcControl

                For Each ac In selectedArcs
                    ac.Selected = False
                    ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
                Next

                selectedArcs.Clear()
            End If

            ' Any mode change, not only leaving Route mode, removes the start and end flags, the
            ' route endpoints and the drawn route.
            If Not IsNothing(PathStartEllipse) Then
                PathStartEllipse.ShowStartFlag = False
                PathStartEllipse.ShowEndFlag = False
            End If

            If Not IsNothing(PathEndEllipse) Then
                PathEndEllipse.ShowStartFlag = False
                PathEndEllipse.ShowEndFlag = False
            End If

            imgStartFlag.Visibility = Visibility.Hidden
            imgEndFlag.Visibility = Visibility.Hidden
            ' With both endpoints cleared, the next route test begins without a start or an end
            ' node.
            NDepart = Nothing
            NArrivee = Nothing
            PathPanel.Children.Clear()
        End If
    End Sub

    Private Sub GlobalEvents_Instance_NodeMovingStopped()
        'Don't hide node icons
        GlobalDisplaySettings.ForceHideNodeIcons = False

        'Don't hide possible update arc stars
        GlobalDisplaySettings.ForceHideStars = False
    End Sub

    ''' <summary>
    ''' Node icons and arc stars are hidden while a node is being dragged. NodeMovingStopped shows
    ''' them again.
    ''' </summary>
    Private Sub GlobalEvents_Instance_NodeMovingStarted()
        'Hide node icons
        GlobalDisplaySettings.ForceHideNodeIcons = True

        'Hide possible update arc stars
        GlobalDisplaySettings.ForceHideStars = True
    End Sub

    Private Sub GraphPanel_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    End Sub

#Region " Zoom and pan control "

    ''' <summary>
    ''' Pan is forced only in Pan mode. Every other mode, Zoom included, clears it.
    ''' </summary>
    Public Sub UpdateCursor()
        If GlobalDisplaySettings.Mode = Action.Pan Then
            'This is only needed to tell the ZoomControl to update the cursors
            ZoomControl1.ForceZoomViewModifierModePan = True
        Else
            'This is only needed to tell the ZoomControl to update the cursors
            ZoomControl1.ForceZoomViewModifierModePan = False
        End If
    End Sub

#End Region

    Private Sub GraphPanel_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Key-down handling is gated the same way as key-up: only Normal mode, and not while
        ' splitting arcs.
        If GraphMode <> GraphPanelMode.Normal Then Exit Sub
        If isSplittingArcs Then Exit Sub
    End Sub


    ''' <summary>
    ''' Gets the ellipsecontrol closest to the x,y passed in
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getClosestEC(ByVal x As Object, ByVal y As Object) As EllipseControl
        ' NaN marks "nothing measured yet", so the first node always becomes the candidate. An
        ' empty NodesPanel returns Nothing. Only a strictly smaller distance replaces the
        ' candidate, so on a tie the earlier child wins; distances 5, 3, 3 pick the second node.
        Dim d As Double = Double.NaN
        Dim closestEC As EllipseControl = Nothing
        Dim dist As Double

        ' Declaring the loop variable As EllipseControl casts every child of NodesPanel, so any
        ' other kind of element placed there would throw InvalidCastException here.
        For Each ec As EllipseControl In Me.NodesPanel.Children
            Dim pt1 As Point = ec.Point
            ' x and y arrive as Object and are converted to Double to build the Point, so callers
            ' must pass numeric values.
            Dim pt2 As New Point(x, y)
            dist = DistanceBetween(pt1, pt2)
            If Double.IsNaN(d) Then
                d = dist
                closestEC = ec
            ElseIf dist < d Then
                d = dist
                closestEC = ec
            End If
        Next

        Return closestEC
    End Function

    ''' <summary>
    ''' Toggles the ellipsecontrol's highlight state, selected or not
    ''' </summary>
    ''' <param name="ec"></param>
    ''' <remarks></remarks>
    Private Sub toggleNodeHighlight(ByVal ec As EllipseControl)
        ' prevClosestEC starts as Nothing, so the first call must be a no-op.
        If IsNothing(ec) Then Exit Sub

        If ec.Selected Then
            ec.Selected = False
            ec.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
        Else
            ' Assigning Fill locally replaces the theme binding. Deselecting therefore has to
            ' restore the binding rather than set another brush.
            ec.Fill = Brushes.Red
            ec.Selected = True
        End If
    End Sub


    Private Sub GraphPanel_PreviewKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyUp

        If Keyboard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Shift) Then
            Select Case e.Key
                Case Key.NumPad1
                    ' The previous highlight is toggled off before the new one is toggled on. If
                    ' the same node is found again, it goes off and straight back on, so it stays
                    ' highlighted.
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad2
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad3
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad4
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Key.NumPad5
                    toggleNodeHighlight(prevClosestEC)
                    Dim ec As EllipseControl = getClosestEC(0, 0)
                    toggleNodeHighlight(ec)
                    prevClosestEC = ec
                Case Else
                    'do nothing
            End Select
        End If

        ' The Ctrl+Shift number-pad handling above runs in every mode. Delete and Shift handling
        ' only runs in Normal mode and not while arcs are being split.
        If GraphMode <> GraphPanelMode.Normal Then Exit Sub
        If isSplittingArcs Then Exit Sub

        If e.Key = Key.Delete Then
            ' A Delete pressed while a popup is open is left alone, so the whole selection is not
            ' deleted by accident.
            If GlobalDisplaySettings.IsNodePopupOpen Then
                'don't do anything if a node or arc popup is currently open
                Exit Sub
            End If
            If selectedNodes.Count > 0 Then
                'remove the node(s)

                'Check to see if any of the nodes to be removed are associated with a vertical lift group
                Dim selectedElevator As EllipseControl
                Dim totalVerticalLifts As Boolean = False
                Dim allElevators As Boolean = True
                Dim allEscalators As Boolean = True
                Dim allStaircases As Boolean = True

                ' This first pass only classifies the selected lift nodes to choose the warning
                ' text; it changes nothing.
                For n As Integer = selectedNodes.Count - 1 To 0 Step -1
                    selectedElevator = selectedNodes(n)
                    If selectedElevator.IsVerticalLift Then
                        totalVerticalLifts = True
                        If selectedElevator.IsElevator = False Then allElevators = False
                        If selectedElevator.IsEscalator = False Then allEscalators = False
                        If selectedElevator.IsStaircase = False Then allStaircases = False
                    End If
                Next

                If totalVerticalLifts Then
                    Dim buildingsWithVT As String = "vertical lift"
                    Dim anOrA As String = "a "

                    ' The later checks override the earlier ones. An all-staircase selection reads
                    ' "a staircase group", an all-escalator one "an escalator group", and a mix
                    ' reads "a vertical lift group".
                    If allElevators Then
                        buildingsWithVT = "elevator"
                        anOrA = "an "
                    End If
                    If allEscalators Then
                        buildingsWithVT = "escalator"
                        anOrA = "an "
                    End If
                    If allStaircases Then
                        buildingsWithVT = "staircase"
                    End If

                    ' Any answer other than Yes cancels the whole delete. Nothing has been removed
                    ' at this point.
                    If Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & anOrA & buildingsWithVT & " group and will be removed from the associated " & buildingsWithVT & " group if you continue." & vbNewLine & vbNewLine & "This action cannot be undone.  Do you want to continue?", "Confirm Delete", MessageBoxButtonEx.YesNo, MessageBoxImage.Warning) <> Windows.MessageBoxResult.Yes Then
                        Exit Sub
                    End If
                End If

                'Delete arcControls first, so that no invalid arcs are references by nodes

                Dim nodesDeleted As Boolean = False
                Dim arcsDeleted As Boolean = False
                Dim newlyDeletedArcs As New List(Of Arc)

                For i As Integer = selectedNodes.Count - 1 To 0 Step -1
                    Dim EllipseControl As EllipseControl = selectedNodes(i)

                    'First check if this ellipse control is part of a vertical lift group
                    If EllipseControl.IsVerticalLift Then
                        'Remove the EllipseControl and Arc from the BuildingGroup list
                        'This will leave us with the other group (currently not deleted)
                        Dim buildingWithMatchingElevator As VerticalLiftEx
                        Dim matchingElevator As Elevator
                        Dim elevatorDeleted As Boolean
                        ' Only the first elevator matched across all groups is removed. A match is
                        ' either the stored ellipse ID or the same EllipseControl instance.
                        For j As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                            buildingWithMatchingElevator = CurrentlySelectedBuilding.ElevatorGroups(j)
                            elevatorDeleted = False

                            For k As Integer = buildingWithMatchingElevator.Elevators.Count - 1 To 0 Step -1
                                matchingElevator = buildingWithMatchingElevator.Elevators(k)

                                If matchingElevator.EllipseControlTrueId = EllipseControl.ID OrElse matchingElevator.TrueEllipseControl Is EllipseControl Then
                                    'Delete the Elevator object from the building (since both the ellipse and arc have been deleted)
                                    'deleteThisElevator() will remove the Vertical Trav Time dialog, tooltip, and remove it from the BuildingGroup list in the currently selected building
                                    matchingElevator.DeleteThisElevator()
                                    elevatorDeleted = True
                                    Exit For
                                End If
                            Next

                            If elevatorDeleted Then
                                Exit For
                            End If
                        Next

                        ' Clearing the flag stops this node from being treated as a lift again
                        ' once the group entry is gone.
                        EllipseControl.IsVerticalLift = False
                    End If

                    ' Walking backwards keeps the remaining indices valid if ArcControls shrinks
                    ' while its arcs are removed.
                    For j As Integer = EllipseControl.ArcControls.Count - 1 To 0 Step -1
                        Dim AC As ArcControl = EllipseControl.ArcControls(j)
                        For Each AR As Arc In AC.Arcs
                            newlyDeletedArcs.Add(AR)
                            Plotter.RemoveArc(AR)
                        Next
                        Me.ArcsPanel.Children.Remove(AC)
                        AC.IsDeleted = True
                        arcsDeleted = True
                    Next

                    ' The node is removed from the plotter only after every arc touching it, so
                    ' the plotter is never left with arcs to a missing node.
                    Plotter.RemoveNode(EllipseControl.Node)
                    NodesPanel.Children.Remove(EllipseControl)
                    nodesDeleted = True
                Next

                ' One undo record covers every node and arc removed by this key press.
                UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, selectedNodes, newlyDeletedArcs))

                selectedNodes.Clear()
            End If
            ' Selected arcs are handled after the nodes. An arc control already removed with one
            ' of its end nodes is no longer in ArcsPanel, and DeleteArcControls skips it.
            If selectedArcs.Count > 0 Then
                'remove the arc(s)

                DeleteArcControls(selectedArcs)

                selectedArcs.Clear()
            End If

        ElseIf e.Key = Key.LeftShift OrElse e.Key = Key.RightShift Then
            NodeArcContextMenusEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Null entries and arc controls no longer in ArcsPanel are skipped. No undo record is made
    ''' when nothing was removed.
    ''' </summary>
    Private Sub DeleteArcControls(ByVal acList As List(Of ArcControl))
        Dim deletedACList As New List(Of ArcControl)
        Dim deletedArcList As New List(Of Arc)
        For Each ac In acList
            If Not IsNothing(ac) AndAlso Me.ArcsPanel.Children.Contains(ac) Then
                deletedACList.Add(ac)

                'Record the deleted arcs in newlyDeletedArcs everytime an arcControl is deleted
                For Each a As Arc In ac.Arcs
                    deletedArcList.Add(a)

                    'Delete the Arc from the plotter, passing the reference to this arcControl
                    Plotter.RemoveArc(a)
                Next

                'Delete the arcControl from the ArcsPanel
                Me.ArcsPanel.Children.Remove(ac)
                ac.IsDeleted = True
            End If
        Next

        If deletedACList.Count > 0 Then
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, deletedACList, deletedArcList))
        End If
    End Sub

    ''' <summary>
    ''' Same steps as DeleteArcControls, for a single arc control with its own undo record.
    ''' </summary>
    Private Sub DeleteArcControl(ByVal ac As ArcControl)
        If Not IsNothing(ac) AndAlso Me.ArcsPanel.Children.Contains(ac) Then
            Dim deletedArcs As New List(Of Arc)

            For Each a As Arc In ac.Arcs
                deletedArcs.Add(a)

                'Delete the Arc from the plotter, passing the reference to this arcControl
                Plotter.RemoveArc(a)
            Next

            'Delete the arcControl from the ArcsPanel
            Me.ArcsPanel.Children.Remove(ac)
            ac.IsDeleted = True

            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, ac, deletedArcs))
        End If
    End Sub

    ''' <summary>
    ''' This asks for confirmation without changing anything. It returns True with no prompt when no
    ''' lift node is involved, and False when the user declines.
    ''' </summary>
    Private Function PreviewDeleteEllipseControls(ByVal eclist As List(Of EllipseControl)) As Boolean
        'Check to see if any of the nodes to be removed are associated with a vertical lift group
        Dim DeleteEllipse As EllipseControl
        Dim totalVerticalLifts As Boolean = False
        Dim allElevators As Boolean = True
        Dim allEscalators As Boolean = True
        Dim allStaircases As Boolean = True

        For n As Integer = eclist.Count - 1 To 0 Step -1
            DeleteEllipse = eclist(n)
            If DeleteEllipse.IsVerticalLift Then
                totalVerticalLifts = True
                If DeleteEllipse.IsElevator = False Then allElevators = False
                If DeleteEllipse.IsEscalator = False Then allEscalators = False
                If DeleteEllipse.IsStaircase = False Then allStaircases = False
            End If
        Next

        If totalVerticalLifts Then
            Dim buildingsWithVT As String = "vertical lift"
            Dim anOrA As String = "a "

            If allElevators Then
                buildingsWithVT = "elevator"
                anOrA = "an "
            End If
            If allEscalators Then
                buildingsWithVT = "escalator"
                anOrA = "an "
            End If
            If allStaircases Then
                buildingsWithVT = "staircase"
            End If

            If Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & anOrA & buildingsWithVT & " group and will be removed from the associated " & buildingsWithVT & " group if you continue." & vbNewLine & vbNewLine & "This action cannot be undone.  Do you want to continue?", "Confirm Delete", MessageBoxButtonEx.YesNo, MessageBoxImage.Warning) <> Windows.MessageBoxResult.Yes Then
                Return False
            End If
        End If
        'passed the check
        Return True
    End Function

    ''' <summary>
    ''' There is no confirmation prompt here, so callers must run PreviewDeleteEllipseControls first
    ''' if lift groups may be affected. Null nodes and nodes no longer in NodesPanel are skipped.
    ''' </summary>
    Private Sub DeleteEllipseControls(ByVal ecList As List(Of EllipseControl))
        Dim deletedECList As New List(Of EllipseControl)
        Dim deletedArcList As New List(Of Arc)
        For Each ec In ecList
            If Not IsNothing(ec) AndAlso NodesPanel.Children.Contains(ec) Then

                'Delete an elevator group if necessary
                If ec.IsVerticalLift Then
                    Dim buildingWithMatchingElevator As VerticalLiftEx
                    Dim matchingElevator As Elevator
                    Dim elevatorDeleted As Boolean
                    For j As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                        buildingWithMatchingElevator = CurrentlySelectedBuilding.ElevatorGroups(j)
                        elevatorDeleted = False

                        For k As Integer = buildingWithMatchingElevator.Elevators.Count - 1 To 0 Step -1
                            matchingElevator = buildingWithMatchingElevator.Elevators(k)

                            If matchingElevator.EllipseControlTrueId = ec.ID OrElse matchingElevator.TrueEllipseControl Is ec Then
                                'Delete the Elevator object from the building (since both the ellipse and arc have been deleted)
                                'deleteThisElevator() will remove the Vertical Trav Time dialog, tooltip, and remove it from the BuildingGroup list in the currently selected building
                                matchingElevator.DeleteThisElevator()
                                elevatorDeleted = True
                                Exit For
                            End If
                        Next

                        If elevatorDeleted Then
                            Exit For
                        End If
                    Next

                    ec.IsVerticalLift = False
                End If

                deletedECList.Add(ec)

                'Iterate through the nodes arcCounterPionts and delete each arc
                Dim AC As ArcControl
                For i As Integer = ec.ArcControls.Count - 1 To 0 Step -1
                    AC = ec.ArcControls(i)

                    For Each AR As Arc In AC.Arcs
                        deletedArcList.Add(AR)

                        'Delete the Arc from the plotter
                        Plotter.RemoveArc(AR)
                    Next

                    'Delete the arcControl from the ArcsPanel
                    ArcsPanel.Children.Remove(AC)
                    AC.IsDeleted = True
                Next

                'Delete this node from the plotter
                Plotter.RemoveNode(ec.Node)

                'Delete this ellipsecontrol from the NodesPanel
                NodesPanel.Children.Remove(ec)

            End If
        Next

        'once everything has been deleted, update the Undo/Redo manager too
        If deletedECList.Count > 0 Then
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, deletedECList, deletedArcList))
        End If
    End Sub

    ''' <summary>
    ''' Deletes one node with its lift-group entry and arcs, and records one undo entry.
    ''' </summary>
    Private Sub DeleteEllipseControl(ByVal ec As EllipseControl)
        If Not IsNothing(ec) Then
            'Don't need to use collections since this is less expensive and can be done for a single node
            'This code is shared by both the popup and the keydown method

            'Delete an elevator group if necessary
            If ec.IsVerticalLift Then
                Dim buildingWithMatchingElevator As VerticalLiftEx
                Dim matchingElevator As Elevator
                Dim elevatorDeleted As Boolean
                For j As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                    buildingWithMatchingElevator = CurrentlySelectedBuilding.ElevatorGroups(j)
                    elevatorDeleted = False

                    For k As Integer = buildingWithMatchingElevator.Elevators.Count - 1 To 0 Step -1
                        matchingElevator = buildingWithMatchingElevator.Elevators(k)

                        If matchingElevator.EllipseControlTrueId = ec.ID OrElse matchingElevator.TrueEllipseControl Is ec Then
                            'Delete the Elevator object from the building (since both the ellipse and arc have been deleted)
                            'deleteThisElevator() will remove the Vertical Trav Time dialog, tooltip, and remove it from the BuildingGroup list in the currently selected building
                            matchingElevator.DeleteThisElevator()
                            elevatorDeleted = True
                            Exit For
                        End If
                    Next

                    If elevatorDeleted Then
                        Exit For
                    End If
                Next

                ec.IsVerticalLift = False
            End If

            Dim deletedArcs As New List(Of Arc)

            Dim ellipseCtrl = ec
            ' The node is located in NodesPanel by reference and then handled through
            ' DraggingEllipseEx.
            For Each ellipse As EllipseControl In NodesPanel.Children
                If ellipse Is ellipseCtrl Then
                    DraggingEllipseEx = ellipse

                    Exit For
                End If
            Next

            'Iterate through the nodes arcCounterPionts and delete each arc
            Dim AC As ArcControl
            For i As Integer = DraggingEllipseEx.ArcControls.Count - 1 To 0 Step -1
                AC = DraggingEllipseEx.ArcControls(i)

                For Each AR As Arc In AC.Arcs
                    deletedArcs.Add(AR)

                    'Delete the Arc from the plotter
                    Plotter.RemoveArc(AR)
                Next

                'Delete the arcControl from the ArcsPanel
                ArcsPanel.Children.Remove(AC)
                AC.IsDeleted = True
            Next

            'Delete this node from the plotter
            Plotter.RemoveNode(DraggingEllipseEx.Node)

            'Delete this ellipsecontrol from the NodesPanel
            NodesPanel.Children.Remove(DraggingEllipseEx)

            'once everything has been deleted, update the Undo/Redo manager too
            UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, DraggingEllipseEx, deletedArcs))

            ' Cleared so the deleted node is not left referenced as the dragged ellipse.
            DraggingEllipseEx = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Deletes nodes first and then arcs, with a single confirmation and a single undo record for
    ''' both.
    ''' </summary>
    Private Sub DeleteEllipseControls_ArcControls(ByVal ecList As List(Of EllipseControl), ByVal acList As List(Of ArcControl))
        'Delete the nodes

        'arcControls will (maybe) handle those here in a similar way, as well as in the ArcControl
        Dim deletedArcList As New List(Of Arc)
        Dim deletedECList As New List(Of EllipseControl)
        Dim deletedACList As New List(Of ArcControl)

        ' Declining the lift-group warning cancels both the node and the arc deletion before
        ' anything is removed.
        If Not PreviewDeleteEllipseControls(ecList) Then Exit Sub

        'First delete selected EllipseControls
        For Each ec In ecList
            If Not IsNothing(ec) Then
                If NodesPanel.Children.Contains(ec) Then
                    'Delete an elevator group if necessary
                    If ec.IsVerticalLift Then
                        Dim buildingWithMatchingElevator As VerticalLiftEx
                        Dim matchingElevator As Elevator
                        Dim elevatorDeleted As Boolean
                        For j As Integer = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                            buildingWithMatchingElevator = CurrentlySelectedBuilding.ElevatorGroups(j)
                            elevatorDeleted = False

                            For k As Integer = buildingWithMatchingElevator.Elevators.Count - 1 To 0 Step -1
                                matchingElevator = buildingWithMatchingElevator.Elevators(k)

                                If matchingElevator.EllipseControlTrueId = ec.ID OrElse matchingElevator.TrueEllipseControl Is ec Then
                                    'Delete the Elevator object from the building (since both the ellipse and arc have been deleted)
                                    'deleteThisElevator() will remove the Vertical Trav Time dialog, tooltip, and remove it from the BuildingGroup list in the currently selected building
                                    matchingElevator.DeleteThisElevator()
                                    elevatorDeleted = True
                                    Exit For
                                End If
                            Next

                            If elevatorDeleted Then
                                Exit For
                            End If
                        Next

                        ec.IsVerticalLift = False
                    End If

                    deletedECList.Add(ec)

                    'Iterate through the nodes arcCounterPionts and delete each arc
                    Dim AC As ArcControl
                    For i As Integer = ec.ArcControls.Count - 1 To 0 Step -1
                        AC = ec.ArcControls(i)

                        For Each AR As Arc In AC.Arcs
                            deletedArcList.Add(AR)

                            'Delete the Arc from the plotter, passing the reference to this arcControl
                            Plotter.RemoveArc(AR)
                        Next

                        'Delete the arcControl from the ArcsPanel
                        ArcsPanel.Children.Remove(AC)
                        AC.IsDeleted = True
                    Next

                    'Delete this node from the plotter
                    Plotter.RemoveNode(ec.Node)

                    'Delete this ellipsecontrol from the NodesPanel
                    NodesPanel.Children.Remove(ec)
                End If
            End If
        Next

        'Then delete selected ArcControls (and parent Arcs)
        For Each ac In acList
            If Not IsNothing(ac) Then
                ' Arc controls already removed along with one of the nodes above fail this check,
                ' so they are not removed twice.
                If ArcsPanel.Children.Contains(ac) Then

                    deletedACList.Add(ac)

                    'Record the deleted arcs in newlyDeletedArcs everytime an arcControl is deleted
                    For Each a As Arc In ac.Arcs
                        ' An arc already recorded in this batch is not added again, so the undo
                        ' record lists each arc once.
                        If Not deletedArcList.Contains(a) Then
                            deletedArcList.Add(a)
                        End If
                        'Delete the Arc from the plotter, passing the reference to this arcControl
                        Plotter.RemoveArc(a) 'this should happen once for each arc that for sure still exists
                    Next

                    'Delete the arcControl from the ArcsPanel
                    Me.ArcsPanel.Children.Remove(ac)
                    ac.IsDeleted = True
                End If
            End If
        Next

        ' The undo record is always created, even when every entry was skipped.
        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, deletedACList, deletedECList, deletedArcList))
    End Sub

    Private Sub GraphPanel_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        tempSpot1 = New EllipseControl
        tempSpot1.DisplayName = "tempSpot1"
        ' TempPanel is stacked above NodesPanel in the Grid. Turning hit-testing off lets clicks
        ' pass through these overlays to the nodes and paths beneath.
        tempSpot1.IsHitTestVisible = False
        tempSpot1.Visibility = Visibility.Hidden
        TempPanel.Children.Add(tempSpot1)
        tempSpot2 = New EllipseControl
        tempSpot2.DisplayName = "tempSpot2"
        tempSpot2.IsHitTestVisible = False
        tempSpot2.Visibility = Visibility.Hidden
        TempPanel.Children.Add(tempSpot2)

        dashLine = New Polyline
        dashLine.IsHitTestVisible = False
        dashLine.Visibility = Visibility.Hidden
        TempPanel.Children.Add(dashLine)

        ' so that the image map and ImageMap.Source always match
        Dim binding As New Binding("MapImage") With {.Source = Me}
        ' The arc, node, temp and path canvases take their size from ImageMap.Source pixel
        ' dimensions. Binding Source to MapImage keeps the canvases the same size as the current
        ' floor image.
        ImageMap.SetBinding(Image.SourceProperty, binding)

        DoEvents()
    End Sub

    Private Function NoeudSousJacent(ByVal X As Double, ByVal Y As Double, ByVal Tolerance As Double) As Node
        Dim Distance As Double
        Dim N As Node = Plotter.ClosestNode(X, Y, 0, Distance, True)
        Return If(N IsNot Nothing AndAlso Distance <= Tolerance, N, Nothing)
    End Function

End Class
