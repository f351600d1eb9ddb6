' Handles undo and redo, a background upload of the map image, the node and arc panels, delete
' requests, cursor clipping while dragging, save-state tracking and the node info popup for the
' graph panel. When an EllipseControl or ArcControl enters NodesPanel or ArcsPanel it gets delete
' and IsSaved handlers, and it loses them when it leaves. Delete requests from a control, from a
' collection or from the shared popup on HomeWindow2.Instance first ask for confirmation if
' vertical-lift waypoints are involved. They then go to the Delete* methods, or remove model
' objects through Plotter and record one DeleteRecord with UndoRedoManager. Undo and redo go
' through UndoRedoManager and then refresh each node's intersection status.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports Microsoft.Windows.Themes
Imports Ookii.Dialogs.Wpf
Imports UIControls
Imports WPFExtensions
Imports TalroTia.RENTETORWebService
Imports WpfCustomFileDialog

Partial Class GraphPanel
    Inherits UserControl
    'Define events

#Region "Undo Redo Region"
    ''' <summary>
    ''' Does nothing while isSplittingArcs is set. The undo count is compared before and after the
    ''' call, and intersection status is refreshed only if a step was really undone, so an empty
    ''' stack costs no pass over the nodes.
    ''' </summary>
    Sub Undo()
        If isSplittingArcs Then Exit Sub

        Dim previous = UndoRedoManager.UndoCount
        UndoRedoManager.Undo(1)
        If Not previous = UndoRedoManager.UndoCount Then
            For Each ellipseCtrl As EllipseControl In NodesPanel.Children
                'We have deleted object from node list so must update IsIntersection property.
                ellipseCtrl.UpdateIsIntersectionStatus()
            Next
        End If
        ' Console output of the model counts after the undo; it has no effect on the graph.
        Console.WriteLine("Plotter.Arcs.Count: " & Plotter.Arcs.Count)
        Console.WriteLine("Plotter.Nodes.Count: " & Plotter.Nodes.Count)
    End Sub
    Sub ReDo()
        ' Mirrors Undo, using RedoCount to detect whether a redo step was applied.
        If isSplittingArcs Then Exit Sub

        Dim previous = UndoRedoManager.RedoCount
        UndoRedoManager.Redo(1)
        If Not previous = UndoRedoManager.RedoCount Then
            For Each ellipseCtrl As EllipseControl In NodesPanel.Children
                'We have deleted object from node list so must update IsIntersection property.
                ellipseCtrl.UpdateIsIntersectionStatus()
            Next
        End If
    End Sub
    Sub ClearUndoRedo()
        UndoRedoManager.ClearStacks()
    End Sub

    Private Sub UndoRedoManager_EnableDisableUndoRedoFeature(sender As Object, e As EventArgs) Handles UndoRedoManager.EnableDisableUndoRedoFeature
        ' Forwards the manager's notification with both current flags, so listeners get the undo
        ' and redo availability in one event.
        RaiseEvent EnableDisableUndoRedoFeature(UndoRedoManager.IsUndoPossible, UndoRedoManager.IsRedoPossible)
    End Sub

    ''' <summary>
    ''' Returns a two-element array ordered {undo possible, redo possible}. It is {False, False}
    ''' when no manager exists or when querying it throws.
    ''' </summary>
    Function GetUndoRedoStatus() As Boolean()
        Try
            If IsNothing(UndoRedoManager) Then
                Return {False, False}
            Else
                Return {UndoRedoManager.IsUndoPossible(), UndoRedoManager.IsRedoPossible()}
            End If
        Catch ex As Exception
            Return {False, False}
        End Try
    End Function

    ''' <summary>
    ''' Runs when the manager reports a node or arc deletion, for example while it replays a record,
    ''' so intersection flags stay current without a full Undo or ReDo call.
    ''' </summary>
    Private Sub UndoRedoManager_NodeOrArcDeleted() Handles UndoRedoManager.NodeOrArcDeleted
        For Each ellipseCtrl As EllipseControl In NodesPanel.Children
            'We have deleted object from node list so must update IsIntersection property.
            ellipseCtrl.UpdateIsIntersectionStatus()
        Next
    End Sub

#End Region
#Region "Background Worker"
    ''' <summary>
    ''' e.Argument is the image file path: its file name and its bytes are sent with UserID and PID.
    ''' e.Result ends up holding either the service reply or the exception text, never an unhandled
    ''' exception.
    ''' </summary>
    Private Sub bw_uploadmapimage_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw_uploadmapimage.DoWork
        Dim strFileName As String = IO.Path.GetFileName(e.Argument)
        Dim MapImageByteArray As Byte() = Imaging.ImageToByteArray(e.Argument)

        Dim rentetor As New TalroTia.RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        Try
            e.Result = rentetor.SaveMapImage(UserID, PID, MapImageByteArray, strFileName)
        Catch ex As Exception
            e.Result = ex.ToString
        Finally
            ' Close can itself throw on a faulted channel; Abort then tears the client down so the
            ' Finally block never throws.
            Try
                rentetor.Close()
            Catch
                rentetor.Abort()
            End Try
        End Try

    End Sub

    Private Sub bw_uploadmapimage_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw_uploadmapimage.RunWorkerCompleted
        ' Cleared only when the service answered True, so a failed upload is sent again at the
        ' next save.
        If IsNothing(e.Error) AndAlso True.Equals(e.Result) Then MapImageUpdated = False

    End Sub
#End Region

#Region "Node and Arc Collection and Panel Events"
    ''' <summary>
    ''' A control that is re-added after an earlier removal (ChildRemoved set IsDeleted) gets its
    ''' flag cleared and its node icon put back in NodeIconsPanel. A control added for the first
    ''' time keeps IsDeleted False and gets no icon from this handler.
    ''' </summary>
    Private Sub NodesPanel_ChildAdded(child As System.Windows.DependencyObject) Handles NodesPanel.ChildAdded
        If TypeOf child Is EllipseControl Then
            Dim ellipseCtrl = CType(child, EllipseControl)
            AddHandler ellipseCtrl.DeleteRequested, AddressOf EllipseControl_DeleteRequested
            AddHandler ellipseCtrl.IsSavedChanged, AddressOf EllipseControl_IsSavedChanged
            If ellipseCtrl.IsDeleted Then
                ellipseCtrl.IsDeleted = False
                If Not IsNothing(ellipseCtrl.MyNodeIconControl) Then
                    NodeIconsPanel.Children.Add(ellipseCtrl.MyNodeIconControl)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detaches the same handlers ChildAdded attached, so a removed control no longer raises
    ''' deletes or save changes here. IsDeleted is set so that a later re-add restores its icon.
    ''' </summary>
    Private Sub NodesPanel_ChildRemoved(child As System.Windows.DependencyObject) Handles NodesPanel.ChildRemoved
        If TypeOf child Is EllipseControl Then
            Dim ellipseCtrl = CType(child, EllipseControl)
            RemoveHandler ellipseCtrl.DeleteRequested, AddressOf EllipseControl_DeleteRequested
            RemoveHandler ellipseCtrl.IsSavedChanged, AddressOf EllipseControl_IsSavedChanged
            ellipseCtrl.IsDeleted = True
            If Not IsNothing(ellipseCtrl.MyNodeIconControl) Then
                NodeIconsPanel.Children.Remove(ellipseCtrl.MyNodeIconControl)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ends a zoom animation: restores full opacity, hides the busy indicator, shows lblBusyIsects
    ''' instead of lblBusyLoading, makes nodes and arcs visible again and clears ZoomDir.
    ''' </summary>
    Private Sub ZoomControl1_ZoomAnimationFinished() Handles ZoomControl1.ZoomAnimationFinished
        ZoomDir = String.Empty
        ZoomControlContentBase.Opacity = 1
        ImageBorder.Opacity = 1
        MyBusyIndicator.IsBusy = False
        lblBusyIsects.Visibility = Windows.Visibility.Visible
        lblBusyLoading.Visibility = Windows.Visibility.Collapsed
        GlobalDisplaySettings.NodeVisibility = Windows.Visibility.Visible
        GlobalDisplaySettings.ArcVisibility = Windows.Visibility.Visible
        HasZoomAnimated = True

    End Sub

    ''' <summary>
    ''' Besides wiring handlers, it draws the arrow dashes when end caps are on globally or the
    ''' arc's own ShowDirectionArrowTemp flag is set.
    ''' </summary>
    Private Sub ArcsPanel_ChildAdded(child As System.Windows.DependencyObject) Handles ArcsPanel.ChildAdded
        If TypeOf child Is ArcControl Then
            Dim arcCtrl = CType(child, ArcControl)
            AddHandler arcCtrl.DeleteRequested, AddressOf ArcControl_DeleteRequested
            AddHandler arcCtrl.IsSavedChanged, AddressOf ArcControl_IsSavedChanged
            If GlobalDisplaySettings.PathShowEndCap OrElse arcCtrl.ShowDirectionArrowTemp Then arcCtrl.DrawArrowDashes()
        End If
    End Sub

    Private Sub ArcsPanel_ChildRemoved(child As System.Windows.DependencyObject) Handles ArcsPanel.ChildRemoved
        If TypeOf child Is ArcControl Then
            Dim arcCtrl = CType(child, ArcControl)
            RemoveHandler arcCtrl.DeleteRequested, AddressOf ArcControl_DeleteRequested
            RemoveHandler arcCtrl.IsSavedChanged, AddressOf ArcControl_IsSavedChanged
        End If
    End Sub

    ''' <summary>
    ''' For a vertical-lift waypoint, the warning names the group type: elevator by default,
    ''' escalator if IsEscalator, staircase if IsStaircase. Staircase is checked last, so it wins
    ''' over escalator. Answering No only closes the popup; nothing is deleted.
    ''' </summary>
    Private Sub EllipseControl_DeleteRequested(sender As EllipseControl)
        If sender.IsVerticalLift Then
            Dim lftId As String = "elevator"
            Dim artikalLift As String = "an "
            If sender.IsEscalator Then lftId = "escalator"

            If sender.IsStaircase Then
                lftId = "staircase"
                artikalLift = "a "
            End If

            Dim Warning As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("The selected waypoint is part of " & artikalLift & lftId &
                                                              " group and will be removed from the associated " & lftId &
                                                              " group if you continue." & vbNewLine & vbNewLine &
                                                              "This action cannot be undone.  Do you want to continue?",
                                                              "Confirm Delete Waypoint",
                                                              Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning)

            If Warning <> MessageBoxResult.Yes Then
                HideNodeInfoPopUpControl()
                Exit Sub
            End If
        End If

        DeleteEllipseControl(sender)
        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Arcs belong to no lift group, so arc deletes skip the confirmation step.
    ''' </summary>
    Private Sub ArcControl_DeleteRequested(sender As ArcControl)
        DeleteArcControl(sender)
        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Clears selectedArcs after the delete so the removed arcs are not kept selected.
    ''' </summary>
    Private Sub ArcControlCollection_DeleteRequested(sender As ArcControlCollection)
        DeleteArcControls(sender.MyList)
        HideNodeInfoPopUpControl()
        selectedArcs.Clear()
    End Sub

    Private Sub EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)
        ' Each vt* flag stays True only if every vertical-lift waypoint in the list is of that
        ' type; waypoints that are not lifts are ignored.
        Dim vertLift = False
        Dim vtElevator = True
        Dim vtEscalator = True
        Dim vtStaircase = True
        ' For example, two lift waypoints that are both staircases leave only vtStaircase True, so
        ' the message reads "a staircase group". An elevator mixed with a staircase leaves all
        ' three False, giving "a vertical lift group".
        For i = sender.MyList.Count - 1 To 0 Step -1
            If sender.MyList(i).IsVerticalLift Then
                vertLift = True
                If sender.MyList(i).IsElevator <> True Then vtElevator = False
                If sender.MyList(i).IsEscalator <> True Then vtEscalator = False
                If sender.MyList(i).IsStaircase <> True Then vtStaircase = False
            End If
        Next

        If vertLift Then
            Dim vtLift = "vertical lift"
            Dim artikalLift = "a "
            If vtElevator Then
                vtLift = "elevator"
                artikalLift = "an "
            End If
            If vtEscalator Then
                vtLift = "escalator"
                artikalLift = "an "
            End If
            If vtStaircase Then
                vtLift = "staircase"
            End If
            Dim Warning As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & artikalLift & vtLift &
                                                              " group and will be removed from the associated " & vtLift &
                                                              " group if you continue." & vbNewLine & vbNewLine &
                                                              "This action cannot be undone.  Do you want to continue?",
                                                              "Confirm Delete",
                                                              Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning)

            ' Unlike the single-node delete, declining here leaves the popup open and the
            ' selection intact.
            If Warning <> MessageBoxResult.Yes Then
                Exit Sub
            End If
        End If

        DeleteEllipseControls(sender.MyList)
        selectedNodes.Clear()
        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Deletes a mixed selection of waypoints and arcs as one operation. Arcs are collected across
    ''' both passes so that a single DeleteRecord can restore everything.
    ''' </summary>
    Private Sub NodeArcCollection_DeleteRequested(sender As NodeArcCollection)
        Dim deletedArcs As New List(Of Arc)
        Dim deletedEllipseControls As New List(Of EllipseControl)
        Dim deletedArcControls As New List(Of ArcControl)
        'Check if there are any waypoints that are part of a vertical lift group
        'that will be deleted and allow the user to abort the delete.

        Dim VertLift = False
        Dim VtLift = "vertical lift"
        Dim VtElevator = True
        Dim VtEscalator = True
        Dim VtStaircase = True
        ' Same all-of-one-type check as in EllipseControlCollection_DeleteRequested; VtLift keeps
        ' "vertical lift" when the lift types are mixed.
        For i = sender.ecList.Count - 1 To 0 Step -1
            If sender.ecList(i).IsVerticalLift Then
                VertLift = True
                If sender.ecList(i).IsElevator <> True Then VtElevator = False
                If sender.ecList(i).IsEscalator <> True Then VtEscalator = False
                If sender.ecList(i).IsStaircase <> True Then VtStaircase = False
            End If
        Next
        If VertLift Then
            Dim ArtikalLift = "a "
            If VtElevator Then
                VtLift = "elevator"
                ArtikalLift = "an "
            End If
            If VtEscalator Then
                VtLift = "escalator"
                ArtikalLift = "an "
            End If
            If VtStaircase Then
                VtLift = "staircase"
            End If
            Dim Warning As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & ArtikalLift & VtLift &
                                                              " group and will be removed from the associated " & VtLift &
                                                              " group if you continue." & vbNewLine & vbNewLine &
                                                              "This action cannot be undone.  Do you want to continue?",
                                                              "Confirm Delete",
                                                              Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning)

            If Warning <> MessageBoxResult.Yes Then
                Exit Sub
            End If
        End If

        'remove waypoint markers including associated arc segments
        For Each ellipseCtrl In sender.ecList
            If Not IsNothing(ellipseCtrl) Then
                ' Skips controls that are no longer on the panel, so repeated or already removed
                ' entries are not deleted twice.
                If NodesPanel.Children.Contains(ellipseCtrl) = False Then Continue For

                If ellipseCtrl.IsVerticalLift Then
                    ' Looks through every elevator group of the selected building for the entry
                    ' linked to this waypoint, by id or by reference. Only the first match is
                    ' deleted, and both loops stop there.
                    For iLift = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                        Dim vtLiftGroup = GlobalFunctions.CurrentlySelectedBuilding.ElevatorGroups(iLift)
                        Dim ElevatorFound As Boolean = False
                        For iLift2 = vtLiftGroup.Elevators.Count - 1 To 0 Step -1
                            Dim elevatorItem = vtLiftGroup.Elevators(iLift2)
                            If elevatorItem.EllipseControlTrueId = ellipseCtrl.ID OrElse elevatorItem.TrueEllipseControl Is ellipseCtrl Then
                                elevatorItem.DeleteThisElevator()
                                ElevatorFound = True
                                Exit For
                            End If
                        Next
                        If ElevatorFound Then Exit For
                    Next
                    ellipseCtrl.IsVerticalLift = False
                End If
                deletedEllipseControls.Add(ellipseCtrl)

                ' Each arc control touching the waypoint is removed with it: its arcs leave the
                ' Plotter model, and the control leaves ArcsPanel and is marked deleted.
                For iac = ellipseCtrl.ArcControls.Count - 1 To 0 Step -1
                    Dim ac = ellipseCtrl.ArcControls(iac)
                    For Each arcItem In ac.Arcs
                        deletedArcs.Add(arcItem)
                        'plotter is managing model objects.
                        Plotter.RemoveArc(arcItem)
                    Next
                    ArcsPanel.Children.Remove(ac)
                    ac.IsDeleted = True
                Next
                Plotter.RemoveNode(ellipseCtrl.Node)
                NodesPanel.Children.Remove(ellipseCtrl)
            End If
        Next
        'remove arcControls including associated arcs
        For Each arcCtrl In sender.acList
            If Not IsNothing(arcCtrl) Then
                ' Arc controls already removed in the waypoint pass above are no longer on the
                ' panel, so they are skipped here.
                If ArcsPanel.Children.Contains(arcCtrl) = False Then Continue For

                deletedArcControls.Add(arcCtrl)
                For Each arcItem In arcCtrl.Arcs
                    'on an undo, of a "non-undone" delete, delete this arc.
                    If deletedArcs.Contains(arcItem) = False Then deletedArcs.Add(arcItem)
                    'plotter is managing model objects.
                    Plotter.RemoveArc(arcItem)
                Next
                ArcsPanel.Children.Remove(arcCtrl)
                arcCtrl.IsDeleted = True
            End If
        Next
        ' One record covers the whole selection, so a single undo step brings back all the
        ' waypoints and arcs removed above.
        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, deletedArcControls, deletedEllipseControls, deletedArcs))
        selectedNodes.Clear()
        selectedArcs.Clear()
        HideNodeInfoPopUpControl()
    End Sub
#End Region
#Region "Zoom and Resize Events"
    Sub ZoomIn()
        ' ZoomDir holds "In" only while the zoom call and the DoEvents call that follows it run;
        ' it is cleared afterwards.
        ZoomDir = "In"
        ZoomControl1.ZoomIn()
        DoEvents()
        ZoomDir = String.Empty
    End Sub
    Sub ZoomOut()
        ZoomDir = "Out"
        ZoomControl1.ZoomOut()
        DoEvents()
        ZoomDir = String.Empty

    End Sub

    ''' <summary>
    ''' Releasing any mouse button restores the clip rectangle saved before the drag began, if
    ''' clipping was applied.
    ''' </summary>
    Protected Overrides Sub OnPreviewMouseUp(e As MouseButtonEventArgs)
        MyBase.OnPreviewMouseUp(e)
        If IsMouseClipped Then
            ClipCursor(PrevClipCursorRect)
        End If

    End Sub
    Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
        ' Moves over text, button or scroll chrome, or anywhere inside a ScrollViewer, get only
        ' the base handling. The type test compares exact full names, so derived types do not
        ' match.
        Dim parentScrollViewer = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()
        Dim types = {GetType(TextBlock).FullName, GetType(ButtonChrome).FullName, GetType(ScrollChrome).FullName, GetType(ScrollViewerEx).FullName}

        If types.Contains(e.OriginalSource.GetType.FullName) OrElse Not IsNothing(parentScrollViewer) Then
            MyBase.OnPreviewMouseMove(e)
            Exit Sub 'Avoid Rect draw interference on scroolbars of scroolViewers
        End If
        ' While a file dialog is open, any drag clip is released, the select and eraser boxes are
        ' dropped and the event is marked handled, so no rectangle starts from the dialog's
        ' clicks.
        If IsOpenFileDialogOpen Then
            If IsMouseClipped Then
                ClipCursor(PrevClipCursorRect)
            End If
            SelectBox = Nothing
            EraserBox = Nothing
            e.Handled = True
            MyBase.OnPreviewMouseMove(e)
            Exit Sub 'Avoid Rect draw after  file dialog close
        End If

        MyBase.OnPreviewMouseMove(e)

        ' A drag with either button counts unless the modifiers are exactly Control or exactly
        ' Alt. Ctrl+Alt together does not equal either value, so it still counts.
        If (e.LeftButton = MouseButtonState.Pressed OrElse e.RightButton = MouseButtonState.Pressed) _
            AndAlso Not Keyboard.Modifiers = ModifierKeys.Control AndAlso Not Keyboard.Modifiers = ModifierKeys.Alt Then
            If Not (GlobalDisplaySettings.Mode = Action.Design OrElse GlobalDisplaySettings.Mode = Action.Eraser OrElse GlobalDisplaySettings.Mode = Action.SelectCursor) Then
                Exit Sub
            End If
            IsMouseClipped = True

            If IsMouseClipped Then
                Dim prevRect = New RectStruct
                GetClipCursor(prevRect)
                Dim zooCtrlStPoint = ZoomControl1.PointToScreen(New Point(0, 0))
                Dim controlStartPoint = ZoomControlContentBase.PointToScreen(New Point(0, 0))
                Dim startPoint As Point
                ' Clipping starts at the content's top-left corner. If the content is scrolled
                ' left of the zoom control, the zoom control's left edge is used with the
                ' content's top.
                If controlStartPoint.X > zooCtrlStPoint.X Then
                    startPoint = controlStartPoint
                Else
                    startPoint = New Point(zooCtrlStPoint.X, controlStartPoint.Y)
                End If
                Dim contentWidth As Integer = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom
                Dim contentHeight As Integer = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom
                Dim screenSize As New Size(contentWidth, contentHeight)
                Dim renderedSize = ZoomControl1.ZContentPresenter.RenderSize
                ' The rendered size is used only when it is smaller in both dimensions. For
                ' example, content of 1000x800 at zoom 2 gives 2000x1600; a rendered size of
                ' 900x700 is smaller in both, so 900x700 is kept.
                Dim newSize = If(renderedSize.Width < screenSize.Width AndAlso renderedSize.Height < screenSize.Height, renderedSize, screenSize)

                ' When ScrollViewer2 has no fixed height, the clip is cut off at that viewer's top
                ' edge and moved right to its left edge if needed. ScrollViewer1 below does the
                ' same for width.
                If Double.IsNaN(ScrollViewer2.Height) Then
                    Dim scrollStStartPoint = ScrollViewer2.PointToScreen(New Point(0, 0))
                    Dim height2 = scrollStStartPoint.Y - startPoint.Y

                    If newSize.Height > height2 Then newSize = New Size(newSize.Width, height2)
                    If startPoint.X < scrollStStartPoint.X Then
                        startPoint = New Point(scrollStStartPoint.X, startPoint.Y)
                    End If
                End If
                If Double.IsNaN(ScrollViewer1.Width) Then
                    Dim scrollVwStartPoint = ScrollViewer1.PointToScreen(New Point(0, 0))
                    Dim width2 = scrollVwStartPoint.X - startPoint.X

                    If newSize.Width > width2 Then newSize = New Size(width2, newSize.Height)
                    If startPoint.Y < scrollVwStartPoint.Y Then
                        startPoint = New Point(startPoint.X, scrollVwStartPoint.Y)
                    End If
                End If

                ' Insets the rectangle by half a unit on the top-left and shrinks it by the same
                ' amount.
                startPoint.Offset(0.5, 0.5)
                newSize = New Size(newSize.Width - 0.5, newSize.Height - 0.5)
                Dim clipRect = New Rect(startPoint, newSize)

                ' The cursor's prior clip is saved only when no usable rectangle is stored yet, so
                ' later moves in the same drag do not overwrite it with the drag clip.
                If IsNothing(PrevClipCursorRect) OrElse PrevClipCursorRect.ToRectangle = Rect.Empty OrElse PrevClipCursorRect.Equals(New RectStruct) Then
                    PrevClipCursorRect = prevRect
                End If
                Dim isClipped As Boolean = ClipCursor(clipRect)
            End If

        Else
            If IsMouseClipped Then
                ClipCursor(PrevClipCursorRect)
            End If
        End If

    End Sub
#End Region
#Region "Map Events"
    Private Sub GraphPanel_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
    End Sub
#End Region
#Region "Track Changes Region"
    Private Sub RaiseEventIsSavedChanged(Saved As Boolean)
        ' Save-state changes are passed on only while DoMonitorBuildingFloorChanges is set;
        ' otherwise they are dropped.
        If DoMonitorBuildingFloorChanges Then
            RaiseEvent IsSavedChanged(Saved)
        End If
    End Sub

    ''' <summary>
    ''' The incoming value is ignored: any change on a node or arc marks the panel as unsaved.
    ''' </summary>
    Private Sub EllipseControl_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(False)
    End Sub
    Private Sub ArcControl_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(False)
    End Sub
    Public Sub SetLastSavedUndoRedoIds()
        ' Marks the current undo/redo position as the saved one; DoesUndoRedoIdsMatchLastSavedIds
        ' compares against it.
        UndoRedoManager.LastSavedIds = UndoRedoManager.CurrentIds
    End Sub
    ''' <summary>
    ''' True when both saved ids equal the current ones. A second case also counts as a match: both
    ''' saved ids are -1, the undo stack is empty and exactly one redo entry exists.
    ''' </summary>
    Public Function DoesUndoRedoIdsMatchLastSavedIds() As Boolean
        If UndoRedoManager.LastSavedIds(0) = UndoRedoManager.CurrentIds(0) AndAlso
           UndoRedoManager.LastSavedIds(1) = UndoRedoManager.CurrentIds(1) Then Return True
        If UndoRedoManager.LastSavedIds(0) = -1 AndAlso
           UndoRedoManager.LastSavedIds(1) = -1 AndAlso
           UndoRedoManager.UndoCount = 0 AndAlso
           UndoRedoManager.RedoCount = 1 Then Return True
        Return False
    End Function

#End Region

#Region "MainWinodow Event Handlers"
    ''' <summary>
    ''' The popup is shared on HomeWindow2.Instance; setting DataContext before Show makes it open
    ''' on the given source.
    ''' </summary>
    Private Sub ShowNodeInfoPopUpControl(source As Object)
        HomeWindow2.Instance.NodeInfoPopUpControl1.DataContext = source
        HomeWindow2.Instance.NodeInfoPopUpControl1.Show()
    End Sub
    Private Sub HideNodeInfoPopUpControl()
        HomeWindow2.Instance.NodeInfoPopUpControl1.Close()
    End Sub

    ''' <summary>
    ''' The popup's delete events go through the same confirmation and delete paths as direct
    ''' requests.
    ''' </summary>
    Private Sub NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested(sender As ArcControlCollection)
        ArcControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)
        EllipseControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested(sender As NodeArcCollection)
        NodeArcCollection_DeleteRequested(sender)
    End Sub

    Public Sub AddNodeInfoPopUpControlHandlers()
        ' Removing first means repeated calls never subscribe twice, which would run every delete
        ' handler twice; the Try stops a failed removal from blocking the AddHandler calls.
        Try
            RemoveNodeInfoPopUpControlHandlers()
        Catch ex As Exception
        End Try
        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.ArcControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested
        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.EllipseControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested
        AddHandler HomeWindow2.Instance.NodeInfoPopUpControl1.NodeArcCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested
    End Sub

    Public Sub RemoveNodeInfoPopUpControlHandlers()
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.ArcControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.EllipseControlCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_EllipseControlCollection_DeleteRequested
        RemoveHandler HomeWindow2.Instance.NodeInfoPopUpControl1.NodeArcCollection_DeleteRequested, AddressOf NodeInfoPopUpControl1_NodeArcCollection_DeleteRequested
    End Sub

#End Region

End Class
