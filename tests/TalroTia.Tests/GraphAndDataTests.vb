' TalroTia's graph jobs (route, elevator search), node text forms and lock/id messages, run without WPF.
Imports Newtonsoft.Json
Imports TalroTia
Imports Xunit

''' <summary>
''' Each test builds its own graph or message object, so no state is shared between the cases.
''' </summary>
Public Class GraphAndDataTests
    ''' <summary>
    ''' Nodes are added in row order at z 0, so each returned array index equals its point row. Each
    ''' link row joins two of those indices through AddAndReturn2Arcs, with 1 as the last argument.
    ''' </summary>
    Private Shared Function Build(g As Graph, pts As Integer(,), links As Integer(,)) As Node()
        Dim n = Enumerable.Range(0, pts.GetLength(0)).Select(Function(i) g.AddNode(pts(i, 0), pts(i, 1), 0)).ToArray
        For i = 0 To links.GetLength(0) - 1
            g.AddAndReturn2Arcs(n(links(i, 0)), n(links(i, 1)), 1)
        Next
        Return n
    End Function

    ''' <summary>
    ''' Path nodes are mapped back to their row indices with Array.IndexOf, so expected routes read
    ''' as index strings such as "0 3 2". A failed SearchPath gives "none".
    ''' </summary>
    Private Shared Function Route(g As Graph, n As Node(), a As Integer, b As Integer) As String
        Dim AE As New AStar(g)
        If Not AE.SearchPath(n(a), n(b)) Then Return "none"
        Return String.Join(" ", AE.PathByNodes.Select(Function(p) Array.IndexOf(n, p)))
    End Function

    <Theory>
    <InlineData("", 2, "0 1 2")>
    <InlineData("arc", 2, "0 3 2")>
    <InlineData("weight", 2, "0 3 2")>
    <InlineData("node", 2, "0 3 2")>
    <InlineData("erased", 2, "0 3 2")>
    <InlineData("erasedBack", 2, "0 3 2")>
    <InlineData("waypoint", 2, "0 3 2")>
    <InlineData("waypoint", 1, "0 1")>
    <InlineData("blocked", 2, "none")>
    Public Sub RouteTakesTheCheapestPassableWay(rule As String, dest As Integer, expected As String)
        Dim g As New Graph
        ' The straight way 0-1-2 is 20 long, and the detour through (10,10) is about 28.3. So 0 3
        ' 2 appears only when 1→2 or node 1 is made unusable or dearer. The waypoint rows show
        ' that a waypoint is skipped as a pass-through but can still be reached as the
        ' destination.
        Dim n = Build(g, {{0, 0}, {10, 0}, {20, 0}, {10, 10}}, {{0, 1}, {1, 2}, {0, 3}, {3, 2}})
        Dim bc As Arc = n(1).ArcGoingTo(n(2))
        Select Case rule
            Case "arc" : bc.Passable = False
            Case "weight" : bc.Weight = 2
            Case "node" : n(1).Passable = False
            Case "erased" : g.RemoveNode(n(1))
            Case "erasedBack" : g.RemoveArc(n(2).ArcGoingTo(n(1)))
            Case "waypoint" : n(1).isWayPoint = True
            Case "blocked" : n(1).Passable = False : n(3).Passable = False
        End Select
        Assert.Equal(expected, Route(g, n, 0, dest))
    End Sub

    <Theory>
    <InlineData("", 1)>
    <InlineData("1", 2)>
    <InlineData("1 2 4", 3)>
    <InlineData("1 2 3 4", -1)>
    Public Sub NearestReachableElevatorBeforeAnyStair(blocked As String, expected As Integer)
        Dim g As New Graph
        ' Node 0 is at the origin. The elevators are 10, 30 and 40 away, and the stair is only 5
        ' away. The expected results show that the nearest passable elevator wins over the closer
        ' stair. The stair is returned only when elevators 1, 2 and 4 are blocked. When everything
        ' is blocked, IndexOf gives -1 because the result is not one of the nodes.
        Dim n = Build(g, {{0, 0}, {10, 0}, {0, 30}, {0, -5}, {-40, 0}}, {{0, 1}, {0, 2}, {0, 3}, {0, 4}})
        g.Elevators.AddRange({n(2), n(1), n(4)})
        g.Stairs.Add(n(3))
        ' RemoveEmptyEntries makes the empty string block nothing.
        For Each i In blocked.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            n(CInt(i)).Passable = False
        Next
        Assert.Equal(expected, Array.IndexOf(n, g.SearchElevatorOrStaircase(n(0))))
    End Sub

    <Theory>
    <InlineData("{10;20;1},{-4;7;2}", "1 2")>
    <InlineData("{10;20;3}", "3")>
    <InlineData("{10;20},{x;1;2}", "")>
    Public Sub SavedFloorLinksReadBackAsFloorNodes(saved As String, floors As String)
        ' Each brace group holds values separated by semicolons, and the third value is read as
        ' the floor number. In the last case, a group with only two parts plus a group with a
        ' non-numeric x yields no floors at all.
        Dim lift As New Node(10, 20, 0) With {.AssocFloorNode = saved}
        Assert.Equal(floors, String.Join(" ", lift.AssocFloorNodes.Select(Function(f) f.FloorNumber)))
        Assert.All(lift.AssocFloorNodes, Sub(f) Assert.Contains(f.FlrNode.ToString, saved))
    End Sub

    <Theory>
    <InlineData(False, 10)>
    <InlineData(True, 0)>
    Public Sub ClosestArcSkipsImpassableArcsUnlessTold(ignorePassable As Boolean, expectedY As Double)
        Dim g As New Graph
        Dim n = Build(g, {{0, 0}, {10, 0}, {0, 10}, {10, 10}}, {{0, 1}, {2, 3}})
        ' Both directions of the lower arc are blocked. The point (5,1) lies 1 from that arc and 9
        ' from the upper one. So the lower arc (y 0) is returned only when the flag is True.
        n(0).ArcGoingTo(n(1)).Passable = False : n(1).ArcGoingTo(n(0)).Passable = False
        Assert.Equal(expectedY, g.ClosestArc(5, 1, 0, 0, ignorePassable).StartNode.Y)
    End Sub

    Private Shared Function Receive(Of T)(tag As String, json As String) As T
        ' The tag is prefixed and then stripped with Replace, so the JSON reaches the deserializer
        ' as if it had arrived as a tagged message.
        Return JsonConvert.DeserializeObject(Of T)((tag & json).Replace(tag, ""))
    End Function

    <Fact>
    Public Sub LockAndIdMessagesReadBackAsSent()
        Dim t As New Date(2024, 1, 2, 3, 4, 5)
        Dim lock = Receive(Of PushLockStatus)("PushLockStatus", New PushLockStatus(7, 3, 9, LockedItemType.Floor, True, 42, t, "Ann ""A"" Lee", t).ToJson)
        Assert.Equal({7, 3, 9, 42}, {lock.PID, lock.ParentItemID, lock.ItemID, lock.LockedById})
        ' The name goes out with double quotes and comes back with single quotes.
        Assert.Equal({LockedItemType.Floor, True, "Ann 'A' Lee", t}, {lock.LockType, lock.IsLocked, lock.LockedByName, lock.LockedAsOf})
        Dim used = Receive(Of UsedId)("UsedId", New UsedId(7, LockedItemType.Building, -1, 12, True).ToJson)
        Assert.Equal({7, LockedItemType.Building, -1, 12, True}, {used.PID, used.ItemType, used.ParentID, used.ItemID, used.IsFrozen})
        Dim num = Receive(Of UsedFloorNumber)("UsedFloorNumber", New UsedFloorNumber(7, 4, -2, False).ToJson)
        Assert.Equal({7, 4, -2, False}, {num.PID, num.ParentID, num.FloorNumber, num.IsFrozen})
        ' An AddedItem with only PID set reads back with an empty ItemName rather than Nothing.
        Assert.Equal("", Receive(Of AddedItem)("AddedItem", New AddedItem With {.PID = 7}.ToJson).ItemName)
    End Sub

    <Theory>
    <InlineData(False, True, SelectionToolMode.NodesOnly)>
    <InlineData(True, False, SelectionToolMode.ArsOnly)>
    <InlineData(False, False, SelectionToolMode.NodesOnly)>
    Public Sub SelectionToolKeepsOneKindSelectable(arcs As Boolean, nodes As Boolean, mode As SelectionToolMode)
        ' The mode follows whichever single kind is enabled. When neither is enabled, the mode
        ' falls back to NodesOnly.
        Dim s As New ToolSettings With {.SelectionToolSelectArcs = arcs, .SelectionToolSelectNodes = nodes}
        Assert.Equal(mode, s.SelectionToolMode)
    End Sub
End Class
