' The kiosk's map: shows a floor's map image and draws the route with its start and end balloons.
Public Class GraphPanel
    Public isFirstTime As Boolean = True
    Public MapImages As New List(Of MapImage)
    Public Floor As Integer? = Nothing

    Public Sub ShowFloor(ByVal fl As Integer?)
        Floor = fl
        ' Nothing picks the first image in the list, otherwise the first whose FloorNumber equals
        ' fl; Floor is stored before this so FixBitMap can redraw it later.
        Dim mi As MapImage = MapImages.Find(Function(m) Not fl.HasValue OrElse m.FloorNumber.Equals(fl.Value))
        If IsNothing(mi) OrElse IsNothing(mi.bitImg) OrElse mi.bitImg.IsDownloading Then Exit Sub
        MapImg.Source = mi.bitImg
        MapCanvas.Width = mi.bitImg.PixelWidth
        MapCanvas.Height = mi.bitImg.PixelHeight
        ' Only the first image shown makes the panel visible and zooms to fill; later floor
        ' changes keep the current zoom.
        If isFirstTime Then
            isFirstTime = False
            Opacity = 1
            ZoomControl1.ZoomToFill()
        End If
    End Sub

    Public Sub ShowPath(ByVal path As PathInfo, ByVal fl As Integer)
        ShowFloor(fl)
        RouteLine.Points = New PointCollection(path.pathPoints.Select(Function(p) Point.Parse(p)))
        ' Points are parsed from text such as "10,20"; an empty route leaves the balloons where
        ' they were.
        If RouteLine.Points.Count = 0 Then Exit Sub
        PlaceBalloon(sFlag, MapBalloonStart, RouteLine.Points.First)
        PlaceBalloon(eFlag, MapBalloonEnd, RouteLine.Points.Last)
    End Sub

    Public Sub showEndInfo(ByVal endCoord As String)
        ShowFloor(CInt(ApiVars.EndingDest.FloorNumber))
        RouteLine.Points = New PointCollection
        PlaceBalloon(eFlag, MapBalloonEnd, Point.Parse(endCoord))
    End Sub

    Private Sub PlaceBalloon(ByVal flag As UIElement, ByVal balloon As UIElement, ByVal pt As Point)
        For Each el As UIElement In {flag, balloon}
            ' These offsets put the element's point 45 right and 90 down from its top-left corner
            ' on pt.
            Canvas.SetLeft(el, pt.X - 45)
            Canvas.SetTop(el, pt.Y - 90)
            el.Visibility = Visibility.Visible
        Next
    End Sub

    Public Sub HidePath(ByVal hide As Boolean)
        PathPanel.Visibility = If(hide, Visibility.Hidden, Visibility.Visible)
    End Sub

    Public Sub ZoomIn()
        ZoomControl1.ZoomIn()
    End Sub

    Public Sub ZoomOut()
        ZoomControl1.ZoomOut()
    End Sub
End Class
