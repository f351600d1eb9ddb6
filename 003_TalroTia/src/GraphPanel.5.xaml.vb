' Finds arcs that cross other arcs and splits them, and keeps the route test, zoom control and
' scroll bars in step. SplitArcsBW_DoWork hands all work to the UI thread through
' Dispatcher.Invoke. There it asks IsThereALineToSplit whether a chosen arc crosses another arc at
' a point that is not yet a node; if so, SplitPolyLines fills a records list. RunWorkerCompleted
' turns those records into one undo record, clears the worker and busy flags, and raises
' NodeMovingStopped. Zoom events size the scroll grids and set the bar offsets from the pan, while
' user scrolls write the pan back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class GraphPanel
    Inherits UserControl


#Region "Variables"
    'Variables

#End Region

#Region "Splitting"

    ''' <summary>
    ''' Returns True when any arc on the ellipse crosses another arc on ArcsPanel at a new point.
    ''' Every arc is tested before the results are read.
    ''' </summary>
    Private Function IsThereALineToSplit(ByVal elControl As EllipseControl) As Boolean
        Dim b_List As New List(Of Boolean)

        For Index = elControl.ArcControls.Count - 1 To 0 Step -1
            b_List.Add(IsThereALineToSplit(elControl.ArcControls(Index)))
        Next

        For Each b In b_List
            If b = True Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Runs the same test over every arc of every ellipse in the list. An empty list, or ellipses
    ''' without arcs, gives False.
    ''' </summary>
    Private Function IsThereALineToSplit(ByVal EllipseControlList As List(Of EllipseControl)) As Boolean
        Dim b_List As New List(Of Boolean)

        For Index = EllipseControlList.Count - 1 To 0 Step -1
            For Index2 = EllipseControlList(Index).ArcControls.Count - 1 To 0 Step -1
                b_List.Add(IsThereALineToSplit(EllipseControlList(Index).ArcControls(Index2)))
            Next

        Next

        For Each b In b_List
            If b = True Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Tests one arc against every arc on ArcsPanel as straight segments between their first two
    ''' points. With no argument, the last child of ArcsPanel is tested. An empty panel or a deleted
    ''' arc gives False.
    ''' </summary>
    Private Function IsThereALineToSplit(Optional passedArcControl As ArcControl = Nothing) As Boolean

        If ArcsPanel.Children.Count = 0 Then Return False

        Dim AC_B As ArcControl = ArcsPanel.Children(ArcsPanel.Children.Count - 1)

        If Not IsNothing(passedArcControl) Then AC_B = passedArcControl

        If AC_B.IsDeleted = True Then Return False

        Dim AC_A As ArcControl

        For Index = ArcsPanel.Children.Count - 1 To 0 Step -1
            AC_A = ArcsPanel.Children(Index)

            ' Skips arcs whose Points compare equal to the tested arc's Points, which includes the
            ' tested arc itself.
            If AC_A.Points.Equals(AC_B.Points) = False Then
                ' Endpoints are rounded to whole pixels, so the crossing is computed on the
                ' rounded segments.
                Dim Pt1 As Point = New Point(Convert.ToInt32(AC_B.Points(0).X), Convert.ToInt32(AC_B.Points(0).Y))
                Dim Pt2 As Point = New Point(Convert.ToInt32(AC_B.Points(1).X), Convert.ToInt32(AC_B.Points(1).Y))
                Dim Pt3 As Point = New Point(Convert.ToInt32(AC_A.Points(0).X), Convert.ToInt32(AC_A.Points(0).Y))
                Dim Pt4 As Point = New Point(Convert.ToInt32(AC_A.Points(1).X), Convert.ToInt32(AC_A.Points(1).Y))

                Dim mua As Double, mub As Double
                Dim denom As Double, numera As Double, numerb As Double
                ' This is a parametric intersection: mua is the fraction along B (Pt1 to Pt2) and
                ' mub the fraction along A (Pt3 to Pt4). Example: B from (0,0) to (10,0) and A
                ' from (5,-5) to (5,5) give denom 100, numera 50 and numerb 50, so mua = mub =
                ' 0.5.
                denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
                numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
                numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
                ' Parallel segments give denom 0, so mua and mub become infinite or NaN. Both
                ' values fail the range test below, so parallel or collinear arcs never count as
                ' crossing.
                mua = numera / denom
                mub = numerb / denom

                Dim x As Double, y As Double, Pt3D As Node
                ' Fractions within 0 to 1, ends included, put the crossing on both segments. In
                ' the example, x = 0 + 0.5*10 = 5 and y = 0.
                If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
                    x = Pt1.X + mua * (Pt2.X - Pt1.X)
                    y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
                    Pt3D = New Node(x, y, 0)
                    Dim nodeTest = NoeudSousJacent(CInt(Pt3D.X), CInt(Pt3D.Y), 0.5)
                    ' A crossing counts only if it is not in Plotter.Nodes and NoeudSousJacent
                    ' finds nothing within 0.5 of it.
                    If Not Plotter.Nodes.Contains(Pt3D) AndAlso IsNothing(nodeTest) Then Return True
                End If
            End If
        Next


        Return False
    End Function
    ''' <summary>
    ''' These ByRef forms are the ones SplitArcsBW_DoWork calls. Each one sets result to what the
    ''' matching function returns.
    ''' </summary>
    Private Sub IsThereALineToSplit(ByRef result As Boolean, ByVal elControl As EllipseControl)
        Dim b_List As New List(Of Boolean)

        For Index = elControl.ArcControls.Count - 1 To 0 Step -1
            b_List.Add(IsThereALineToSplit(elControl.ArcControls(Index)))
        Next

        For Each b In b_List
            If b = True Then
                result = True
                Exit Sub
            End If
        Next

        result = False

    End Sub

    Private Sub IsThereALineToSplit(ByRef result As Boolean, ByVal EllipseControlList As List(Of EllipseControl))
        Dim b_List As New List(Of Boolean)

        For Index = EllipseControlList.Count - 1 To 0 Step -1
            For Index2 = EllipseControlList(Index).ArcControls.Count - 1 To 0 Step -1
                b_List.Add(IsThereALineToSplit(EllipseControlList(Index).ArcControls(Index2)))
            Next

        Next

        For Each b In b_List
            If b = True Then
                result = True
                Exit Sub
            End If
        Next

        result = False

    End Sub

    ''' <summary>
    ''' When passedArcControl is Nothing, it is passed on unchanged, so the last arc on ArcsPanel is
    ''' tested.
    ''' </summary>
    Private Sub IsThereALineToSplit(ByRef result As Boolean, Optional passedArcControl As ArcControl = Nothing)


        result = IsThereALineToSplit(passedArcControl)

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through the Dispatcher, since it reads and changes the panels. The
    ''' argument is the moved node, the moved nodes, the new path or Nothing (the last path).
    ''' </summary>
    Private Sub SplitArcsBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles SplitArcsBW.DoWork
        Dim found As Boolean, arg As Object = e.Argument, records As New List(Of Object)
        ' Stays True until RunWorkerCompleted clears it.
        isSplittingArcs = True
        ' The worker thread only waits on Invoke. The lambda fills found and records before
        ' e.Result is set.
        Dispatcher.Invoke(Sub()
                              Dim arcs As New List(Of ArcControl)
                              If TypeOf arg Is EllipseControl Then
                                  IsThereALineToSplit(found, CType(arg, EllipseControl))
                                  arcs.AddRange(arg.ArcControls)
                              ElseIf TypeOf arg Is List(Of EllipseControl) Then
                                  IsThereALineToSplit(found, CType(arg, List(Of EllipseControl)))
                                  CType(arg, List(Of EllipseControl)).ForEach(Sub(ec) arcs.AddRange(ec.ArcControls))
                              Else
                                  ' Both an ArcControl and Nothing reach this branch. CType of
                                  ' Nothing is Nothing, so for Nothing the last arc is tested, yet
                                  ' all arcs on ArcsPanel are then split.
                                  IsThereALineToSplit(found, CType(arg, ArcControl))
                                  arcs.AddRange(If(IsNothing(arg), ArcsPanel.Children.OfType(Of ArcControl), {CType(arg, ArcControl)}))
                              End If
                              ' The check only decides whether splitting happens. Once it finds a
                              ' crossing, every arc gathered above goes to SplitPolyLines.
                              If found Then arcs.ForEach(Sub(ac) SplitPolyLines(records, ac))
                          End Sub)
        e.Result = records
    End Sub

    ''' <summary>
    ''' One undo step covers every split made; clearing SplitArcsBW lets MouseUp raise
    ''' NodeMovingStopped itself again.
    ''' </summary>
    Private Sub SplitArcsBW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SplitArcsBW.RunWorkerCompleted
        ' AndAlso keeps e.Result from being read when e.Error is set. An empty records list stores
        ' no undo state.
        If IsNothing(e.Error) AndAlso CType(e.Result, List(Of Object)).Count > 0 Then UndoRedoManager.SetStateForUndoRedo(New SplitArcsRecord(e.Result))
        SplitArcsBW = Nothing
        MyBusyIndicator.IsBusy = False
        isSplittingArcs = False
        GlobalEventThingy.Raise_NodeMovingStopped_Event()
    End Sub

#End Region

#Region "Route test, zoom and scroll"
    Private Sub TglBtnRouteTest_Checked(sender As Object, e As RoutedEventArgs) Handles TglBtnRouteTest.Checked
        GlobalDisplaySettings.Mode = Action.Route
    End Sub

    ''' <summary>
    ''' Only a click on the button itself leaves Route mode; an uncheck made by another mode change
    ''' leaves the mode as it is.
    ''' </summary>
    Private Sub TglBtnRouteTest_Unchecked(sender As Object, e As RoutedEventArgs) Handles TglBtnRouteTest.Unchecked
        If TglBtnRouteTest.IsMouseOver Then GlobalDisplaySettings.Mode = Action.Design
    End Sub

    ''' <summary>
    ''' A left click makes the node the start, any other button the end; once both are set the A*
    ''' route between them is drawn on PathPanel.
    ''' </summary>
    Private Sub SetRouteEnd(ByVal ec As EllipseControl, ByVal isStart As Boolean)
        Dim old As EllipseControl = If(isStart, PathStartEllipse, PathEndEllipse)
        If Not IsNothing(old) Then old.ShowStartFlag = False : old.ShowEndFlag = False
        If isStart Then
            PathStartEllipse = ec : NDepart = ec.Node : ec.ShowStartFlag = True : StartFlagPosition = ec.Point : imgStartFlag.Visibility = Visibility.Visible
        Else
            PathEndEllipse = ec : NArrivee = ec.Node : ec.ShowEndFlag = True : EndFlagPosition = ec.Point : imgEndFlag.Visibility = Visibility.Visible
        End If
        ShowRoute()
    End Sub

    Private Sub ZoomControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles ZoomControl1.Loaded
        ' Loaded can fire again when the control re-enters the visual tree. HasLoaded limits
        ' ZoomToFill to the first time, so later loads keep the current zoom.
        If Not HasLoaded Then ZoomControl1.ZoomToFill()
        HasLoaded = True
    End Sub

    Private Sub ImageMap_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ImageMap.SizeChanged
        ZoomControlContentBase.HorizontalAlignment = HorizontalAlignment.Center
        ZoomControlContentBase.VerticalAlignment = VerticalAlignment.Center
    End Sub

    ''' <summary>
    ''' The plain wheel scrolls vertically and Shift+wheel horizontally; Ctrl+wheel is left to the
    ''' ZoomControl, and wheels over the scroll bars to them.
    ''' </summary>
    Private Sub ZoomControl1_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.PreviewMouseWheel
        If Not IsNothing(CType(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)()) Then Exit Sub
        ' Other modifier combinations, Ctrl included, leave the event unhandled, so the
        ' ZoomControl receives it.
        If Keyboard.Modifiers = ModifierKeys.Shift Then ScrollViewer2.SendMouseWheel(e) Else If Keyboard.Modifiers = ModifierKeys.None Then ScrollViewer1.SendMouseWheel(e)
    End Sub

    ''' <summary>
    ''' The scroll grids take the zoomed map's size and the offsets follow the pan, so offset =
    ''' -Translate; ZoomChanged is raised when the zoom itself changed.
    ''' </summary>
    Private Sub ZoomControl1_myevent() Handles ZoomControl1.myevent
        ' Example: content 500 high at zoom 2 makes the grid 1000 high, and a TranslateY of -300
        ' scrolls the bar to 300.
        VertScrollGrid.Height = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom
        HorScrollGrid.Width = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom
        ScrollViewer1.ScrollToVerticalOffset(-ZoomControl1.TranslateY)
        ScrollViewer2.ScrollToHorizontalOffset(-ZoomControl1.TranslateX)
        ' PrevZoom is updated after the test, so panning alone never raises ZoomChanged.
        If ZoomControl1.Zoom <> PrevZoom Then RaiseEvent ZoomChanged(ZoomControl1.Zoom)
        PrevZoom = ZoomControl1.Zoom
    End Sub

    ''' <summary>
    ''' Only a scroll the view did not ask for (the offset differs from -Translate as the bar can
    ''' show it) pans the map; size changes never do.
    ''' </summary>
    Private Sub ScrollViewer1_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer1.ScrollChanged
        ' The clamp matches what the bar can show. With TranslateY 50 the expected offset is
        ' max(0, -50) = 0, so a bar at 0 is not taken as a user scroll and the map is not snapped
        ' back to TranslateY 0. A nonzero extent change means a zoom resized the grid.
        If e.ExtentHeightChange = 0 AndAlso e.VerticalOffset <> Math.Max(0, Math.Min(-ZoomControl1.TranslateY, ScrollViewer1.ScrollableHeight)) Then ZoomControl1.TranslateY = -e.VerticalOffset
    End Sub

    Private Sub ScrollViewer2_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer2.ScrollChanged
        ' Applies the same rule horizontally, using ExtentWidthChange, HorizontalOffset and
        ' TranslateX.
        If e.ExtentWidthChange = 0 AndAlso e.HorizontalOffset <> Math.Max(0, Math.Min(-ZoomControl1.TranslateX, ScrollViewer2.ScrollableWidth)) Then ZoomControl1.TranslateX = -e.HorizontalOffset
    End Sub
#End Region

End Class
