' GraphPanel members both editors share (linked into SynoRia): node and arc controls, the dashed preview line, angle snapping, crossing splits and the route test's drawing.
Partial Class GraphPanel
    ''' <summary>
    ''' Numbers each node control this panel adds outside TempPanel, so each one gets a ChildID one
    ''' higher than the last; the two reused TempPanel spots never take or advance it.
    ''' </summary>
    Private NextChildID As Integer
    ''' <summary>
    ''' Set to True only by SplitPolyLines when it is called without a record list and finds a
    ''' crossing it would split; nothing in this file sets it back to False, so it has to be False
    ''' before such a check for the result to mean anything.
    ''' </summary>
    Private SplitFound As Boolean

    Public Function AddNodeControl(ByVal Parent As Panel, ByVal N As Node, ByVal NodeColor As Color, Optional ByVal ShowStartFlag As Boolean = False, Optional ByVal ShowEndFlag As Boolean = False, Optional ByVal ShowBorder As Boolean = True) As EllipseControl
        Dim spot As EllipseControl
        ' TempPanel reuses its two preview spots (tempSpot2 for an end flag, tempSpot1 otherwise)
        ' and never registers them with the Plotter, so a preview never changes the graph.
        If Parent Is TempPanel Then
            spot = If(ShowEndFlag, tempSpot2, tempSpot1)
            spot.Fill = New SolidColorBrush(NodeColor)
            spot.Visibility = Visibility.Visible
        Else
            ' If the Plotter refuses the node, no control is made and Nothing is returned, so
            ' callers must check the result, as SplitPolyLines does.
            If Not Plotter.AddNode(N) Then Return Nothing
            ' Takes the floor number from ParentFloor when there is one, else this panel's own
            ' FloorNumber.
            spot = New EllipseControl With {.Node = N, .Plotter = Plotter, .ParentGraphPanel = Me, .FloorNumber = If(ParentFloor?.FloorNumber, FloorNumber), .ChildID = NextChildID}
            NextChildID += 1
            Parent.Children.Add(spot)
        End If
        ' Canvas.Left and Canvas.Top follow the spot's own X and Y, so setting X and Y below is
        ' enough to move it.
        spot.SetBinding(Canvas.LeftProperty, New Binding("X") With {.Source = spot})
        spot.SetBinding(Canvas.TopProperty, New Binding("Y") With {.Source = spot})
        spot.ShowStartFlag = ShowStartFlag
        spot.ShowEndFlag = ShowEndFlag
        spot.ShowBorder = ShowBorder
        ' Puts the ellipse's centre on the node: with NodeSize 10 and a node at X 100, X becomes
        ' 95.
        spot.X = N.X - GlobalDisplaySettings.NodeSize / 2
        spot.Y = N.Y - GlobalDisplaySettings.NodeSize / 2
        Return spot
    End Function

    Public Function AddArcControl(ByVal points As PointCollection, ByVal fillColor As Color, ByVal OutlineColor As Color, ByVal IsTwoWay As Boolean, ByVal EllipseEx_Start As EllipseControl, ByVal EllipseEx_End As EllipseControl, Optional ByVal DoAddToParent As Boolean = True, Optional ByVal IsSaved As Boolean = False) As ArcControl
        ' Both ends must already be nodes in the Plotter at these exact points, or no control is
        ' made; only the first two points are read.
        Dim Node_1 As Node = Plotter.getNode(points(0).X, points(0).Y)
        Dim Node_2 As Node = Plotter.getNode(points(1).X, points(1).Y)
        If IsNothing(Node_1) OrElse IsNothing(Node_2) Then Return Nothing
        Dim ac As New ArcControl With {.IsTwoWay = IsTwoWay, .Plotter = Plotter, .EllipseEx_Start = EllipseEx_Start, .EllipseEx_End = EllipseEx_End}
        ' These three paths have no Source, so they resolve against the DataContext the control
        ' inherits once it is in the tree.
        ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        ac.SetBinding(ArcControl.ShadowColorBrushProperty, "BindableDisplaySettings.PathBorderColorBrush")
        ac.SetBinding(ArcControl.StrokeThicknessProperty, "BindableDisplaySettings.PathWidth")
        ' Point1 and Point2 are bound to the end ellipses, so the drawn arc follows when either
        ' node moves.
        ac.SetBinding(ArcControl.Point1Property, New Binding("Point") With {.Source = EllipseEx_Start})
        ac.SetBinding(ArcControl.Point2Property, New Binding("Point") With {.Source = EllipseEx_End})
        If IsTwoWay Then
            ' A two-way control holds all the arcs AddAndReturn2Arcs returns, and a one-way
            ' control holds the single arc from Node_1 to Node_2.
            ac.Arcs.AddRange(Plotter.AddAndReturn2Arcs(Node_1, Node_2, ac.Weight))
        Else
            ac.Arcs.Add(Plotter.AddArc(Node_1, Node_2, ac.Weight))
        End If
        ' Each graph arc points back at its control, which is how code holding an Arc finds what
        ' is drawn for it.
        For Each a As Arc In ac.Arcs
            a.ArcControl = ac
        Next
        ac.IsSaved = IsSaved
        ' SplitPolyLineAtPoint passes False here and adds the pieces to ArcsPanel itself, only
        ' after both pieces exist and the old path is gone.
        If DoAddToParent Then ArcsPanel.Children.Add(ac)
        Return ac
    End Function

    Private Sub showDashLine(ByVal points As PointCollection)
        dashLine.Points = points
        dashLine.Stroke = Brushes.Black
        ' Gives dashes 4 stroke widths long with gaps of 2.
        dashLine.StrokeDashArray = New DoubleCollection({4, 2})
        dashLine.Visibility = Visibility.Visible
    End Sub

    Private Sub hideDashLine()
        dashLine.Visibility = Visibility.Hidden
    End Sub

#Region "Snapping"


    'Angle is in degrees
    Private Function SnapToAngle(ByVal n1 As Node, ByVal n2 As Node, ByVal Angle As Double) As Node
        Dim p1 = New CAD.UnitPoint(n1.X, n1.Y)
        Dim p2 = New CAD.UnitPoint(n2.X, n2.Y)

        ' The snapped node is new and not added to the Plotter; if OrthoPointD throws, Nothing is
        ' returned, so callers must check for it.
        Try
            Dim OP = CAD.HitUtil.OrthoPointD(p1, p2, Angle)
            Dim n As Node = New Node(OP.X, OP.Y, 0)
            Return n
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

#Region "Validation"


    Private Function GetIntersectingPoint(ByVal aPnt1 As Point, ByVal aPnt2 As Point,
ByVal bPnt1 As Point, ByVal bPnt2 As Point) As Point
        ' Rounds every coordinate to a whole number first; Convert.ToInt32 rounds halves to even
        ' (2.5 gives 2 and 3.5 gives 4) and throws an OverflowException outside the Int32 range.
        Dim Pt1 As Point = New Point(Convert.ToInt32(aPnt1.X), Convert.ToInt32(aPnt1.Y))
        Dim Pt2 As Point = New Point(Convert.ToInt32(aPnt2.X), Convert.ToInt32(aPnt2.Y))
        Dim Pt3 As Point = New Point(Convert.ToInt32(bPnt1.X), Convert.ToInt32(bPnt1.Y))
        Dim Pt4 As Point = New Point(Convert.ToInt32(bPnt2.X), Convert.ToInt32(bPnt2.Y))

        Dim mua As Double, mub As Double
        Dim denom As Double, numera As Double, numerb As Double
        ' For parallel or collinear segments denom is 0, so the Double division gives NaN or
        ' infinity and the range test below fails, which returns the NaN point.
        denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
        numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
        numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
        mua = numera / denom
        mub = numerb / denom


        Dim x As Double, y As Double, Pt3D As Point
        ' Both segments must contain the point, ends included. For example, (0,0)-(10,0) and
        ' (5,-5)-(5,5) give denom 100, numera 50 and numerb 50, so mua and mub are both 0.5 and
        ' the result is (5,0).
        If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
            x = Pt1.X + mua * (Pt2.X - Pt1.X)
            y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
            Pt3D = New Point(x, y)
            Return Pt3D
        End If
        ' NaN marks "no crossing"; callers test it with Double.IsNaN, because a comparison with
        ' NaN is always False.
        Pt3D = New Point(Double.NaN, Double.NaN)

        Return Pt3D
    End Function

    ''' <summary>
    ''' Moves from a toward b by distance units (the - operator gives b minus a). Example: a = (10,0),
    ''' b = (0,0) and distance 5 give (5,0).
    ''' </summary>
    Private Function GetExtendedPoint(a As Vector2, b As Vector2, distance As Double) As Vector2
        Dim AB As Vector2 = a - b
        Return a + AB.UnitVector * distance
    End Function
#End Region

#Region "Splitting"
    ''' <summary>
    ''' Replaces AC with two arcs, AC's start to EC and EC to AC's end, after moving EC onto
    ''' SplitPoint. isSplittingArcs stays True only while this runs and is cleared on every exit
    ''' path, unless Records is given: the split worker that passes it clears it when done.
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

        ' The move record comes first in UndoList, ahead of the add and delete records.
        UndoList.Add(New MoveRecord(Diff.X, Diff.Y, EC))
        EC.X += Diff.X : EC.Y += Diff.Y
        EC.UpdateNodePos()

        Dim EC_Start = AC.EllipseEx_Start
        Dim EC_End = AC.EllipseEx_End
        Dim EC_Split = EC

        'Fill in the Lists with the Arcs to delete/disconnect:
        For Each NA In AC.Arcs
            ' The old arcs are copied now and removed from the Plotter only after both new pieces
            ' exist, so a failed split leaves the old path in the graph.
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


        ' The first piece runs from AC's start to the split node, keeps AC's direction and stays
        ' out of ArcsPanel for now.
        NewArcControl1 = AddArcControl(PC1, Colors.PowderBlue, Colors.Black, AC.IsTwoWay, EC_Start, EC_Split, False, False)

        If IsNothing(NewArcControl1) Then
            ' The first piece failed, so EC is moved back and nothing has been recorded; with
            ' Records given, the flag is left for the caller to clear.
            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            If IsNothing(Records) Then isSplittingArcs = False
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

        If IsNothing(NewArcControl2) Then
            ' Undoes the first piece by hand: it was never put in ArcsPanel, so detaching it from
            ' the ellipses and removing its arcs from the Plotter is all that is left to do.
            EC_Start.ArcControls.Remove(NewArcControl1)
            EC_End.ArcControls.Remove(NewArcControl1)
            EC_Split.ArcControls.Remove(NewArcControl1)

            For Each na In NewArcControl1.Arcs
                Plotter.RemoveArc(na)
            Next

            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            If IsNothing(Records) Then isSplittingArcs = False
            Exit Sub
        Else
            NewArcControl2.Weight = AC.Weight
            NewArcControl2.DisplayName = AC.DisplayName

            ' AC is detached from all three ellipses before the second piece is linked, so
            ' EC_Split ends up holding only the new pieces.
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
            ' IsDeleted lets SplitPolyLines skip this control even if some list still holds it.
            oldAC.IsDeleted = True
            Dim OldList = New List(Of Arc)
            For Each oldArc In oldAC.Arcs
                OldList.Add(oldArc)
            Next
            ' The delete record keeps its own copy of the old arcs.
            UndoList.Add(New DeleteRecord(Me, oldAC, OldList))
        Next

        For Each newAC In NewACList
            ArcsPanel.Children.Add(newAC)
        Next

        ' Called on its own, the split becomes one undo step; called from SplitPolyLines, its
        ' records join the caller's list, which becomes a single step there.
        If IsNothing(Records) Then UndoRedoManager.SetStateForUndoRedo(New SplitArcsRecord(UndoList)) Else Records.AddRange(UndoList)
        If IsNothing(Records) Then isSplittingArcs = False


    End Sub

    ''' <summary>
    ''' Splits AC and the first other path it crosses at a new node there, then goes on with the
    ''' pieces; crossings at a node or next to an end point are left alone. With no record list it
    ''' only sets SplitFound when there is such a crossing.
    ''' </summary>
    Private Sub SplitPolyLines(ByRef AddDeleteRecords As List(Of Object), AC As ArcControl)
        ' An earlier split during the same run may already have replaced AC.
        If AC.IsDeleted OrElse Not ArcsPanel.Children.Contains(AC) Then Exit Sub
        ' Only the first crossing found is split in each call; the other crossings are reached by
        ' the recursive calls on the new pieces.
        For Each other As ArcControl In ArcsPanel.Children.OfType(Of ArcControl).ToList
            If other Is AC OrElse other.IsDeleted Then Continue For
            Dim ip As Point = GetIntersectingPoint(AC.Points(0), AC.Points(1), other.Points(0), other.Points(1))
            ' A crossing that lands on an existing node is skipped.
            If Double.IsNaN(ip.X) OrElse Not IsNothing(Plotter.getNode(ip.X, ip.Y)) Then Continue For
            ' A crossing within 1 unit of any segment end is skipped. For example, AC (0,0)-(10,0)
            ' and other (5,0)-(5,10) meet at (5,0), which is other's own start.
            If {AC.Points(0), AC.Points(1), other.Points(0), other.Points(1)}.Any(Function(p) (p - ip).Length < 1) Then Continue For
            If IsNothing(AddDeleteRecords) Then SplitFound = True : Exit Sub
            ' If the Plotter refuses a node at the crossing, that crossing is passed over and the
            ' next path is tried.
            Dim EC As EllipseControl = AddNodeControl(NodesPanel, New Node(ip.X, ip.Y, 0), Colors.Black)
            If IsNothing(EC) Then Continue For
            ' The node's add record goes in before the split records, so the new node comes before
            ' the arcs that end on it.
            AddDeleteRecords.Add(New AddRecord(Me, EC, True))
            ' Both paths are split at the same new node, each passing the shared record list so
            ' isSplittingArcs stays set for the whole run.
            SplitPolyLineAtPoint(AC, EC, ip, AddDeleteRecords)
            SplitPolyLineAtPoint(other, EC, ip, AddDeleteRecords)
            ' EC now ends the new pieces. A copy of its list is walked because the recursive
            ' splits change EC.ArcControls.
            For Each piece In EC.ArcControls.ToList
                SplitPolyLines(AddDeleteRecords, piece)
            Next
            Exit Sub
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Draws the A* route from NDepart to NArrivee on PathPanel once both are set.
    ''' </summary>
    Private Sub ShowRoute()
        ' The old route is cleared first, so it also disappears when no new route can be drawn.
        PathPanel.Children.Clear()
        If IsNothing(NDepart) OrElse IsNothing(NArrivee) Then Exit Sub
        ' A Nothing result means there is no route; otherwise the nodes come in route order and
        ' are joined in that order.
        Dim Chemin() As Node = GetPath(AE, NDepart, NArrivee)
        If IsNothing(Chemin) Then
            Xceed.Wpf.Toolkit.MessageBox.Show("No Possible Route Was Found!", "Route Not Found", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        Dim route As New Polyline With {.Points = New PointCollection(Chemin.Select(Function(n) n.ToPoint)), .StrokeLineJoin = PenLineJoin.Round}
        ' The route's colour and width resolve against the inherited DataContext, like the arc
        ' bindings in AddArcControl.
        route.SetBinding(Shape.StrokeProperty, "BindableDisplaySettings.RouteColor")
        route.SetBinding(Shape.StrokeThicknessProperty, "BindableDisplaySettings.RouteWidth")
        PathPanel.Children.Add(route)
    End Sub

End Class
