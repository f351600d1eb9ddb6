''' <summary>
''' Stores one entrance record: an ID, an optional name, a waypoint control on the campus view, the
''' building and floor items it belongs to, and a waypoint control on that floor. The full
''' constructor fills every reference except the name. DisplayName builds a label from the ID and
''' the name.
''' </summary>
Public Class BuildingEntrance
    Private _IDValue As Integer = 0
    Property ID As Integer
        Set(value As Integer)
            _IDValue = value
        End Set
        Get
            Return _IDValue
        End Get
    End Property

    Private _Name As String = ""
    Property Name As String
        Set(value As String)
            _Name = value
        End Set
        Get
            Return _Name
        End Get
    End Property

    ReadOnly Property DisplayName As String
        Get
            ' IIf evaluates both branches before choosing one. With ID 3 and Name "North" the
            ' result is "Entrance 3 {North}"; with the default empty name it is "Entrance 3".
            Return "Entrance " & ID & IIf(Name.Length > 0, " {" & Name & "}", "")
        End Get
    End Property

    Private _CampusWaypoint As EllipseControl
    Property CampusWaypoint As EllipseControl
        Set(value As EllipseControl)
            _CampusWaypoint = value
        End Set
        Get
            Return _CampusWaypoint
        End Get
    End Property

    Private _Building As BuildingToolBoxItem
    Property Building As BuildingToolBoxItem
        Set(value As BuildingToolBoxItem)
            _Building = value
        End Set
        Get
            Return _Building
        End Get
    End Property

    Private _Floor As FloorToolBoxItem
    Property Floor As FloorToolBoxItem
        Set(value As FloorToolBoxItem)
            _Floor = value
        End Set
        Get
            Return _Floor
        End Get
    End Property

    Private _FloorWaypoint As EllipseControl
    Property FloorWaypoint As EllipseControl
        Set(value As EllipseControl)
            _FloorWaypoint = value
        End Set
        Get
            Return _FloorWaypoint
        End Get
    End Property

    ' New Methods
    Sub New()

    End Sub

    ''' <summary>
    ''' Name stays empty here, so the label shows only the number until Name is set.
    ''' </summary>
    Sub New(ByVal _id As Integer, ByVal campusNode As EllipseControl, ByVal b As BuildingToolBoxItem, ByVal f As FloorToolBoxItem, ByVal floorNode As EllipseControl)
        ID = _id
        CampusWaypoint = campusNode
        Building = b
        Floor = f
        FloorWaypoint = floorNode
    End Sub
End Class
