' SynoRia's graph jobs (route, directions, lift search) and lock/id and floor-offset data, run without WPF.
Imports Newtonsoft.Json
Imports SynoRia
Imports Xunit

Public Class GraphAndDataTests
    ''' <summary>
    ''' Letters name the six test nodes by index, so a route reads as a string such as "ABCDE".
    ''' </summary>
    Private Const Names As String = "ABCDEF"

    Private Shared Function Floor(g As Graph) As Node()
        ' Pairs give A(0,300), B(0,100), C(150,100), D(150,0), E(160,0), F(400,300); A-B-C-D-E is
        ' 200+150+100+10 = 460 units against about 784 through F, so with every link drawn the
        ' route goes through B, C and D.
        Dim xy = {0, 300, 0, 100, 150, 100, 150, 0, 160, 0, 400, 300}
        Dim rooms = {"Entrance", "", "Cafe", "", "Lobby", ""}
        For i = 0 To 5 : g.AddNode(xy(2 * i), xy(2 * i + 1), 0, False, rooms(i), "") : Next
        For Each l In {"AB", "BC", "CD", "DE", "AF", "FE"}
            Dim a = 2 * Names.IndexOf(l(0)), b = 2 * Names.IndexOf(l(1))
            g.AddAndReturn2Arcs(g.getNode(xy(a), xy(a + 1)), g.getNode(xy(b), xy(b + 1)), 1, If(l = "AB", "Main Hall", ""))
        Next
        Return g.Nodes.Cast(Of Node).ToArray
    End Function

    Private Shared Function Route(g As Graph, n As Node(), path As String) As String
        Dim AE As New AStar(g)
        If Not AE.SearchPath(n(Names.IndexOf(path(0))), n(Names.IndexOf(path(1)))) Then Return "none"
        Return String.Concat(AE.PathByNodes.Select(Function(p) Names(Array.IndexOf(n, p))))
    End Function

    <Theory>
    <InlineData("", "ABCDE", "EDCBA")>
    <InlineData("path", "AFE", "EFA")>
    <InlineData("pathBack", "AFE", "EFA")>
    <InlineData("node", "AFE", "EFA")>
    <InlineData("both", "none", "none")>
    Public Sub RouteFollowsTheDrawnPathsAroundErasedOnes(erased As String, there As String, back As String)
        Dim g As New Graph, n = Floor(g)
        ' Erasing only B-to-C, or only C-to-B, is expected to force the detour through F both
        ' ways, so the True flag must drop the opposite arc too; erasing B-C together with F
        ' leaves no route.
        If erased = "path" OrElse erased = "both" Then g.RemoveArc(n(1).ArcGoingTo(n(2)), True)
        If erased = "pathBack" Then g.RemoveArc(n(2).ArcGoingTo(n(1)), True)
        If erased = "node" OrElse erased = "both" Then g.RemoveNode(n(If(erased = "node", 2, 5)))
        Assert.Equal({there, back}, {Route(g, n, "AE"), Route(g, n, "EA")})
    End Sub

    <Fact>
    Public Sub DirectionsNameTurnsRoomsStreetsAndDistancesInTheScaleUnit()
        Dim g As New Graph, n = Floor(g), AE As New AStar(g)
        AE.SearchPath(n(0), n(4))
        ' At 0.1 metres per unit, A-B's 200 units read as 20 meters and D-E's 10 units as 1 meter,
        ' singular; going up the screen from A to B, then along +x to C, is a right turn.
        Dim d As New Directions With {.UseDirectionsScale = True, .DirectionsScale = 0.1, .DirectionsScaleUnit = ScaleUnit.UnitsOfLength.meter}
        Assert.Equal("Exit Entrance (20 meters)" & vbCrLf & "Turn Right on Main Hall (15 meters)" & vbCrLf & "Turn Left at Cafe (10 meters)" & vbCrLf & "Turn Right to arrive at Lobby (1 meter)", d.TextDirections(AE.PathByNodes))
    End Sub

    Private Shared Function Walk(xy As Integer()) As Node()
        Dim g As New Graph
        ' Builds a one-way chain of nodes from coordinate pairs, with an arc only from each node
        ' to the next.
        Dim p = Enumerable.Range(0, xy.Length \ 2).Select(Function(i) g.AddNode(xy(2 * i), xy(2 * i + 1), 0)).ToArray
        For i = 1 To p.Length - 1 : g.AddArc(p(i - 1), p(i), 1) : Next
        Return p
    End Function

    <Theory>
    <InlineData("Turn Right", 0, 10, 10, 0)>
    <InlineData("Turn Left", 0, 10, -10, 0)>
    <InlineData("Continue", 0, 10, 0, -10)>
    <InlineData("Continue", 0, 10, 8, -10)>
    <InlineData("Take a Slight Right", 0, 10, 10, -10)>
    <InlineData("Take a Sharp Left", 0, 10, -10, 10)>
    <InlineData("Turn Right", 10, 0, 0, -10)>
    <InlineData("Turn Left", 0, -10, 10, 0)>
    Public Sub TurnsFollowTheChangeOfHeading(turn As String, x0 As Integer, y0 As Integer, x2 As Integer, y2 As Integer)
        ' With y growing downward as on screen, arriving at (0,0) from (0,10) and leaving for
        ' (10,0) is a right turn; a bend of about 39 degrees toward (8,-10) still reads Continue,
        ' 45 degrees toward (10,-10) is a slight right, and 135 degrees toward (-10,10) a sharp
        ' left.
        Assert.Equal("Exit Starting Point" & vbCrLf & turn & " to arrive at Destination", New Directions().TextDirections(Walk({x0, y0, 0, 0, x2, y2})))
    End Sub

    <Theory>
    <InlineData(" to arrive at Destination (10 feet)", 0, 10, 0, 0)>
    <InlineData(" (10 feet)" & vbCrLf & "Continue to arrive at Destination (20 feet)", 0, 30, 0, 20, 0, 10, 0, 0)>
    <InlineData(" (10 feet)" & vbCrLf & "Continue and go through 1 intersections (20 feet)" & vbCrLf & "Turn Left to arrive at Destination (1 foot)", 0, 30, 0, 20, 0, 10, 0, 0, -1, 0)>
    Public Sub DistancesCoverEveryLegOfAnInstruction(expected As String, ParamArray xy As Integer())
        ' With the scale on and no unit set, one unit reads as one foot; a straight run of legs is
        ' one Continue whose distance sums them, so (0,20) through (0,10) to (0,0) gives 20 feet.
        Assert.Equal("Exit Starting Point" & expected, New Directions With {.UseDirectionsScale = True}.TextDirections(Walk(xy)))
    End Sub

    <Theory>
    <InlineData("", 2)>
    <InlineData("2", 1)>
    <InlineData("1 2", 3)>
    <InlineData("1 2 3", -1)>
    Public Sub NearestLiftByRouteAndStairsOnlyWhenNoElevatorIsReachable(blocked As String, expected As Integer)
        Dim g As New Graph
        ' Elevator 1 is 10 units away in a straight line but 200.5 by the links via node 4, while
        ' elevator 2 is 50 away on its own link, so route length picks 2; the nearer stairs at
        ' node 3 win only once both elevators are impassable, and with all three blocked no listed
        ' node comes back (index -1).
        Dim n = {g.AddNode(0, 0, 0), g.AddNode(10, 0, 0), g.AddNode(50, 0, 0), g.AddNode(0, -5, 0), g.AddNode(0, 100, 0)}
        For Each l In {"04", "41", "02", "03"} : g.Add2Arcs(n(Val(l(0))), n(Val(l(1))), 1) : Next
        g.Elevators.AddRange({n(1), n(2)})
        g.Stairs.Add(n(3))
        For Each i In blocked.Split({" "c}, StringSplitOptions.RemoveEmptyEntries) : n(CInt(i)).Passable = False : Next
        Assert.Equal(expected, Array.IndexOf(n, g.SearchElevatorOrStaircase(n(0))))
    End Sub

    <Fact>
    Public Sub LockAndIdJsonReadsBackAsSent()
        Dim used As New UsedId(7, LockedItemType.Building, -1, 12, True)
        ' ToJson quotes every value as a string and writes the item type as its number; reading
        ' back restores the typed values.
        Assert.Equal("{""PID"":""7"",""ItemType"":""1"",""ParentID"":""-1"",""ItemID"":""12"",""IsFrozen"":""True""}", used.ToJson)
        used = JsonConvert.DeserializeObject(Of UsedId)(used.ToJson)
        Assert.Equal({7, LockedItemType.Building, -1, 12, True}, {used.PID, used.ItemType, used.ParentID, used.ItemID, used.IsFrozen})
        Dim num = JsonConvert.DeserializeObject(Of UsedFloorNumber)(New UsedFloorNumber(7, 4, -2, False).ToJson)
        Assert.Equal({7, 4, -2, False}, {num.PID, num.ParentID, num.FloorNumber, num.IsFrozen})
        Dim req = JsonConvert.DeserializeObject(Of FrozenIdListRequest)(New FrozenIdListRequest(5, 7, LockedItemType.Floor).ToJson)
        Assert.Equal({5, 7, LockedItemType.Floor}, {req.UID, req.PID, req.ItemType})
        Dim t As New Date(2024, 1, 2, 3, 4, 5)
        Dim lock = JsonConvert.DeserializeObject(Of PushLockStatus)(New PushLockStatus(7, 3, 9, LockedItemType.Floor, True, 42, t, "Ann ""A"" Lee", t).ToJson)
        ' Double quotes in the locker's name come back as single quotes, so that name does not
        ' survive the round trip unchanged.
        Assert.Equal({7, 3, 9, LockedItemType.Floor, True, 42, "Ann 'A' Lee", t}, {lock.PID, lock.ParentItemID, lock.ItemID, lock.LockType, lock.IsLocked, lock.LockedById, lock.LockedByName, lock.LockedAsOf})
        ' An item sent without a name reads back with an empty ItemName rather than Nothing.
        Assert.Equal("", JsonConvert.DeserializeObject(Of AddedItem)(New AddedItem With {.PID = 7}.ToJson).ItemName)
    End Sub

    <Fact>
    Public Sub FloorOffsetsSaveWithoutTheirBoundsAndReadBack()
        Dim saved = JsonConvert.SerializeObject({New FloorOffset With {.FloorNumber = 2, .Bounds = New Windows.Rect(0, 0, 800, 600)}, New FloorOffset With {.FloorNumber = 1, .offset = 600}})
        ' Bounds is left out of the saved JSON, an unset offset is written as 0.0, and array order
        ' is kept on reading back.
        Assert.Equal("[{""FloorNumber"":2,""offset"":0.0},{""FloorNumber"":1,""offset"":600.0}]", saved)
        Assert.Equal({"2:0", "1:600"}, JsonConvert.DeserializeObject(Of List(Of FloorOffset))(saved).Select(Function(o) o.FloorNumber & ":" & o.offset))
    End Sub
End Class
