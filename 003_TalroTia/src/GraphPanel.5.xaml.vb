Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class GraphPanel
    Inherits UserControl


#Region "Variables"
    'Variables

#End Region

#Region "Validation"


    ''' <summary>
    ''' Returns where segment a crosses segment b, or (NaN, NaN) when they do not cross within both
    ''' segments. Coordinates are rounded to whole units first, the same way IsThereALineToSplit
    ''' rounds them.
    ''' </summary>
    Private Function GetIntersectingPoint(ByVal aPnt1 As Point, ByVal aPnt2 As Point,
ByVal bPnt1 As Point, ByVal bPnt2 As Point) As Point
        Dim Pt1 As Point = New Point(Convert.ToInt32(aPnt1.X), Convert.ToInt32(aPnt1.Y))
        Dim Pt2 As Point = New Point(Convert.ToInt32(aPnt2.X), Convert.ToInt32(aPnt2.Y))
        Dim Pt3 As Point = New Point(Convert.ToInt32(bPnt1.X), Convert.ToInt32(bPnt1.Y))
        Dim Pt4 As Point = New Point(Convert.ToInt32(bPnt2.X), Convert.ToInt32(bPnt2.Y))

        Dim mua As Double, mub As Double
        Dim denom As Double, numera As Double, numerb As Double
        ' Example: a = (0,0)-(10,10) and b = (0,10)-(10,0) give denom = -200 and numera = numerb =
        ' -100, so mua = mub = 0.5 and the result is (5,5).
        denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
        numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
        numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
        ' Parallel or collinear segments give denom = 0, so mua and mub become NaN or Infinity.
        ' Both fail the range test below, which returns the NaN point.
        mua = numera / denom
        mub = numerb / denom


        Dim x As Double, y As Double, Pt3D As Point
        ' Requiring mua and mub to be in 0..1 keeps the crossing on both segments rather than on
        ' the lines that extend them.
        If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
            x = Pt1.X + mua * (Pt2.X - Pt1.X)
            y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
            Pt3D = New Point(x, y)
            Return Pt3D
        End If
        Pt3D = New Point(Double.NaN, Double.NaN)

        Return Pt3D
    End Function

    ''' <summary>
    ''' Moves past a, away from b, by distance units. Example: a = (10,0), b = (0,0) and distance 5
    ''' give (15,0).
    ''' </summary>
    Private Function GetExtendedPoint(a As Vector2, b As Vector2, distance As Integer) As Vector2
        Dim AB As Vector2 = a - b
        Return a + AB.UnitVector * distance
    End Function
#End Region

#Region "Splitting"

    ''' <summary>
    ''' Replaces AC with two arcs, AC's start to EC and EC to AC's end, after moving EC onto
    ''' SplitPoint. isSplittingArcs stays True only while this runs and is cleared on every exit
    ''' path.
    ''' </summary>
    Private Sub SplitPolyLineAtPoint(ByVal AC As ArcControl, ByVal EC As EllipseControl, ByVal SplitPoint As Point, Optional ByVal Records As List(Of Object) = Nothing)
        isSplittingArcs = True
        Dim UndoList = New List(Of Object)
        Dim NewArcControl1 As ArcControl
        Dim NewArcControl2 As ArcControl
        Dim OldArcsList1 As New List(Of Arc)
        Dim OldACList As New List(Of ArcControl)
        Dim NewACList As New List(Of ArcControl)
        Dim Diff As Vector = SplitPoint - EC.Point

        ' The move is recorded first, so the undo list holds the move, then both adds, then the
        ' delete.
        UndoList.Add(New MoveRecord(Diff.X, Diff.Y, EC))
        EC.X += Diff.X : EC.Y += Diff.Y
        EC.UpdateNodePos()

        Dim EC_Start = AC.EllipseEx_Start
        Dim EC_End = AC.EllipseEx_End
        Dim EC_Split = EC

        'Fill in the Lists with the Arcs to delete/disconnect:
        For Each NA In AC.Arcs
            OldArcsList1.Add(NA)
        Next
        OldACList.Add(AC)

        Dim PC1 As New Media.PointCollection
        Dim EP1_Start, EP1_End As Point
        Dim EN1_Start, EN1_End As Node

        EP1_Start = EC_Start.Point : EN1_Start = EC_Start.Node
        EP1_End = EC_Split.Point : EN1_End = EC_Split.Node


        PC1.Add(EP1_Start)
        PC1.Add(EP1_End)


        NewArcControl1 = AddArcControl(PC1, Colors.PowderBlue, Colors.Black, AC.IsTwoWay, EC_Start, EC_Split, False, False)

        ' If the first arc cannot be made, EC goes back to where it was and no undo state is
        ' registered.
        If IsNothing(NewArcControl1) Then
            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            isSplittingArcs = False
            Exit Sub
        Else
            NewArcControl1.Weight = AC.Weight
            NewArcControl1.DisplayName = AC.DisplayName
            UndoList.Add(New AddRecord(Me, NewArcControl1, NewArcControl1.Arcs))
            NewACList.Add(NewArcControl1)

            EC_Start.AddArcControl(NewArcControl1)
            EC_Split.AddArcControl(NewArcControl1)
        End If

        Dim PC2 As New Media.PointCollection
        Dim EP2_Start, EP2_End As Point

        EP2_Start = EC_Split.Point
        EP2_End = EC_End.Point

        PC2.Add(EP2_Start)
        PC2.Add(EP2_End)


        NewArcControl2 = AddArcControl(PC2, Colors.PowderBlue, Colors.Black, AC.IsTwoWay, EC_Split, EC_End, False, False)

        ' If the second arc fails, the first one is taken off its nodes and the plotter and EC is
        ' moved back. The original AC is still attached at this point.
        If IsNothing(NewArcControl2) Then
            EC_Start.ArcControls.Remove(NewArcControl1)
            EC_End.ArcControls.Remove(NewArcControl1)
            EC_Split.ArcControls.Remove(NewArcControl1)

            For Each na In NewArcControl1.Arcs
                Plotter.RemoveArc(na)
            Next

            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            isSplittingArcs = False
            Exit Sub
        Else
            NewArcControl2.Weight = AC.Weight
            NewArcControl2.DisplayName = AC.DisplayName

            ' AC is detached only after both new arcs exist, so a failed split leaves the original
            ' line connected.
            EC_Start.ArcControls.Remove(AC)
            EC_End.ArcControls.Remove(AC)
            EC_Split.ArcControls.Remove(AC)

            UndoList.Add(New AddRecord(Me, NewArcControl2, NewArcControl2.Arcs))
            NewACList.Add(NewArcControl2)

            EC_Split.AddArcControl(NewArcControl2)
            EC_End.AddArcControl(NewArcControl2)
        End If

        For Each na In OldArcsList1
            Plotter.RemoveArc(na)
        Next

        For Each oldAC In OldACList
            ArcsPanel.Children.Remove(oldAC)
            oldAC.IsDeleted = True
            Dim OldList = New List(Of Arc)
            For Each Arfefe In oldAC.Arcs
                OldList.Add(Arfefe)
            Next
            UndoList.Add(New DeleteRecord(Me, oldAC, OldList))
        Next

        For Each newAC In NewACList
            ArcsPanel.Children.Add(newAC)
        Next

        ' The undo state is registered only after the whole split succeeds.
        If IsNothing(Records) Then UndoRedoManager.SetStateForUndoRedo(New SplitArcsRecord(UndoList)) Else Records.AddRange(UndoList)
        isSplittingArcs = False


    End Sub

    Private Function IsThereALineToSplit(ByVal elControl As EllipseControl) As Boolean
        ' Every arc attached to the node is tested before any result is read.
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

    Private Function IsThereALineToSplit(Optional passedArcControl As ArcControl = Nothing) As Boolean

        If ArcsPanel.Children.Count = 0 Then Return False

        ' With no argument, the last child of ArcsPanel is tested. Every child is cast to
        ' ArcControl.
        Dim AC_B As ArcControl = ArcsPanel.Children(ArcsPanel.Children.Count - 1)

        If Not IsNothing(passedArcControl) Then AC_B = passedArcControl

        If AC_B.IsDeleted = True Then Return False

        Dim AC_A As ArcControl

        For Index = ArcsPanel.Children.Count - 1 To 0 Step -1
            AC_A = ArcsPanel.Children(Index)

            ' Skips the control whose points equal AC_B's, so a line is not tested against itself.
            If AC_A.Points.Equals(AC_B.Points) = False Then
                Dim Pt1 As Point = New Point(Convert.ToInt32(AC_B.Points(0).X), Convert.ToInt32(AC_B.Points(0).Y))
                Dim Pt2 As Point = New Point(Convert.ToInt32(AC_B.Points(1).X), Convert.ToInt32(AC_B.Points(1).Y))
                Dim Pt3 As Point = New Point(Convert.ToInt32(AC_A.Points(0).X), Convert.ToInt32(AC_A.Points(0).Y))
                Dim Pt4 As Point = New Point(Convert.ToInt32(AC_A.Points(1).X), Convert.ToInt32(AC_A.Points(1).Y))

                Dim mua As Double, mub As Double
                Dim denom As Double, numera As Double, numerb As Double
                denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
                numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
                numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
                mua = numera / denom
                mub = numerb / denom

                Dim x As Double, y As Double, Pt3D As Node
                If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
                    x = Pt1.X + mua * (Pt2.X - Pt1.X)
                    y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
                    Pt3D = New Node(x, y, 0)
                    Dim nodeTest = NoeudSousJacent(CInt(Pt3D.X), CInt(Pt3D.Y), 0.5)
                    ' A crossing counts only when no node is already there, so lines that merely
                    ' share an endpoint node are not reported.
                    If Not Plotter.Nodes.Contains(Pt3D) AndAlso IsNothing(nodeTest) Then Return True
                End If
            End If
        Next


        Return False
    End Function
    ''' <summary>
    ''' These ByRef overloads give the same answers as the function overloads, written into result.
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

    Private Sub IsThereALineToSplit(ByRef result As Boolean, Optional passedArcControl As ArcControl = Nothing)


        result = IsThereALineToSplit(passedArcControl)

    End Sub

    ''' <summary>
    ''' Splits AC and the first other path it crosses at a new node there, then goes on with the
    ''' pieces; crossings at or next to an end point are left alone.
    ''' </summary>
    Private Sub SplitCrossingArcs(ByVal AC As ArcControl, ByVal Records As List(Of Object))
        If AC.IsDeleted OrElse Not ArcsPanel.Children.Contains(AC) Then Exit Sub
        For Each other As ArcControl In ArcsPanel.Children.OfType(Of ArcControl).ToList
            Dim ip As Point = GetIntersectingPoint(AC.Points(0), AC.Points(1), other.Points(0), other.Points(1))
            If other Is AC OrElse Double.IsNaN(ip.X) OrElse {AC.Points(0), AC.Points(1), other.Points(0), other.Points(1)}.Any(Function(p) (p - ip).Length < 1) Then Continue For
            Dim EC As EllipseControl = AddNodeControl(NodesPanel, New Node(ip.X, ip.Y, 0), Colors.Black)
            If IsNothing(EC) Then Continue For
            Records.Add(New AddRecord(Me, EC, True))
            SplitPolyLineAtPoint(AC, EC, ip, Records)
            SplitPolyLineAtPoint(other, EC, ip, Records)
            For Each piece In EC.ArcControls.ToList
                SplitCrossingArcs(piece, Records)
            Next
            Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through the Dispatcher, since it reads and changes the panels. The
    ''' argument is the moved node, the moved nodes, the new path or Nothing (the last path).
    ''' </summary>
    Private Sub SplitArcsBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles SplitArcsBW.DoWork
        Dim found As Boolean, arg As Object = e.Argument, records As New List(Of Object)
        isSplittingArcs = True
        Dispatcher.Invoke(Sub()
                              Dim arcs As New List(Of ArcControl)
                              If TypeOf arg Is EllipseControl Then
                                  IsThereALineToSplit(found, CType(arg, EllipseControl))
                                  arcs.AddRange(arg.ArcControls)
                              ElseIf TypeOf arg Is List(Of EllipseControl) Then
                                  IsThereALineToSplit(found, CType(arg, List(Of EllipseControl)))
                                  CType(arg, List(Of EllipseControl)).ForEach(Sub(ec) arcs.AddRange(ec.ArcControls))
                              Else
                                  IsThereALineToSplit(found, CType(arg, ArcControl))
                                  arcs.AddRange(If(IsNothing(arg), ArcsPanel.Children.OfType(Of ArcControl), {CType(arg, ArcControl)}))
                              End If
                              If found Then arcs.ForEach(Sub(ac) SplitCrossingArcs(ac, records))
                          End Sub)
        e.Result = records
    End Sub

    ''' <summary>
    ''' One undo step covers every split made; clearing SplitArcsBW lets MouseUp raise
    ''' NodeMovingStopped itself again.
    ''' </summary>
    Private Sub SplitArcsBW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles SplitArcsBW.RunWorkerCompleted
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
        PathPanel.Children.Clear()
        If IsNothing(NDepart) OrElse IsNothing(NArrivee) Then Exit Sub
        Dim Chemin() As Node = GetPath(AE, NDepart, NArrivee)
        If IsNothing(Chemin) Then
            Xceed.Wpf.Toolkit.MessageBox.Show("No Possible Route Was Found!", "Route Not Found", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        Dim route As New Polyline With {.Points = New PointCollection(Chemin.Select(Function(n) n.ToPoint)), .StrokeLineJoin = PenLineJoin.Round}
        route.SetBinding(Shape.StrokeProperty, "BindableDisplaySettings.RouteColor")
        route.SetBinding(Shape.StrokeThicknessProperty, "BindableDisplaySettings.RouteWidth")
        PathPanel.Children.Add(route)
    End Sub

    Private Sub ZoomControl1_Loaded(sender As Object, e As RoutedEventArgs) Handles ZoomControl1.Loaded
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
        If Keyboard.Modifiers = ModifierKeys.Shift Then ScrollViewer2.SendMouseWheel(e) Else If Keyboard.Modifiers = ModifierKeys.None Then ScrollViewer1.SendMouseWheel(e)
    End Sub

    ''' <summary>
    ''' The scroll grids take the zoomed map's size and the offsets follow the pan, so offset =
    ''' -Translate; ZoomChanged is raised when the zoom itself changed.
    ''' </summary>
    Private Sub ZoomControl1_myevent() Handles ZoomControl1.myevent
        VertScrollGrid.Height = ZoomControl1.ZContentPresenter.ContentSize.Height * ZoomControl1.Zoom
        HorScrollGrid.Width = ZoomControl1.ZContentPresenter.ContentSize.Width * ZoomControl1.Zoom
        ScrollViewer1.ScrollToVerticalOffset(-ZoomControl1.TranslateY)
        ScrollViewer2.ScrollToHorizontalOffset(-ZoomControl1.TranslateX)
        If ZoomControl1.Zoom <> PrevZoom Then RaiseEvent ZoomChanged(ZoomControl1.Zoom)
        PrevZoom = ZoomControl1.Zoom
    End Sub

    ''' <summary>
    ''' Only a scroll the view did not ask for (the offset differs from -Translate as the bar can
    ''' show it) pans the map; size changes never do.
    ''' </summary>
    Private Sub ScrollViewer1_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer1.ScrollChanged
        If e.ExtentHeightChange = 0 AndAlso e.VerticalOffset <> Math.Max(0, Math.Min(-ZoomControl1.TranslateY, ScrollViewer1.ScrollableHeight)) Then ZoomControl1.TranslateY = -e.VerticalOffset
    End Sub

    Private Sub ScrollViewer2_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewer2.ScrollChanged
        If e.ExtentWidthChange = 0 AndAlso e.HorizontalOffset <> Math.Max(0, Math.Min(-ZoomControl1.TranslateX, ScrollViewer2.ScrollableWidth)) Then ZoomControl1.TranslateX = -e.HorizontalOffset
    End Sub
#End Region

End Class
