' GraphPanel members both editors share (linked into SynoRia): node and arc controls, the dashed preview line and angle snapping.
Partial Class GraphPanel
    Private NextChildID As Integer

    Public Function AddNodeControl(ByVal Parent As Panel, ByVal N As Node, ByVal NodeColor As Color, Optional ByVal ShowStartFlag As Boolean = False, Optional ByVal ShowEndFlag As Boolean = False, Optional ByVal ShowBorder As Boolean = True) As EllipseControl
        Dim spot As EllipseControl
        If Parent Is TempPanel Then
            spot = If(ShowEndFlag, tempSpot2, tempSpot1)
            spot.Fill = New SolidColorBrush(NodeColor)
            spot.Visibility = Visibility.Visible
        Else
            If Not Plotter.AddNode(N) Then Return Nothing
            spot = New EllipseControl With {.Node = N, .Plotter = Plotter, .ParentGraphPanel = Me, .FloorNumber = If(ParentFloor?.FloorNumber, FloorNumber), .ChildID = NextChildID}
            NextChildID += 1
            Parent.Children.Add(spot)
        End If
        spot.SetBinding(Canvas.LeftProperty, New Binding("X") With {.Source = spot})
        spot.SetBinding(Canvas.TopProperty, New Binding("Y") With {.Source = spot})
        spot.ShowStartFlag = ShowStartFlag
        spot.ShowEndFlag = ShowEndFlag
        spot.ShowBorder = ShowBorder
        spot.X = N.X - GlobalDisplaySettings.NodeSize / 2
        spot.Y = N.Y - GlobalDisplaySettings.NodeSize / 2
        Return spot
    End Function

    Public Function AddArcControl(ByVal points As PointCollection, ByVal fillColor As Color, ByVal OutlineColor As Color, ByVal IsTwoWay As Boolean, ByVal EllipseEx_Start As EllipseControl, ByVal EllipseEx_End As EllipseControl, Optional ByVal DoAddToParent As Boolean = True, Optional ByVal IsSaved As Boolean = False) As ArcControl
        Dim Node_1 As Node = Plotter.getNode(points(0).X, points(0).Y)
        Dim Node_2 As Node = Plotter.getNode(points(1).X, points(1).Y)
        If IsNothing(Node_1) OrElse IsNothing(Node_2) Then Return Nothing
        Dim ac As New ArcControl With {.IsTwoWay = IsTwoWay, .Plotter = Plotter, .EllipseEx_Start = EllipseEx_Start, .EllipseEx_End = EllipseEx_End}
        ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        ac.SetBinding(ArcControl.ShadowColorBrushProperty, "BindableDisplaySettings.PathBorderColorBrush")
        ac.SetBinding(ArcControl.StrokeThicknessProperty, "BindableDisplaySettings.PathWidth")
        ac.SetBinding(ArcControl.Point1Property, New Binding("Point") With {.Source = EllipseEx_Start})
        ac.SetBinding(ArcControl.Point2Property, New Binding("Point") With {.Source = EllipseEx_End})
        If IsTwoWay Then
            ac.Arcs.AddRange(Plotter.AddAndReturn2Arcs(Node_1, Node_2, ac.Weight))
        Else
            ac.Arcs.Add(Plotter.AddArc(Node_1, Node_2, ac.Weight))
        End If
        For Each a As Arc In ac.Arcs
            a.ArcControl = ac
        Next
        ac.IsSaved = IsSaved
        If DoAddToParent Then ArcsPanel.Children.Add(ac)
        Return ac
    End Function

    Private Sub showDashLine(ByVal points As PointCollection)
        dashLine.Points = points
        dashLine.Stroke = Brushes.Black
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

        ' Any failure in the snap calculation returns Nothing, so callers must handle a missing
        ' node.
        Try
            Dim OP = CAD.HitUtil.OrthoPointD(p1, p2, Angle)
            Dim n As Node = New Node(OP.X, OP.Y, 0)
            Return n
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

End Class
