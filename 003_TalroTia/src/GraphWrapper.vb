' Keeps one floor's graph, an AStar engine built on that same graph, and the ends of a route on
' the floor: either a start and end node or a start and end elevator. GetPath asks CalculPossible
' which pair is set, searches between that pair, keeps the node path in Chemin and calls
' UpdateRouteText, which raises RouteVerbageUpdated. ZoomPerc and NodeYOffset turn graph
' coordinates into display coordinates through ZoomNode.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Public Class GraphWrapper
#Region "Class Variables"
    'Our Graph data structure
    Public g As Graph

    'Our A Star Engine
    Public AE As AStar

    'Stores the start Node for the path
    '==================================
    Public NDepart As Node

    'Stores the end Node for the path
    '================================
    Public NArrivee As Node

    'Stores our path
    '===============
    Public Chemin() As Node

    'Stores our Elevator Path
    '========================
    Public StartElevator As Node
    Public EndElevator As Node

    ''' <summary>
    ''' Stays -1 until it is set; ToString prints it after a literal "Floor #0".
    ''' </summary>
    Public FloorNumber As Integer = -1

    Private _NodeYOffset As Integer = 0
    Public Property NodeYOffset As Integer
        Get
            Return _NodeYOffset
        End Get
        Set(value As Integer)
            _NodeYOffset = value
        End Set
    End Property

    Public isStartFloor As Boolean = False
    Public isEndFloor As Boolean = False

    Public ClickRegion As Shapes.Rectangle

    Private Rayon As Integer = 7
    Private Epaisseur As Integer = 1
#End Region

#Region "Class Events"
    ''' <summary>
    ''' Raised when CalculPossible finds no complete endpoint pair and at the end of every
    ''' UpdateRouteText. It carries only the sender, so handlers read the route from it.
    ''' </summary>
    Public Event RouteVerbageUpdated(ByVal Sender As GraphWrapper)
#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' AE searches g itself, so nodes added to g after construction are seen by later searches.
    ''' </summary>
    Public Sub New()
        g = New Graph
        AE = New AStar(g)
    End Sub
#End Region

#Region "Class Properties"
    Public myChemStairs() As CheminStairs
    Public ElevatorArc As Arc = Nothing
    Public ElevatorAnimated As Boolean = False

    Private _ZoomPerc As Double = 1.0
    Public Property ZoomPerc As Double
        Get
            Return _ZoomPerc
        End Get
        Set(value As Double)
            ' Zero becomes 1 and negatives become positive, so -0.5 gives 0.5.
            _ZoomPerc = IIf(value = 0, 1, value)
            _ZoomPerc = Math.Abs(_ZoomPerc)
        End Set
    End Property

#End Region

#Region "Class Meathods"
    ''' <summary>
    ''' The node pair wins when both pairs are set. When neither pair is complete, the event fires
    ''' and NoPath is returned.
    ''' </summary>
    Public Function CalculPossible() As Integer

        If Not IsNothing(NDepart) AndAlso Not IsNothing(NArrivee) Then
            Return MapPathType.NodeToNode
        ElseIf Not IsNothing(StartElevator) AndAlso Not IsNothing(EndElevator) Then
            Return MapPathType.ElevatorToElevator
        Else
            RaiseEvent RouteVerbageUpdated(Me)
        End If

        Return MapPathType.NoPath
    End Function
    ''' <summary>
    ''' Clearing Chemin first means a failed or impossible search leaves it Nothing. The function
    ''' returns True only when a non-empty path was found.
    ''' </summary>
    Public Function GetPath() As Boolean

        'Reset our Path
        Chemin = Nothing

        Select Case CalculPossible()
            Case MapPathType.NodeToNode
                If AE.SearchPath(NDepart, NArrivee) Then
                    Chemin = AE.PathByNodes
                    Dim PathByArcs() As Arc = AE.PathByArcs
                    UpdateRouteText(PathByArcs)
                End If
            Case MapPathType.ElevatorToElevator
                ' Here NDepart or NArrivee is Nothing, so UpdateRouteText takes the missing end
                ' from the first or last arc of the path.
                If AE.SearchPath(StartElevator, EndElevator) Then
                    Chemin = AE.PathByNodes
                    Dim PathByArcs() As Arc = AE.PathByArcs
                    UpdateRouteText(PathByArcs)
                End If
            Case Else
                Chemin = Nothing
        End Select


        Return Not IsNothing(Chemin) AndAlso Chemin.Length <> 0
    End Function

    ''' <summary>
    ''' With NDepart set, collects the elevators that have an associated floor node on NextFloorNum.
    ''' Two or more leave the choice to g.SearchElevatorOrStaircase from NDepart, one is returned
    ''' directly, and none gives Nothing. Without NDepart, the search runs from NArrivee with no
    ''' floor filter.
    ''' </summary>
    Public Function GetBestElevatorStairNode(ByVal NextFloorNum As Integer) As Node
        If Not IsNothing(NDepart) Then
            Dim DoesElevatorHaveAssocFloornode As Boolean = False

            'Because Elevators can have an elevator above it (same X/Y on different floors)
            'we need to find which one has the next floor above it.
            '================================================
            'select Elevators With a next floor
            Dim els As New List(Of Node)

            'select all appropriate elevators into the 
            'list of elevators.
            For Each e As Node In g.Elevators
                ' An elevator with two associated nodes on that floor is added twice, which alone
                ' makes the count exceed one.
                For Each f As FloorNode In e.AssocFloorNodes
                    If f.FloorNumber = NextFloorNum Then
                        els.Add(e)
                    End If
                Next
            Next

            If els.Count > 1 Then
                Return g.SearchElevatorOrStaircase(NDepart)
            ElseIf els.Count > 0 Then
                Return els(0)
            End If
        ElseIf Not IsNothing(NArrivee) Then
            Return g.SearchElevatorOrStaircase(NArrivee)
        End If

        Return Nothing
    End Function

    Public Function ZoomNode(N As Node) As Node
        'Fix our node for the zoom perc
        Dim temp1 As New Node(N.X * ZoomPerc, N.Y + NodeYOffset, N.Z)
        Dim temp2 As New Node(N.X * ZoomPerc, N.Y * ZoomPerc, N.Z)
        Dim temp3 As New Node(N.X * ZoomPerc, N.Y * ZoomPerc + NodeYOffset, N.Z)
        Dim temp4 As New Node(N.X * ZoomPerc, N.Y * ZoomPerc - NodeYOffset, N.Z)
        Dim temp5 As New Node(N.X * ZoomPerc, (N.Y + NodeYOffset) * ZoomPerc, N.Z)
        Dim temp6 As New Node(N.X * ZoomPerc, (N.Y - NodeYOffset) * ZoomPerc, N.Z)
        Dim temp As New Node(Math.Abs(N.X * ZoomPerc), Math.Abs(N.Y * ZoomPerc + NodeYOffset), N.Z)

        ' Returns a new node with X and Y scaled and made non-negative; below a zoom of 1 the
        ' offset is subtracted, otherwise it is added. For example, with N at (100, 50) and an
        ' offset of 10, a zoom of 0.5 gives (50, 15) and a zoom of 2 gives (200, 110).
        If ZoomPerc < 1 Then
            Return New Node(Math.Abs(N.X * ZoomPerc), Math.Abs(N.Y * ZoomPerc - NodeYOffset), N.Z)
        Else
            Return New Node(Math.Abs(N.X * ZoomPerc), Math.Abs(N.Y * ZoomPerc + NodeYOffset), N.Z)
        End If
    End Function

    ''' <summary>
    ''' Floor 3 prints as "Floor #03", floor 12 as "Floor #012" and an unset floor as "Floor #0-1".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Result As String = "Floor #0" & FloorNumber
        Result = Result & vbNewLine & vbTab & "FloorNumber: " & FloorNumber
        Result = Result & vbNewLine & vbTab & "NDepart: " & NodeToString(NDepart)
        Result = Result & vbNewLine & vbTab & "NArrivee: " & NodeToString(NArrivee)
        Result = Result & vbNewLine & vbTab & "StartElevator: " & NodeToString(StartElevator)
        Result = Result & vbNewLine & vbTab & "EndElevator: " & NodeToString(EndElevator)
        Result = Result + vbNewLine

        Return Result
    End Function

    Public Function NodeToString(n As Node) As String
        If IsNothing(n) Then
            Return "NULL"
        Else
            Return n.ToString
        End If
    End Function

    ''' <summary>
    ''' Each argument left out defaults to the wrapper's state: NDepart, NArrivee and AE.PathByArcs.
    ''' Any end still missing is taken from the arc path, or from the node path when there are no
    ''' arcs.
    ''' </summary>
    Private Sub UpdateRouteText(Optional ByVal routeArcs() As Arc = Nothing, Optional ByVal sNode As Node = Nothing, Optional ByVal eNode As Node = Nothing)
        If IsNothing(sNode) Then
            sNode = NDepart
        End If

        If IsNothing(eNode) Then
            eNode = NArrivee
        End If

        If IsNothing(routeArcs) Then
            routeArcs = AE.PathByArcs
        End If

        Dim isValid As Boolean = (Not IsNothing(sNode) AndAlso Not IsNothing(eNode))
        Dim StartNodeType As String = String.Empty
        Dim EndNodeType As String = String.Empty

        If Not IsNothing(routeArcs) AndAlso routeArcs.Length > 0 Then
            If IsNothing(sNode) Then sNode = routeArcs(0).StartNode
            If IsNothing(eNode) Then eNode = routeArcs(routeArcs.Length - 1).EndNode
        ElseIf Not IsNothing(AE.PathByNodes) AndAlso AE.PathByNodes.Length > 0 Then
            If IsNothing(sNode) Then sNode = AE.PathByNodes(0)
            If IsNothing(eNode) Then eNode = AE.PathByNodes(AE.PathByNodes.Length - 1)
        End If

        StartNodeType = sNode.roomNumber & " , " & sNode.roomDescription
        EndNodeType = eNode.roomNumber & " , " & eNode.roomDescription

        ' Empty room fields leave just " , ", which is replaced by the node's index in g.Nodes,
        ' for example "Node [4]", or "Node [-1]" when the node is not in g.Nodes.
        If StartNodeType = " , " Then
            StartNodeType = "Node [" & CStr(g.Nodes.IndexOf(sNode)) & "]"
        End If

        If EndNodeType = " , " Then
            EndNodeType = "Node [" & CStr(g.Nodes.IndexOf(eNode)) & "]"
        End If

        ' Replace changes every "Node" in the label, including one inside a room description. A
        ' node flagged as both an elevator and a staircase gets the elevator wording.
        If sNode.isElevator Then
            StartNodeType = StartNodeType.Replace("Node", "Elevator")
        End If

        If sNode.isStaircase Then
            StartNodeType = StartNodeType.Replace("Node", "Staircase")
        End If

        If eNode.isElevator Then
            EndNodeType = EndNodeType.Replace("Node", "Elevator")
        End If

        If eNode.isStaircase Then
            EndNodeType = EndNodeType.Replace("Node", "Staircase")
        End If

        StartNodeType = StartNodeType & " -- " & sNode.ToString
        EndNodeType = EndNodeType & " -- " & eNode.ToString

        For i As Integer = 0 To routeArcs.Length - 1
            Dim tmpName As String = "Arc ID: " & i

            If (routeArcs(i).StreetName.Length > 0) Then
                tmpName = routeArcs(i).StreetName
            End If
        Next

        If IsNothing(routeArcs) OrElse routeArcs.Length = 0 Then
            If Not IsNothing(sNode) AndAlso Not IsNothing(eNode) Then
                Dim IsEqual As Boolean = sNode.Equals(eNode)
            End If
        End If

        RaiseEvent RouteVerbageUpdated(Me)
    End Sub

#End Region
End Class
