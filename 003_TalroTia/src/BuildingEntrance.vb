''' <summary>
''' Ties one entrance, identified by ID and an optional Name, to two EllipseControl waypoints plus
''' the BuildingToolBoxItem and FloorToolBoxItem it belongs to. The five-argument constructor fills
''' everything except Name, which stays empty until set separately. The parameterless constructor
''' leaves the waypoints, building and floor as Nothing. DisplayName is rebuilt from ID and Name on
''' every read, so it follows later changes to either.
''' </summary>
Public Class BuildingEntrance
    Property ID As Integer = 0
    Property Name As String = ""
    ReadOnly Property DisplayName As String
        Get
            ' ID 3 with Name "Lobby" gives "Entrance 3 {Lobby}"; an empty Name gives "Entrance 3".
            Return "Entrance " & ID & IIf(Name.Length > 0, " {" & Name & "}", "")
        End Get
    End Property
    Property CampusWaypoint As EllipseControl
    Property Building As BuildingToolBoxItem
    Property Floor As FloorToolBoxItem
    Property FloorWaypoint As EllipseControl

    Public Sub New()
    End Sub

    Public Sub New(_id As Integer, campusNode As EllipseControl, b As BuildingToolBoxItem, f As FloorToolBoxItem, floorNode As EllipseControl)
        Me.ID = _id
        Me.CampusWaypoint = campusNode
        Me.Building = b
        Me.Floor = f
        Me.FloorWaypoint = floorNode
    End Sub
End Class
