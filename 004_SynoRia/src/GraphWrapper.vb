' Holds one floor's graph, an A* search over it, the endpoints chosen for that floor and the
' resulting path. Callers set NDepart/NArrivee or StartElevator/EndElevator and then call GetPath.
' GetPath asks CalculPossible which pair is usable, runs AE.SearchPath on that pair, stores the
' node path in Chemin and builds route text through UpdateRouteText, which raises
' RouteVerbageUpdated. GetBestElevatorStairNode picks an elevator or staircase serving another
' floor. ZoomNode maps a node's coordinates into display space using ZoomPerc and NodeYOffset.
Imports System.Windows.Shapes

Public Class GraphWrapper

    Public g As Graph
    Public AE As AStar
    Public NDepart As Node
    Public NArrivee As Node
    Public Chemin() As Node
    Public StartElevator As Node
    Public EndElevator As Node
    Public FloorNumber As Integer = -1 'Default value
    Private _NodeYOffset As Integer = 0
    Public isStartFloor As Boolean = False
    Public isEndFloor As Boolean = False
    Public ClickRegion As Rectangle
    Private Rayon As Integer = 7
    Private Epaisseur As Integer = 1
    ''' <summary>
    ''' Raised by CalculPossible when no endpoint pair is complete, and at the end of
    ''' UpdateRouteText after a path is found.
    ''' </summary>
    Public Event RouteVerbageUpdated(ByVal Sender As GraphWrapper)
    Public myChemStairs() As CheminStairs
    Public ElevatorArc As Arc = Nothing
    Public ElevatorAnimated As Boolean = False
    Private _ZoomPerc As Double = 1

    Public Property ZoomPerc() As Double
        Get
            Return _ZoomPerc
        End Get
        Set(ByVal value As Double)
            ' A zero zoom is replaced by 1 and negative values are made positive, so ZoomNode
            ' never collapses or mirrors coordinates; for example, -2 is stored as 2.
            _ZoomPerc = CDbl(IIf(value = 0, 1, value))
            _ZoomPerc = Math.Abs(_ZoomPerc)
        End Set
    End Property



    Public Property NodeYOffset() As Integer
        Get
            Return _NodeYOffset
        End Get
        Set(ByVal value As Integer)
            _NodeYOffset = value
        End Set
    End Property

    Public Sub New()
        g = New Graph()
        ' AE is built over g, and GetPath and UpdateRouteText read their results from AE.
        AE = New AStar(g)

    End Sub

    ''' <summary>
    ''' Returns 1 when both NDepart and NArrivee are set, otherwise 2 when both elevator endpoints
    ''' are set, otherwise 0; only the 0 case raises RouteVerbageUpdated.
    ''' </summary>
    Public Function CalculPossible() As Integer
        If Not IsNothing(NDepart) AndAlso Not IsNothing(NArrivee) Then Return 1

        If Not IsNothing(StartElevator) AndAlso Not IsNothing(EndElevator) Then Return 2
        RaiseEvent RouteVerbageUpdated(Me)

        Return 0
    End Function


    Public Function GetPath() As Boolean
        ' Cleared first so that a failed search leaves Chemin as Nothing instead of a previous
        ' path.
        Me.Chemin = Nothing
        Select Case Me.CalculPossible()
            Case 1
                If Me.AE.SearchPath(Me.NDepart, Me.NArrivee) Then
                    Chemin = Me.AE.PathByNodes
                    Dim arcs() As Arc = AE.PathByArcs
                    UpdateRouteText(arcs)
                End If
            Case 2
                If Me.AE.SearchPath(Me.StartElevator, Me.EndElevator) Then
                    Chemin = Me.AE.PathByNodes
                    Dim arcs() As Arc = AE.PathByArcs
                    UpdateRouteText(arcs)
                End If
            Case Else
                Chemin = Nothing
        End Select

        ' True only when a non-empty node path was stored.
        Return CBool(IIf(IsNothing(Me.Chemin) OrElse Me.Chemin.Length = 0, False, True))
    End Function

    Public Function GetBestElevatorStairNode(ByVal NextFloorNum As Integer) As Node
        ' With a start node, elevators linked to NextFloorNum are collected. An elevator with
        ' several matching associated floor nodes is added once per match, and each of those
        ' entries counts towards the more-than-one test.
        If Not IsNothing(NDepart) Then
            Dim nodeList As New List(Of Node)
            For Each n As Node In g.Elevators
                For Each assocFloor As FloorNode In n.AssocFloorNodes
                    If assocFloor.FloorNumber = NextFloorNum Then
                        nodeList.Add(n)
                    End If
                Next
            Next
            ' Several candidates defer to the graph's search from NDepart, and exactly one
            ' candidate is returned directly; with none, the method falls through to Nothing
            ' without trying NArrivee.
            If nodeList.Count > 1 Then
                Return g.SearchElevatorOrStaircase(NDepart)
            ElseIf nodeList.Count > 0 Then
                Return nodeList(0)
            End If
        ElseIf Not IsNothing(NArrivee) Then
            Return g.SearchElevatorOrStaircase(NArrivee)
        End If
        Return Nothing
    End Function

    Public Function ZoomNode(ByVal N As Node) As Node
        Dim newPt1X As Node = New Node(N.X * Me.ZoomPerc, N.Y + Me.NodeYOffset, N.Z)
        Dim newPt2X As Node = New Node(N.X * Me.ZoomPerc, N.Y * Me.ZoomPerc, N.Z)
        Dim newPt3X As Node = New Node(N.X * Me.ZoomPerc, N.Y * Me.ZoomPerc + Me.NodeYOffset, N.Z)
        Dim newPt4X As Node = New Node(N.X * Me.ZoomPerc, N.Y * Me.ZoomPerc - Me.NodeYOffset, N.Z)
        Dim newPt5X As Node = New Node(N.X * Me.ZoomPerc, (N.Y + Me.NodeYOffset) * Me.ZoomPerc, N.Z)
        Dim newPt6X As Node = New Node(N.X * Me.ZoomPerc, (N.Y - Me.NodeYOffset) * Me.ZoomPerc, N.Z)
        Dim newPt7X As Node = New Node(Math.Abs(N.X * Me.ZoomPerc), Math.Abs(N.Y * Me.ZoomPerc + Me.NodeYOffset), N.Z)
        Dim newPt As Node
        ' X and Y are scaled by ZoomPerc, and NodeYOffset is subtracted from Y below 100% zoom and
        ' added otherwise, after which both are made non-negative. Example: node (10, 20) with
        ' offset 4 gives (5, 6) at zoom 0.5 and (20, 44) at zoom 2.
        If Me.ZoomPerc < 1 Then
            newPt = New Node(Math.Abs(N.X * Me.ZoomPerc), Math.Abs(N.Y * Me.ZoomPerc - Me.NodeYOffset), N.Z)
        Else
            newPt = New Node(Math.Abs(N.X * Me.ZoomPerc), Math.Abs(N.Y * Me.ZoomPerc + Me.NodeYOffset), N.Z)
        End If

        Return newPt
    End Function
    Public Overrides Function ToString() As String
        ' Example: FloorNumber 3 gives the header "Floor #03", followed by tab-indented endpoint
        ' lines that show NULL for unset nodes.
        Return "Floor #0" & FloorNumber & "" & vbCrLf &
            vbTab & "FloorNumber: " & FloorNumber & vbCrLf &
        vbTab & "NDepart: " & Me.NodeToString(NDepart) & vbCrLf &
        vbTab & "NArrivee: " & Me.NodeToString(NArrivee) & vbCrLf &
        vbTab & "StartElevator: " & Me.NodeToString(StartElevator) & vbCrLf &
                vbTab & "EndElevator: " & Me.NodeToString(EndElevator) & vbCrLf
    End Function

    Public Function NodeToString(ByVal n As Node) As String
        If IsNothing(n) Then
            Return "NULL"
        Else
            Return n.ToString
        End If
    End Function

    Private Sub UpdateRouteText(Optional ByVal routeArcs() As Arc = Nothing, Optional ByVal sNode As Node = Nothing,
                Optional ByVal eNode As Node = Nothing)

        ' Missing endpoints default to NDepart and NArrivee. If an endpoint is still missing, as
        ' in the elevator case where one of them is Nothing, it comes from the first or last arc,
        ' or failing that from the first or last node of AE's path.
        If IsNothing(sNode) Then
            sNode = NDepart
        End If
        If IsNothing(eNode) Then
            eNode = NArrivee
        End If

        If IsNothing(routeArcs) Then
            routeArcs = AE.PathByArcs
        End If

        If Not IsNothing(routeArcs) AndAlso routeArcs.Length > 0 Then
            If IsNothing(sNode) Then sNode = routeArcs(0).StartNode
            If IsNothing(eNode) Then eNode = routeArcs(routeArcs.Length - 1).EndNode
        Else
            If Not IsNothing(AE.PathByNodes) AndAlso AE.PathByNodes.Length > 0 Then
                If IsNothing(sNode) Then sNode = AE.PathByNodes(0)
                If IsNothing(eNode) Then eNode = AE.PathByNodes(AE.PathByNodes.Length - 1)
            End If
        End If
        ' A node with neither room number nor description yields " , " and is relabelled by its
        ' index in g.Nodes, for example "Node [5]"; that label becomes "Elevator [5]" or
        ' "Staircase [5]" for those kinds of node.
        Dim startText As String = sNode.roomNumber & " , " & sNode.roomDescription
        Dim endText As String = eNode.roomNumber & " , " & eNode.roomDescription
        If startText = " , " Then startText = ("Node [" & g.Nodes.IndexOf(sNode)) & "]"
        If endText = " , " Then endText = ("Node [" & g.Nodes.IndexOf(eNode)) & "]"
        If sNode.isElevator Then startText = startText.Replace("Node", "Elevator")
        If sNode.isStaircase Then startText = startText.Replace("Node", "Staircase")
        If eNode.isElevator Then endText = endText.Replace("Node", "Elevator")
        If eNode.isStaircase Then endText = endText.Replace("Node", "Staircase")

        startText = startText & " -- " & sNode.ToString
        endText = endText & " -- " & eNode.ToString
        For i As Integer = 0 To routeArcs.Length - 1
            Dim currentArc As Arc = routeArcs(i)
            Dim arcLabel As String = "Arc ID: " & i
            If currentArc.StreetName.Length > 0 Then
                Dim streetName As String = currentArc.StreetName
            End If
        Next

        If IsNothing(routeArcs) OrElse routeArcs.Length = 0 Then
            If Not IsNothing(sNode) AndAlso Not IsNothing(eNode) Then
                If sNode.Equals(eNode) Then
                End If
            End If
        End If
        RaiseEvent RouteVerbageUpdated(Me)
    End Sub

End Class
