' Keeps two scroll viewers and a zoom control in step, splits arc polylines on a background
' worker, wraps the undo/redo manager, uploads the map image, wires handlers as nodes and arcs
' enter or leave their panels, confirms and performs deletes, and confines the cursor while
' dragging on the canvas. Zoom translation and scroll offsets are mapped both ways through the
' ranges from getHorScrollVals/getVertScrollVals. ZoomDir and the two *_ScrollChanged_Ignore flags
' stop each side from echoing the other's change back. isSplittingArcs is set for the whole split
' run, and Undo/ReDo refuse to act while it is set.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports PolygonImageLib
Imports SynoRia.RENTETORWebService
Imports SynoRia.ImageManager
Imports SynoRia.SynoRiaEx
Imports SynoRia.WebService2

Partial Public Class GraphPanel
    Inherits UserControl

#Region "Zoom Methods And Events"
    ''' <summary>
    ''' Only a click changes the mode: a programmatic uncheck while the pointer is elsewhere leaves
    ''' Mode as it was.
    ''' </summary>
    Private Sub TglBtnRouteTest_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TglBtnRouteTest.Unchecked
        If TglBtnRouteTest.IsMouseOver Then
            GlobalDisplaySettings.Mode = Action.Design
        End If
    End Sub

    ''' <summary>
    ''' As with Unchecked, Mode becomes Route only when the pointer is over the button.
    ''' </summary>
    Private Sub TglBtnRouteTest_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles TglBtnRouteTest.Checked
        If TglBtnRouteTest.IsMouseOver Then GlobalDisplaySettings.Mode = Action.Route
    End Sub

    ''' <summary>
    ''' Returns Nothing unless both the departure and the arrival node are set; otherwise returns
    ''' whatever GetPath finds over AE between them.
    ''' </summary>
    Private Function RouteNodes() As Node()
        If IsNothing(NDepart) OrElse IsNothing(NArrivee) Then Return Nothing
        Return GetPath(AE, NDepart, NArrivee)
    End Function

    ''' <summary>
    ''' Keeps ImageBorder exactly the size of ImageMap after every resize.
    ''' </summary>
    Private Sub ImageMap_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ImageMap.SizeChanged
        ImageBorder.Width = e.NewSize.Width
        ImageBorder.Height = e.NewSize.Height
    End Sub

    ''' <summary>
    ''' Fits the content on first load unless a zoom animation has already finished, because
    ''' ZoomAnimationFinished sets HasZoomAnimated.
    ''' </summary>
    Private Sub ZoomControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles ZoomControl1.Loaded
        If Not HasZoomAnimated Then ZoomControl1.ZoomToFill()
    End Sub

    ''' <summary>
    ''' Ctrl+wheel only records the direction; a non-empty ZoomDir makes both ScrollChanged handlers
    ''' leave the translation alone until ZoomAnimationFinished clears it. A wheel event from
    ''' elsewhere goes to the horizontal viewer with Shift alone, or to the vertical viewer with no
    ''' modifier. Any other combination is ignored.
    ''' </summary>
    Private Sub ZoomControl1_PreviewMouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        If Input.Keyboard.Modifiers = Input.ModifierKeys.Control Then
            ZoomDir = If(e.Delta < 0, "Out", "In")
        ElseIf Not e.Source Is ScrollViewer1 AndAlso Not e.Source Is ScrollViewer2 Then
            If Input.Keyboard.Modifiers = Input.ModifierKeys.Shift Then
                ScrollViewer2.SendMouseWheel(e)
            ElseIf Input.Keyboard.Modifiers = Input.ModifierKeys.None Then
                ScrollViewer1.SendMouseWheel(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the zoom control's event: sizes the scroll grids to the zoomed content so the
    ''' scrollbar extents track the zoom, raises ZoomChanged only when the zoom differs from the
    ''' last value, then turns the current translation into scroll offsets.
    ''' </summary>
    Private Sub ZoomControl1_myevent() Handles ZoomControl1.myevent
        HorScrollGrid.Width = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom
        VertScrollGrid.Height = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom
        If ZoomControl1.Zoom <> PrevZoom Then
            PrevZoom = ZoomControl1.Zoom
            RaiseEvent ZoomChanged(PrevZoom)
        End If
        Dim v As Double() = getVertScrollVals(), h As Double() = getHorScrollVals()
        ' Maps the translation inversely onto the scrollable range. Example: v = {-100, 300} and
        ' TranslateY = 100 give 1 - 200/400 = 0.5, so the viewer goes to half its range.
        ' TranslateY = v(1) gives the top and v(0) the bottom.
        Dim yOffset As Double = (1 - (ZoomControl1.TranslateY - v(0)) / (v(1) - v(0))) * (ScrollViewer1.ExtentHeight - ScrollViewer1.ViewportHeight)
        Dim xOffset As Double = (1 - (ZoomControl1.TranslateX - h(0)) / (h(1) - h(0))) * (ScrollViewer2.ExtentWidth - ScrollViewer2.ViewportWidth)
        ' A zero-width range (v(0) = v(1)) yields NaN or Infinity, so no scroll is issued. The
        ' ignore flag makes the ScrollChanged raised by this call skip writing the translation
        ' back.
        If Not Double.IsNaN(yOffset) AndAlso Not Double.IsInfinity(yOffset) AndAlso yOffset <> ScrollViewer1.VerticalOffset Then
            ScrollViewer1_ScrollChanged_Ignore = True
            ScrollViewer1.ScrollToVerticalOffset(yOffset)
        End If
        If Not Double.IsNaN(xOffset) AndAlso Not Double.IsInfinity(xOffset) AndAlso xOffset <> ScrollViewer2.HorizontalOffset Then
            ScrollViewer2_ScrollChanged_Ignore = True
            ScrollViewer2.ScrollToHorizontalOffset(xOffset)
        End If
    End Sub

    ''' <summary>
    ''' Width NaN (auto) shows the vertical scrollbar only when the extent exceeds the viewport plus
    ''' the bottom margin; otherwise it collapses to 0. OnPreviewMouseMove reads this NaN to know
    ''' the bar is visible.
    ''' </summary>
    Private Sub ScrollViewer1_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer1.ScrollChanged
        ScrollViewer1.Width = If(e.ExtentHeight > e.ViewportHeight + ScrollViewer1.Margin.Bottom, Double.NaN, 0)
        ' Consumes the flag set in ZoomControl1_myevent, so only that one programmatic scroll is
        ' skipped.
        If ScrollViewer1_ScrollChanged_Ignore Then
            ScrollViewer1_ScrollChanged_Ignore = False
        ElseIf String.IsNullOrEmpty(ZoomDir) AndAlso e.VerticalChange <> 0 AndAlso prevVertScrollGridHeight = VertScrollGrid.Height Then
            Dim v As Double() = getVertScrollVals()
            prevVertScrollPerc = e.VerticalOffset / (e.ExtentHeight - e.ViewportHeight)
            ' Inverse of the mapping in ZoomControl1_myevent. Example: offset 0 gives percentage 0
            ' and TranslateY = v(1); offset at the maximum gives 1 and TranslateY = v(0).
            ZoomControl1.TranslateY = v(0) + (v(1) - v(0)) * (1 - prevVertScrollPerc)
        End If
        ' Remembered for the next event's test of whether the grid was resized.
        prevVertScrollGridHeight = VertScrollGrid.Height
    End Sub

    Private Sub ScrollViewer2_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer2.ScrollChanged
        ' Horizontal counterpart of the vertical handler; unlike that one, it does not add a
        ' margin to the viewport when deciding whether the bar shows.
        ScrollViewer2.Height = If(e.ExtentWidth > e.ViewportWidth, Double.NaN, 0)
        If ScrollViewer2_ScrollChanged_Ignore Then
            ScrollViewer2_ScrollChanged_Ignore = False
        ElseIf String.IsNullOrEmpty(ZoomDir) AndAlso e.HorizontalChange <> 0 AndAlso prevHorScrollGridWidth = HorScrollGrid.Width Then
            Dim h As Double() = getHorScrollVals()
            prevHorScrollPerc = e.HorizontalOffset / (e.ExtentWidth - e.ViewportWidth)
            ZoomControl1.TranslateX = h(0) + (h(1) - h(0)) * (1 - prevHorScrollPerc)
        End If
        prevHorScrollGridWidth = HorScrollGrid.Width
    End Sub

    ''' <summary>
    ''' Returns {min, max} for TranslateX as read by the scroll mapping. The span is always |zoomed
    ''' content width - ActualWidth|. Example: ActualWidth 500, desired 200, content 1000, zoom 1
    ''' gives min -650, max -150 (span 500). ActualWidth 1000, desired 200, content 400 gives -400
    ''' and 200 (span 600).
    ''' </summary>
    Private Function getHorScrollVals() As Double()
        Dim youtubeRectSize = ZoomControl1.ZContentPresenter.DesiredSize.Width * ZoomControl1.Zoom
        Dim TotalScrollWidth = (ZoomControl1.ZContentPresenter.ContentSize.Width - ZoomControl1.ZContentPresenter.DesiredSize.Width) * ZoomControl1.Zoom
        Dim isContentBiggerThanScrollViewer = (ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom > ZoomControl1.ActualWidth)
        ' The sign flips the formulas when the zoomed content overflows the control, so that min
        ' stays below max in both cases.
        Dim multiplyer = If(isContentBiggerThanScrollViewer, -1, 1)


        Dim scrollMinValue As Double = multiplyer * (ZoomControl1.ActualWidth - youtubeRectSize) / 2
        Dim maximumScrollValue As Double = multiplyer * ((ZoomControl1.ActualWidth - youtubeRectSize) / 2 - TotalScrollWidth)

        Dim scrollMinVal As Double = -If(isContentBiggerThanScrollViewer, maximumScrollValue, scrollMinValue)
        Dim scrollMaxVal As Double = If(isContentBiggerThanScrollViewer, scrollMinValue, maximumScrollValue)

        Return {scrollMinVal, scrollMaxVal}
    End Function

    ''' <summary>
    ''' Vertical twin of getHorScrollVals; TotalScrollWidth here holds the height difference.
    ''' </summary>
    Private Function getVertScrollVals() As Double()
        Dim youtubeRectSize = ZoomControl1.ZContentPresenter.DesiredSize.Height * ZoomControl1.Zoom
        Dim TotalScrollWidth = (ZoomControl1.ZContentPresenter.ContentSize.Height - ZoomControl1.ZContentPresenter.DesiredSize.Height) * ZoomControl1.Zoom

        Dim isContentBiggerThanScrollViewer = (ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom > ZoomControl1.ActualHeight)

        Dim multiplyer = If(isContentBiggerThanScrollViewer, -1, 1)

        Dim scrollMinValue As Double = multiplyer * (ZoomControl1.ActualHeight - youtubeRectSize) / 2
        Dim maximumScrollValue As Double = multiplyer * ((ZoomControl1.ActualHeight - youtubeRectSize) / 2 - TotalScrollWidth)

        Dim scrollMinVal As Double = -If(isContentBiggerThanScrollViewer, maximumScrollValue, scrollMinValue)
        Dim scrollMaxVal As Double = If(isContentBiggerThanScrollViewer, scrollMinValue, maximumScrollValue)

        Return {scrollMinVal, scrollMaxVal}
    End Function


    ''' <summary>
    ''' Walks this node's arc controls from last to first and passes each one to the ArcControl
    ''' overload; going backwards keeps the remaining indices valid if the list shrinks during the
    ''' loop.
    ''' </summary>
    Private Sub SplitPolyLines(ByRef AddDeleteRecords As List(Of Object), elControl As EllipseControl)
        For i = elControl.ArcControls.Count - 1 To 0 Step -1
            SplitPolyLines(AddDeleteRecords, elControl.ArcControls(i))
        Next
    End Sub

    ''' <summary>
    ''' Same as the single-node overload, applied to every node in the list, also walking backwards.
    ''' </summary>
    Private Sub SplitPolyLines(ByRef AddDeleteRecords As List(Of Object), EllipseControlList As List(Of EllipseControl))
        For i = EllipseControlList.Count - 1 To 0 Step -1
            For j = EllipseControlList(i).ArcControls.Count - 1 To 0 Step -1
                SplitPolyLines(AddDeleteRecords, EllipseControlList(i).ArcControls(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' ByRef lets a UI-thread lambda write straight into SplitArcsArgs.CntPolyLines, since a class
    ''' field passed ByRef is updated in place.
    ''' </summary>
    Private Sub GetArcControlCount(ByRef cnt As Integer)
        cnt = ArcsPanel.Children.Count
    End Sub

    ''' <summary>
    ''' Carries the state shared between the worker thread and the delegates it runs on the UI
    ''' thread. RefreshEllipseSelection reads and writes Owner.SplitFound, so a split detected
    ''' during a pass shows up here.
    ''' </summary>
    Private Class SplitArcsArgs
        Public Owner As GraphPanel
        Public CntPolyLines As Integer
        Public AddDeleteRecords As List(Of Object)

        Public Property RefreshEllipseSelection As Boolean
            Get
                Return Owner.SplitFound
            End Get
            Set(value As Boolean)
                Owner.SplitFound = value
            End Set
        End Property

        Public Sub GeneralSplitPolyLinesAction()
            ' ToList takes a snapshot, so splitting can add or remove panel children without
            ' breaking the loop.
            For Each ac In Owner.ArcsPanel.Children.OfType(Of ArcControl).ToList
                Owner.SplitPolyLines(AddDeleteRecords, ac)
            Next
        End Sub

        ''' <summary>
        ''' Used as the second pass when no argument was given; it runs the same walk over all arcs.
        ''' </summary>
        Public Sub GeneralSplitPolyLinesAction2()
            GeneralSplitPolyLinesAction()
        End Sub
    End Class

    ''' <summary>
    ''' Runs on a background thread, but every split and count is sent to the UI thread with
    ''' Dispatcher.Invoke, which blocks until done. The argument picks the scope: one ArcControl,
    ''' one EllipseControl, a List(Of EllipseControl), or Nothing for every arc in ArcsPanel. The
    ''' first pass only detects a split; the second gathers undo records.
    ''' </summary>
    Private Sub SplitArcsBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles SplitArcsBW.DoWork
        Dim myArgs As New SplitArcsArgs
        myArgs.Owner = Me
        ' Stays True until RunWorkerCompleted, blocking Undo and ReDo for the whole run.
        isSplittingArcs = True
        ' Created once, then reset and restarted on each run; RunWorkerCompleted stops it.
        If IsNothing(sw1) Then
            sw1 = New Stopwatch
        End If
        sw1.Reset()
        sw1.Start()
        myArgs.CntPolyLines = -1
        Dim splitAction As System.Action = Nothing
        Dim countAction As System.Action = Nothing
        ' Clears SplitFound through the property, so only a split found in this run counts.
        myArgs.RefreshEllipseSelection = False
        If Not IsNothing(e.Argument) Then
            ' Types are compared exactly, so a subclass of these controls would not match any
            ' case.
            Select Case e.Argument.GetType
                Case GetType(ArcControl)
                    Dim myarg = CType(e.Argument, ArcControl)
                    ' The lambdas read myArgs.AddDeleteRecords when they run, so in this first
                    ' pass it is still Nothing.
                    splitAction = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
                Case GetType(EllipseControl)
                    Dim myarg = CType(e.Argument, EllipseControl)
                    splitAction = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
                Case GetType(List(Of EllipseControl))
                    Dim myarg = CType(e.Argument, List(Of EllipseControl))
                    splitAction = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
            End Select
        Else
            splitAction = AddressOf myArgs.GeneralSplitPolyLinesAction
        End If
        Dispatcher.Invoke(splitAction)

        ' Nothing was split, so the result is {False} and the completion handler records no undo
        ' step.
        If myArgs.RefreshEllipseSelection = False Then
            e.Result = New Object() {False}
            Exit Sub
        End If


        ' The arc count taken after the first pass; RunWorkerCompleted compares it with the count
        ' after the second pass.
        countAction = Sub() myArgs.Owner.GetArcControlCount(myArgs.CntPolyLines)
        Dispatcher.Invoke(countAction)
        ' Both branches pause 300 ms, so any count above 200 gets the same delay.
        If myArgs.CntPolyLines > 400 Then
            System.Threading.Thread.Sleep(300)
        ElseIf myArgs.CntPolyLines > 200 Then
            System.Threading.Thread.Sleep(300)
        End If

        Dim splitAction2 As System.Action = Nothing
        ' A fresh list is created before the second pass; its lambdas pick it up because they read
        ' the field at call time.
        myArgs.AddDeleteRecords = New List(Of Object)
        If Not IsNothing(e.Argument) Then
            Select Case e.Argument.GetType
                Case GetType(ArcControl)
                    Dim myarg = CType(e.Argument, ArcControl)
                    splitAction2 = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
                Case GetType(EllipseControl)
                    Dim myarg = CType(e.Argument, EllipseControl)
                    splitAction2 = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
                Case GetType(List(Of EllipseControl))
                    Dim myarg = CType(e.Argument, List(Of EllipseControl))
                    splitAction2 = Sub() myArgs.Owner.SplitPolyLines(myArgs.AddDeleteRecords, myarg)
            End Select
        Else
            splitAction2 = AddressOf myArgs.GeneralSplitPolyLinesAction2
        End If
        If Not IsNothing(splitAction2) Then
            Dispatcher.Invoke(splitAction2)
        End If

        ' Result layout {count after first pass, records} is what RunWorkerCompleted unpacks.
        e.Result = New Object() {myArgs.CntPolyLines, myArgs.AddDeleteRecords}
    End Sub

    ''' <summary>
    ''' Records a SplitArcsRecord for undo only when the run found a split and the arc count changed
    ''' between the passes. The completion steps always run, with or without a split.
    ''' </summary>
    Private Sub SplitArcsBW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SplitArcsBW.RunWorkerCompleted
        If Not (TypeOf e.Result(0) Is Boolean AndAlso e.Result(0) = False) Then
            If CType(e.Result(0), Integer) <> ArcsPanel.Children.Count Then
                Dim AddDeleteRecords As List(Of Object) = e.Result(1)
                UndoRedoManager.SetStateForUndoRedo(New SplitArcsRecord(AddDeleteRecords))
            End If
        End If

        ' SplitArcsBW is declared for Handles, so setting it to Nothing also detaches these
        ' handlers from the finished worker.
        SplitArcsBW = Nothing

        Call GlobalEventThingy.Raise_NodeMovingStopped_Event()
        MyBusyIndicator.IsBusy = False
        sw1.Stop()

        isSplittingArcs = False
    End Sub

    Private Sub ImageMap_SourceUpdated(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles ImageMap.SourceUpdated

    End Sub

#End Region

#Region "UndoReDo related"

    ''' <summary>
    ''' Intersection flags are refreshed only when UndoCount changed, that is, when a step was
    ''' actually undone. Every NodesPanel child is cast to EllipseControl.
    ''' </summary>
    Public Sub Undo()
        If isSplittingArcs Then Exit Sub
        Dim prevUndoCount = UndoRedoManager.UndoCount
        UndoRedoManager.Undo(1)
        If prevUndoCount <> UndoRedoManager.UndoCount Then
            For Each node In NodesPanel.Children
                DirectCast(node, EllipseControl).UpdateIsIntersectionStatus()
            Next

        End If
        Console.WriteLine("Plotter.Arcs.Count: " & Plotter.Arcs.Count)
        Console.WriteLine("Plotter.Nodes.Count: " & Plotter.Nodes.Count)
    End Sub

    ''' <summary>
    ''' Same as Undo, using RedoCount to detect that a redo happened.
    ''' </summary>
    Public Sub ReDo()
        If isSplittingArcs Then Exit Sub
        Dim prevRedoCount = UndoRedoManager.RedoCount
        UndoRedoManager.Redo(1)
        If prevRedoCount <> UndoRedoManager.RedoCount Then
            For Each node In NodesPanel.Children
                DirectCast(node, EllipseControl).UpdateIsIntersectionStatus()
            Next
        End If
    End Sub

    Public Sub ClearUndoRedo()
        UndoRedoManager.ClearStacks()
    End Sub

    ''' <summary>
    ''' Passes the manager's current state on as two flags, undo possible first and redo second.
    ''' </summary>
    Private Sub UndoRedoManager_EnableDisableUndoRedoFeature(sender As Object, e As EventArgs) Handles UndoRedoManager.EnableDisableUndoRedoFeature
        RaiseEvent EnableDisableUndoRedoFeature(UndoRedoManager.IsUndoPossible(), UndoRedoManager.IsRedoPossible())
    End Sub

    ''' <summary>
    ''' Returns {undo possible, redo possible}. New Boolean(1) {} is a two-element array of False,
    ''' used when there is no manager or a query throws.
    ''' </summary>
    Public Function GetUndoRedoStatus() As Boolean()
        Dim res As Boolean()

        Try
            If IsNothing(UndoRedoManager) Then
                Return New Boolean(1) {}
            Else
                res = {UndoRedoManager.IsUndoPossible(), UndoRedoManager.IsRedoPossible()}
            End If
        Catch ex As Exception
            res = New Boolean(1) {}
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Deletion through the manager can change which nodes intersect, so every node's status is
    ''' recomputed.
    ''' </summary>
    Private Sub UndoRedoManager_NodeOrArcDeleted() Handles UndoRedoManager.NodeOrArcDeleted
        For Each node In NodesPanel.Children
            DirectCast(node, EllipseControl).UpdateIsIntersectionStatus()
        Next
    End Sub

#End Region

#Region "WebService Methods"

    ''' <summary>
    ''' e.Argument is a local image path; only its file name is sent, along with the image bytes.
    ''' Failures put the exception text in e.Result instead of e.Error, and Abort is used because a
    ''' faulted client cannot be closed normally.
    ''' </summary>
    Private Sub bw_uploadmapimage_DoWork(sender As Object, e As DoWorkEventArgs) Handles bw_uploadmapimage.DoWork
        Dim filename = Path.GetFileName(CType(e.Argument, String))
        Dim bytes As Byte() = Imaging.ImageToByteArray(e.Argument)

        Dim apiClient = New ManagerApiSoapClient("ManagerApiSoap")



        Try
            e.Result = apiClient.SaveMapImage(GlobalFunctions.UserID, GlobalFunctions.PID, bytes, filename)
            apiClient.Close()
        Catch ex As Exception
            apiClient.Abort()
            e.Result = ex.ToString()
        End Try

    End Sub

    Private Sub bw_uploadmapimage_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bw_uploadmapimage.RunWorkerCompleted
        ' The flag is cleared only when the service answered True, so a failed upload is sent
        ' again at the next save.
        If IsNothing(e.Error) AndAlso True.Equals(e.Result) Then MapImageUpdated = False
    End Sub

    ''' <summary>
    ''' Each node gets exactly one subscription while it is in the panel, and ChildRemoved takes it
    ''' off. A node that comes back after being removed has its IsDeleted flag cleared and its icon
    ''' restored to NodeIconsPanel.
    ''' </summary>
    Private Sub NodesPanel_ChildAdded(child As DependencyObject) Handles NodesPanel.ChildAdded

        Dim elControl As EllipseControl = TryCast(child, EllipseControl)
        If Not IsNothing(elControl) Then
            AddHandler elControl.DeleteRequested, AddressOf EllipseControl_DeleteRequested
            AddHandler elControl.IsSavedChanged, AddressOf EllipseControl_IsSavedChanged

            If elControl.IsDeleted = True Then
                elControl.IsDeleted = False
                If Not IsNothing(elControl.MyNodeIconControl) Then
                    NodeIconsPanel.Children.Add(elControl.MyNodeIconControl)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Unsubscribes so a removed node no longer triggers deletes or unsaved notices, marks it
    ''' deleted and takes its icon off the icon panel.
    ''' </summary>
    Private Sub NodesPanel_ChildRemoved(child As DependencyObject) Handles NodesPanel.ChildRemoved
        Dim elControl As EllipseControl = TryCast(child, EllipseControl)
        If Not IsNothing(elControl) Then
            RemoveHandler elControl.DeleteRequested, AddressOf EllipseControl_DeleteRequested
            RemoveHandler elControl.IsSavedChanged, AddressOf EllipseControl_IsSavedChanged

            elControl.IsDeleted = True
            If Not IsNothing(elControl.MyNodeIconControl) Then
                NodeIconsPanel.Children.Remove(elControl.MyNodeIconControl)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clearing ZoomDir lets the scroll handlers drive translation again. The labels are swapped so
    ''' the busy indicator's later uses show the intersection message, not the loading one.
    ''' </summary>
    Private Sub ZoomControl1_ZoomAnimationFinished() Handles ZoomControl1.ZoomAnimationFinished

        ZoomDir = ""
        ZoomControlContentBase.Opacity = 1
        ImageBorder.Opacity = 1
        MyBusyIndicator.IsBusy = False
        lblBusyIsects.Visibility = Windows.Visibility.Visible
        lblBusyLoading.Visibility = Windows.Visibility.Collapsed

        GlobalFunctions.GlobalDisplaySettings.NodeVisibility = System.Windows.Visibility.Visible
        GlobalFunctions.GlobalDisplaySettings.ArcVisibility = System.Windows.Visibility.Visible
        ' Stops ZoomControl1_Loaded from running ZoomToFill again.
        HasZoomAnimated = True
    End Sub

    ''' <summary>
    ''' Subscribes the new arc. Arrow dashes are drawn at once if end caps are on globally or the
    ''' arc has its temporary direction arrow set.
    ''' </summary>
    Private Sub ArcsPanel_ChildAdded(child As System.Windows.DependencyObject) Handles ArcsPanel.ChildAdded

        Dim addedArc As ArcControl = TryCast(child, ArcControl)
        If Not IsNothing(addedArc) Then
            AddHandler addedArc.DeleteRequested, AddressOf ArcControl_DeleteRequested
            AddHandler addedArc.IsSavedChanged, AddressOf ArcControl_IsSavedChanged
            If GlobalDisplaySettings.PathShowEndCap OrElse addedArc.ShowDirectionArrowTemp Then
                addedArc.DrawArrowDashes()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Mirrors ArcsPanel_ChildAdded so a removed arc no longer reaches this panel.
    ''' </summary>
    Private Sub ArcsPanel_ChildRemoved(child As System.Windows.DependencyObject) Handles ArcsPanel.ChildRemoved
        Dim removedArc As ArcControl = TryCast(child, ArcControl)
        If Not IsNothing(removedArc) Then
            RemoveHandler removedArc.DeleteRequested, AddressOf ArcControl_DeleteRequested
            RemoveHandler removedArc.IsSavedChanged, AddressOf ArcControl_IsSavedChanged

        End If
    End Sub


    ''' <summary>
    ''' Only waypoints in a vertical-lift group need a confirmation. The label defaults to "an
    ''' elevator", becomes "an escalator", or becomes "a staircase" with its article changed.
    ''' Answering No closes the popup and keeps the node.
    ''' </summary>
    Private Sub EllipseControl_DeleteRequested(sender As EllipseControl)

        If sender.IsVerticalLift Then
            Dim strVerticalLift = "elevator"
            Dim article = "an "
            If sender.IsEscalator Then strVerticalLift = "escalator"
            If sender.IsStaircase Then
                strVerticalLift = "staircase"
                article = "a "
            End If

            If Xceed.Wpf.Toolkit.MessageBox.Show("The selected waypoint is part of " & article & strVerticalLift & " group" & _
                    " and will be removed from the associated " & strVerticalLift & " group if you continue." & vbCrLf & vbCrLf & _
                    "This action cannot be undone.  Do you want to continue?", _
                    "Confirm Delete Waypoint", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
                DeleteEllipseControl(sender)
            Else
                HideNodeInfoPopUpControl()
                Exit Sub
            End If
        Else
            DeleteEllipseControl(sender)
        End If

        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Arc deletes need no confirmation.
    ''' </summary>
    Private Sub ArcControl_DeleteRequested(sender As ArcControl)
        DeleteArcControl(sender)
        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Clears the arc selection after deleting, since its controls are gone.
    ''' </summary>
    Private Sub ArcControlCollection_DeleteRequested(sender As ArcControlCollection)

        DeleteArcControls(sender.MyList)

        HideNodeInfoPopUpControl()
        selectedArcs.Clear()
    End Sub

    ''' <summary>
    ''' Non-lift nodes do not affect the all* flags. Example: two elevators and one plain node give
    ''' "an elevator"; an elevator plus a staircase clear every flag and give "a vertical lift".
    ''' Cancelling returns before the selection is cleared.
    ''' </summary>
    Private Sub EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)

        Dim anyVertLift As Boolean = False
        Dim allElevators As Boolean = True
        Dim allEscalators As Boolean = True
        Dim allStairs As Boolean = True

        For i = sender.MyList.Count - 1 To 0 Step -1
            If sender.MyList(i).IsVerticalLift Then
                anyVertLift = True

                If Not sender.MyList(i).IsElevator Then
                    allElevators = False
                End If
                If Not sender.MyList(i).IsEscalator Then
                    allEscalators = False
                End If
                If Not sender.MyList(i).IsStaircase Then
                    allStairs = False
                End If
            End If
        Next
        If anyVertLift Then

            Dim strVerticalLift = "vertical lift"
            Dim article = "a "

            If allElevators Then
                strVerticalLift = "elevator"
                article = "an "
            End If
            If allEscalators Then
                strVerticalLift = "escalator"
                article = "an "
            End If
            If allStairs Then
                strVerticalLift = "staircase"
            End If
            If Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & article & strVerticalLift & " group" & _
                " and will be removed from the associated " & strVerticalLift & " group if you continue." & _
                vbCrLf & vbCrLf & _
                "This action cannot be undone.  Do you want to continue?", _
                "Confirm Delete", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning) <> MessageBoxResult.Yes Then
                Exit Sub
            End If
        End If

        DeleteEllipseControls(sender.MyList)

        selectedNodes.Clear()
        HideNodeInfoPopUpControl()
    End Sub

    ''' <summary>
    ''' Deletes a mixed selection inline and pushes one DeleteRecord so a single undo restores it
    ''' all. The confirmation wording follows the same rules as
    ''' EllipseControlCollection_DeleteRequested.
    ''' </summary>
    Private Sub NodeArcCollection_DeleteRequested(sender As NodeArcCollection)

        Dim myArcs As New List(Of Arc)
        Dim myEcs As New List(Of EllipseControl)
        Dim myAcs As New List(Of ArcControl)

        Dim allElevators As Boolean = True
        Dim allEscalators As Boolean = True
        Dim allStairs As Boolean = True
        Dim anyVertLift As Boolean = False
        For i = sender.ecList.Count - 1 To 0 Step -1
            If sender.ecList(i).IsVerticalLift Then
                anyVertLift = True

                If Not sender.ecList(i).IsElevator Then
                    allElevators = False
                End If
                If Not sender.ecList(i).IsEscalator Then
                    allEscalators = False
                End If
                If Not sender.ecList(i).IsStaircase Then
                    allStairs = False
                End If

            End If
        Next
        If anyVertLift Then
            Dim strVerticalLift = "vertical lift"
            Dim article = "a "
            If allElevators Then
                strVerticalLift = "elevator"
                article = "an "
            End If
            If allEscalators Then
                strVerticalLift = "escalator"
                article = "an "
            End If
            If allStairs Then
                strVerticalLift = "staircase"
            End If
            If Xceed.Wpf.Toolkit.MessageBox.Show("One or more selected waypoints are part of " & article & strVerticalLift & " group" & _
                " and will be removed from the associated " & strVerticalLift & " group if you continue." & _
                vbCrLf & vbCrLf & _
                "This action cannot be undone.  Do you want to continue?", _
                "Confirm Delete", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo, MessageBoxImage.Warning) <> MessageBoxResult.Yes Then
                Exit Sub
            End If
        End If

        'Delete Ellipse Controls
        For Each ec In sender.ecList

            ' Skips entries that are Nothing or already gone from the panel, so a control is never
            ' deleted twice.
            If IsNothing(ec) Then Continue For
            If NodesPanel.Children.Contains(ec) = False Then Continue For

            If ec.IsVerticalLift Then
                ' Finds this node's elevator entry by ID or by reference, deletes it, and stops at
                ' the first match in any group before clearing the lift flag.
                For i = CurrentlySelectedBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                    Dim vl = CurrentlySelectedBuilding.ElevatorGroups(i)
                    Dim bFound As Boolean = False
                    For j = vl.Elevators.Count - 1 To 0 Step -1
                        Dim el = vl.Elevators(j)
                        If el.EllipseControlTrueId = ec.ID OrElse el.TrueEllipseControl Is ec Then
                            el.DeleteThisElevator()
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then
                        Exit For
                    End If
                Next
                ec.IsVerticalLift = False
            End If
            myEcs.Add(ec)

            ' Each attached arc control goes with its node: its arcs are collected for undo and
            ' dropped from the plotter, and the control is removed and marked deleted.
            For i = ec.ArcControls.Count - 1 To 0 Step -1
                Dim ac = ec.ArcControls(i)
                For Each arcItem As Arc In ac.Arcs
                    myArcs.Add(arcItem)
                    Plotter.RemoveArc(arcItem, True)
                Next
                ArcsPanel.Children.Remove(ac)
                ac.IsDeleted = True
            Next
            Plotter.RemoveNode(ec.Node)
            NodesPanel.Children.Remove(ec)

        Next

        'Delete ArcControls
        For Each ac In sender.acList
            ' Arc controls already removed with their nodes above no longer appear in ArcsPanel,
            ' so they are skipped here.
            If IsNothing(ac) Then Continue For
            If ArcsPanel.Children.Contains(ac) = False Then Continue For

            myAcs.Add(ac)

            For Each arcItem As Arc In ac.Arcs
                ' The Contains check keeps an arc from being listed twice in the undo record.
                If Not myArcs.Contains(arcItem) Then
                    myArcs.Add(arcItem)
                End If
                Plotter.RemoveArc(arcItem, True)
            Next

            ArcsPanel.Children.Remove(ac)
            ac.IsDeleted = True
        Next

        ' myAcs holds only the arc controls from acList; arcs removed along with nodes are carried
        ' in myArcs.
        UndoRedoManager.SetStateForUndoRedo(New DeleteRecord(Me, myAcs, myEcs, myArcs))
        selectedNodes.Clear()
        selectedArcs.Clear()

        HideNodeInfoPopUpControl()


    End Sub

#Region "Zooming"
    ''' <summary>
    ''' ZoomDir stays set while DoEvents runs the pending zoom and scroll events, so the scroll
    ''' handlers do not overwrite the translation; it is cleared afterwards.
    ''' </summary>
    Public Sub ZoomIn()
        ZoomDir = "In"
        ZoomControl1.ZoomIn()
        DoEvents()
        ZoomDir = ""
    End Sub

    ''' <summary>
    ''' Same flag handling as ZoomIn, for zooming out.
    ''' </summary>
    Public Sub ZoomOut()
        ZoomDir = "Out"
        ZoomControl1.ZoomOut()
        DoEvents()
        ZoomDir = ""
    End Sub

#End Region

    ''' <summary>
    ''' On button release, restores the clip rectangle saved before clipping began.
    ''' </summary>
    Protected Overrides Sub OnPreviewMouseUp(e As System.Windows.Input.MouseButtonEventArgs)
        MyBase.OnPreviewMouseUp(e)
        If IsMouseClipped Then ClipCursor(PrevClipCursorRect)
    End Sub

    ''' <summary>
    ''' While a mouse button is held in Design, Eraser or SelectCursor mode, confines the cursor to
    ''' the visible part of the content. Moves over text, button or scroll chrome, or inside a
    ''' ScrollViewer, pass through unclipped.
    ''' </summary>
    Protected Overrides Sub OnPreviewMouseMove(e As System.Windows.Input.MouseEventArgs)

        Dim sv = CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()
        Dim allowedTypes As String() = {GetType(TextBlock).FullName, GetType(Microsoft.Windows.Themes.ButtonChrome).FullName, GetType(Microsoft.Windows.Themes.ScrollChrome).FullName, GetType(ScrollViewerEx).FullName}
        If allowedTypes.Contains(e.OriginalSource.GetType.FullName) OrElse Not IsNothing(sv) Then
            MyBase.OnPreviewMouseMove(e)
            Exit Sub
        End If

        ' While a file dialog is open, the clip and any selection or eraser box are dropped and
        ' the move is marked handled.
        If GlobalFunctions.IsOpenFileDialogOpen Then
            If IsMouseClipped Then ClipCursor(PrevClipCursorRect)
            SelectBox = Nothing
            EraserBox = Nothing

            e.Handled = True
            MyBase.OnPreviewMouseMove(e)
            Exit Sub
        End If

        MyBase.OnPreviewMouseMove(e)

        ' Exactly Ctrl or exactly Alt held alone skips clipping; other combinations still clip.
        If (e.LeftButton = Input.MouseButtonState.Pressed OrElse e.RightButton = Input.MouseButtonState.Pressed) AndAlso Input.Keyboard.Modifiers <> System.Windows.Input.ModifierKeys.Control AndAlso Input.Keyboard.Modifiers <> System.Windows.Input.ModifierKeys.Alt Then
            If GlobalDisplaySettings.Mode <> Action.Design AndAlso GlobalDisplaySettings.Mode <> Action.Eraser AndAlso GlobalDisplaySettings.Mode <> Action.SelectCursor Then
                Exit Sub
            End If
            Dim m_compositionTarget As PresentationSource = PresentationSource.FromVisual(Me)
            Dim dpiX As Double = m_compositionTarget.CompositionTarget.TransformToDevice.M11
            Dim dpiY As Double = m_compositionTarget.CompositionTarget.TransformToDevice.M22

            ' Clipping runs only at 1:1 device scale, where the device-independent sizes below
            ' equal screen pixels.
            If dpiX <> 1 OrElse dpiY <> 1 Then
                Exit Sub
            End If

            IsMouseClipped = True
            If IsMouseClipped Then
                Dim r As New RectStruct
                ' Captures the current clip before replacing it, so it can be restored later.
                GetClipCursor(r)

                Dim p_1 As Point = ZoomControl1.PointToScreen(New Point(0, 0))
                Dim p_2 As Point = ZoomControlContentBase.PointToScreen(New Point(0, 0))

                Dim P As Point
                ' Takes the further-right of the control's and content's screen origins for X,
                ' always with the content's Y. Example: content at X 300 and control at 100 give
                ' 300; content scrolled to X -50 gives 100.
                If p_2.X > p_1.X Then
                    P = p_2
                Else
                    P = New Point(p_1.X, p_2.Y)
                End If

                Dim contentWidth = CType(ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom, Integer)
                Dim contentHeight = CType(ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom, Integer)

                Dim sz1 As New Size(contentWidth, contentHeight)
                Dim sz2 As Size = ZoomControl1.ZContentPresenter.RenderSize

                ' Uses the render size only if it is smaller than the zoomed content in both
                ' dimensions. Example: content 2000x1500 and render 800x600 give 800x600.
                Dim sz As Size = If((sz2.Width < sz1.Width AndAlso sz2.Height < sz1.Height), sz2, sz1)

                ' A NaN Height means the horizontal bar is shown, so the height is capped at its
                ' top edge. Example: origin Y 100 and bar top 700 allow at most 600.
                If Double.IsNaN(ScrollViewer2.Height) Then
                    Dim p2 As Point = ScrollViewer2.PointToScreen(New Point(0, 0))
                    Dim diff = p2.Y - P.Y
                    If sz.Height > diff Then
                        sz = New Size(sz.Width, diff)
                    End If

                    If P.X < p2.X Then
                        P = New Point(p2.X, P.Y)
                    End If

                End If

                ' A NaN Width means the vertical bar is shown, so the width is capped at its left
                ' edge.
                If Double.IsNaN(ScrollViewer1.Width) Then

                    Dim p1 As Point = ScrollViewer1.PointToScreen(New Point(0, 0))
                    Dim diff = p1.X - P.X
                    If sz.Width > diff Then
                        sz = New Size(diff, sz.Height)
                    End If

                    If P.Y < p1.Y Then
                        P = New Point(P.X, p1.Y)
                    End If
                End If

                ' Half-pixel inset keeps the cursor just inside the content edges.
                P.Offset(0.5, 0.5)
                sz = New Size(sz.Width - 0.5, sz.Height - 0.5)
                Dim clipCursorRect As New Rect(P, sz)

                ' PrevClipCursorRect is overwritten only when empty, so later moves, whose
                ' GetClipCursor returns this control's own clip, keep the first saved rectangle
                ' for restoring.
                If Not IsNothing(PrevClipCursorRect) AndAlso Not PrevClipCursorRect.ToRectangle = Rect.Empty AndAlso PrevClipCursorRect.Equals(New RectStruct) = False Then
                Else
                    PrevClipCursorRect = r
                End If

                ClipCursor(clipCursorRect)
            End If
        Else
            ' No qualifying button is held, so any clip set earlier is released.
            If IsMouseClipped Then ClipCursor(PrevClipCursorRect)
        End If

    End Sub

#End Region

    Private Sub GraphPanel_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.LostFocus
    End Sub

    ''' <summary>
    ''' Unsaved notices are passed on only while DoMonitorBuildingFloorChanges is True.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(Saved As Boolean)
        If DoMonitorBuildingFloorChanges Then
            RaiseEvent IsSavedChanged(Saved)
        End If
    End Sub

    ''' <summary>
    ''' Always reports unsaved, whatever the node passes.
    ''' </summary>
    Private Sub EllipseControl_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(False)
    End Sub

    Private Sub ArcControl_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(False)
    End Sub

    ''' <summary>
    ''' Snapshots the manager's current IDs as the saved point for DoesUndoRedoIdsMatchLastSavedIds.
    ''' </summary>
    Public Sub SetLastSavedUndoRedoIds()
        UndoRedoManager.LastSavedIds = UndoRedoManager.CurrentIds
    End Sub

    ''' <summary>
    ''' True when the current IDs equal the saved snapshot, or when nothing was ever saved (both
    ''' saved IDs -1) and the stacks hold no undo and exactly one redo.
    ''' </summary>
    Public Function DoesUndoRedoIdsMatchLastSavedIds() As Boolean

        If UndoRedoManager.LastSavedIds(0) = UndoRedoManager.CurrentIds(0) AndAlso _
            UndoRedoManager.LastSavedIds(1) = UndoRedoManager.CurrentIds(1) Then
            Return True
        ElseIf UndoRedoManager.LastSavedIds(0) = -1 AndAlso _
            UndoRedoManager.LastSavedIds(1) = -1 AndAlso _
            UndoRedoManager.UndoCount = 0 AndAlso _
            UndoRedoManager.RedoCount = 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The popup belongs to the main window instance; setting its DataContext first binds it to the
    ''' given node or arc before it opens.
    ''' </summary>
    Private Sub ShowNodeInfoPopUpControl(ByVal source As Object)
        HomeWindow2.Instance.NodeInfoPopUpControl1.DataContext = source
        HomeWindow2.Instance.NodeInfoPopUpControl1.Show()

    End Sub

    Private Sub HideNodeInfoPopUpControl()
        HomeWindow2.Instance.NodeInfoPopUpControl1.Close()
    End Sub

    ''' <summary>
    ''' Lets the popup's delete path reuse the panel's collection delete, including clearing the
    ''' selection.
    ''' </summary>
    Private Sub NodeInfoPopUpControl1_ArcControlCollection_DeleteRequested(sender As ArcControlCollection)
        ArcControlCollection_DeleteRequested(sender)
    End Sub


End Class
