' The editor's own enumerations, shared by TalroTia and SynoRia.
Public Enum Action
    None
    Pan
    Zoom
    SelectCursor
    Design
    Move
    Eraser
    Route
    NodeArcInfoEdit
    ToggleNodeWayPoint
    POI
    Elevator
    Entrance
    Block
    ChangerEtat
    FloorWall
    InfraLink
    Positioning
    Rotate
    SetNames
    SpotFavorite
End Enum

Public Enum SelectionToolMode
    None
    NodesOnly
    ArsOnly
    NodesAndArcs
End Enum

Public Enum GraphPanelMode
    Normal
    NodeSelector
    Design
End Enum

''' <summary>
''' The brackets let the keyword Error serve as a member name.
''' </summary>
Public Enum InfoBarType
    Information
    Done
    Warning
    [Error]
End Enum

Public Enum StairTypes
    ''' <summary>
    ''' EntryStairs is the only member and equals the default value 0.
    ''' </summary>
    EntryStairs
End Enum

Public Enum BuildingType
    Building
End Enum

Public Enum VerticalLiftTypes
    ''' <summary>
    ''' None is 0, the default, and Arc.LiftType starts with it.
    ''' </summary>
    None
    Elevator
    Escalator
    Stairs
    Ramp
End Enum

Public Enum VerticalLiftDirections
    Up
    Down
    Both
End Enum

Public Enum LineEndCapPosition
    EndOfLine
    MiddleOfLine
End Enum

Public Enum HatchBrushStyle
    ''' <summary>
    ''' Values run from 0 in declaration order, so inserting or moving a member changes the number
    ''' of every member after it.
    ''' </summary>
    HS_HORIZONTAL
    HS_VERTICAL
    HS_FORWARDDIAGONAL
    HS_BACKWARDDIAGONAL
    HS_LARGEGRID
    HS_DIAGONALCROSS
    HS_PERCENT05
    HS_PERCENT10
    HS_PERCENT20
    HS_PERCENT25
    HS_PERCENT30
    HS_PERCENT40
    HS_PERCENT50
    HS_PERCENT60
    HS_PERCENT70
    HS_PERCENT75
    HS_PERCENT80
    HS_PERCENT90
    HS_LIGHTDOWNWARDDIAGONAL
    HS_LIGHTUPWARDDIAGONAL
    HS_DARKDOWNWARDDIAGONAL
    HS_DARKUPWARDDIAGONAL
    HS_WIDEDOWNWARDDIAGONAL
    HS_WIDEUPWARDDIAGONAL
    HS_LIGHTVERTICAL
    HS_LIGHTHORIZONTAL
    HS_NARROWVERTICAL
    HS_NARROWHORIZONTAL
    HS_DARKVERTICAL
    HS_DARKHORIZONTAL
    HS_DASHEDDOWNWARDDIAGONAL
    HS_DASHEDUPWARDDIAGONAL
    HS_DASHEDHORIZONTAL
    HS_DASHEDVERTICAL
    HS_SMALLCONFETTI
    HS_LARGECONFETTI
    HS_ZIGZAG
    HS_WAVE
    HS_DIAGONALBRICK
    HS_HORIZONTALBRICK
    HS_WEAVE
    HS_PLAID
    HS_DIVOT
    HS_DOTTEDGRID
    HS_DOTTEDDIAMOND
    HS_SHINGLE
    HS_TRELLIS
    HS_SPHERE
    HS_SMALLGRID
    HS_SMALLCHECKERBOARD
    HS_LARGECHECKERBOARD
    HS_OUTLINEDDIAMOND
    HS_SOLIDDIAMOND
End Enum

Public Enum MapPathType
    NoPath
    NodeToNode
    ElevatorToElevator
End Enum

' Lock type 0 is the campus (map); campus locks are recorded as Project; floors are 2.
Public Enum LockedItemType
    ''' <summary>
    ''' CampusMap, Project and Campus share the value 0, so comparing any two of them gives equal,
    ''' and turning 0 into a name may give any of the three.
    ''' </summary>
    CampusMap = 0
    Building = 1
    Floor = 2
    Project = 0
    Campus = 0
End Enum

Namespace RENTETORWebService
    Public Enum LockedItemType
        ''' <summary>
        ''' This copy numbers its members 0 to 4, so Project is 3 and Campus is 4 here, unlike the
        ''' outer LockedItemType; converting between the two enums by number does not keep the
        ''' names.
        ''' </summary>
        CampusMap
        Building
        Floor
        Project
        Campus
    End Enum

    Public Enum UserTypes
        ''' <summary>
        ''' User is 0, the default value.
        ''' </summary>
        User
        Admin
        SynoRiaAdmin
    End Enum
End Namespace
