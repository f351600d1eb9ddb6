' Reading the wayfinding service's answers into the kiosk's classes.
Imports DesktopTemplate
Imports DesktopTemplate.WayfindingApi
Imports Xunit

Public Class ServiceAnswerTests
    ''' <summary>
    ''' Groups keep their order, the first destination's encoded Description must come out as the
    ''' asserted text, and every other field stays the raw string sent, coordinates included.
    ''' </summary>
    <Fact>
    Public Sub ReadsDestinationGroupsWithDecodedDescriptions()
        Dim json As String = "[{""Name"":""Offices"",""Dests"":[{""name"":""101"",""x"":""10"",""y"":""20"",""FloorNumber"":""1"",""Description"":""RnJvbnQgZGVzayDDqXTDqQ=="",""Category"":""Office"",""IsKiosk"":""True""}]}," &
                             "{""Name"":""Food"",""Dests"":[{""name"":""Cafe"",""Description"":""Open 8 to 5""},{""name"":""Bar""}]}]"
        Dim groups As List(Of DestinationGroup) = ApiHelper.ReadGroups(json)
        Assert.Equal({"Offices", "Food"}, groups.Select(Function(g) g.Name))
        Dim office As DestinationInfo = groups(0).Dests.Single()
        Assert.Equal("Front desk été", office.Description)
        Assert.Equal({"101", "10", "20", "1", "True"}, {office.name, office.x, office.y, office.FloorNumber, office.IsKiosk})
        ' Plain description text passes through unchanged, and a destination with no Description
        ' reads as an empty string.
        Assert.Equal({"Open 8 to 5", ""}, groups(1).Dests.Select(Function(d) d.Description))
    End Sub

    ''' <summary>
    ''' Only the entry whose FloorNumber matches the kiosk floor (1 here) supplies path nodes, so
    ''' floor 2's nodes are dropped, while every string in the answer is kept as a direction, in
    ''' order.
    ''' </summary>
    <Fact>
    Public Sub ReadsThePathOnTheKioskFloorAndEveryDirection()
        Dim answer As Object() = {New FloorPathInfo With {.FloorNumber = 1, .PathNodes = {"10,20", "30,20"}},
                                  New FloorPathInfo With {.FloorNumber = 2, .PathNodes = {"5,5", "9,9"}},
                                  "Walk to the elevator", "Go to floor 2"}
        Dim path As PathInfo = ApiHelper.ReadPath(answer, 1)
        Assert.Equal({"10,20", "30,20"}, path.pathPoints)
        Assert.Equal({"Walk to the elevator", "Go to floor 2"}, path.Directions)
    End Sub
End Class
