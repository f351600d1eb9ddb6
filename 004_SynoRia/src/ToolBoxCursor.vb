' Maps the active drawing tool's name to a WPF cursor and exposes tool, node and arc cursors as
' change-notifying properties for binding. Writing ActiveTool picks the tool cursor from a
' name-keyed dictionary, and the ToolCursor setter then derives the node and arc cursors from the
' tool just chosen. The last tool set from a toolbox is remembered so that a later "Revert" can
' return to it.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Input

Public Class ToolBoxCursor : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Keyed by tool name and filled in the constructor, with "Default" as the fallback for names
    ''' it lacks.
    ''' </summary>
    Dim CursorList As Dictionary(Of String, Cursor)

    ''' <summary>
    ''' Each cursor is read from a resource byte array through a MemoryStream. Field initializers
    ''' run before the constructor body, so these cursors exist when CursorList is filled.
    ''' </summary>
    Dim eraser As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Eraser))
    Dim eraser_Target_Anim As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Eraser_Anim))
    Dim pan As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Pan))
    Dim path As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Pencil_Crosshair))
    Dim selection As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_RectangleSelect))
    Dim zoom As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Zoom))
    Dim move As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Move))
    Dim route As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_RouteTest))
    Dim Pencil_Target_Anim As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Pencil_Target_Anim_2))
    Dim starPointer As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Star_Pointer))
    Dim starFinger As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Star_Finger))
    Dim pushpin As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Pushpin))
    Dim pushpin_Target_Anim As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Pushpin_Target_Anim))
    Dim routeHand As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Hand_RouteTest))
    Dim street As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_StreetSign))
    Dim streetHand As Cursor = New Cursor(New MemoryStream(My.Resources.Cursors_Hand_StreetSign))

    Public Event CursorChanged(NewCursor As Cursor)

    ' Sub to update any objects that need to change with a cursor change
    Private _ToolCursor As Cursor = pan
    Public Property ToolCursor As Cursor
        Get
            Return _ToolCursor
        End Get
        Private Set(value As Cursor)
            ' This is a reference comparison. Assigning the cursor already held raises nothing and
            ' leaves the node and arc cursors as they are, because they are only recomputed inside
            ' this branch.
            If _ToolCursor IsNot value Then
                _ToolCursor = value
                OnPropertyChanged("ToolCursor")

                ' update node and arc cursors concurrently with the ToolCursor
                If value Is Cursors.Arrow Then
                    ' Arrow is the "Default" entry, reached for tool names missing from
                    ' CursorList; nodes and arcs then show the hand cursor.
                    Me.NodeCursor = Cursors.Hand
                    Me.ArcCursor = Me.NodeCursor
                ElseIf _ActiveTool = "PathTool" Then
                    Me.NodeCursor = Pencil_Target_Anim
                    Me.ArcCursor = Me.NodeCursor
                ElseIf _ActiveTool = "DestinationTool" Then
                    Me.NodeCursor = starFinger
                    ' For the destination, point and route tools, nodes get their own cursor while
                    ' arcs keep the tool cursor.
                    Me.ArcCursor = value
                ElseIf _ActiveTool = "PoiTool" Then
                    Me.NodeCursor = pushpin_Target_Anim
                    Me.ArcCursor = value
                ElseIf _ActiveTool = "EraserTool" Then
                    Me.NodeCursor = eraser_Target_Anim
                    Me.ArcCursor = Me.NodeCursor
                ElseIf _ActiveTool = "RouteTestTool" Then
                    Me.NodeCursor = routeHand
                    Me.ArcCursor = value
                ElseIf _ActiveTool = "NodeArcInfoTool" Then
                    Me.NodeCursor = streetHand
                    Me.ArcCursor = Me.NodeCursor
                Else
                    ' Move, pan, selection and zoom fall through to here, which leaves the node
                    ' and arc cursors unset.
                    Me.NodeCursor = Nothing
                    Me.ArcCursor = Me.NodeCursor
                End If
            End If
        End Set
    End Property

    Private _NodeCursor As Cursor = Cursors.Hand
    Public Property NodeCursor As Cursor
        Get
            Return _NodeCursor
        End Get
        Private Set(ByVal value As Cursor)
            If _NodeCursor IsNot value Then
                _NodeCursor = value
                OnPropertyChanged("NodeCursor")
            End If
        End Set
    End Property

    Private _ArcCursor As Cursor = Cursors.Hand
    Public Property ArcCursor As Cursor
        Get
            Return _ArcCursor
        End Get
        Private Set(value As Cursor)
            If _ArcCursor IsNot value Then
                _ArcCursor = value
                OnPropertyChanged("ArcCursor")
            End If
        End Set
    End Property

    Private _ActiveTool As String = "PanTool"
    Private _PrevTool As String = "PanTool" ' in working in a way to be used in conjunction with ActiveTool for reverting only
    ''' <summary>
    ''' This is the default indexed property, written as cursor(True) = "PathTool". The argument
    ''' tells whether the change came from a toolbox, which decides whether the tool is remembered
    ''' for reverting.
    ''' </summary>
    Default Public Property ActiveTool(isFromToolBox As Boolean) As String
        Set(ByVal value As String)

            ' This runs before the equality check, so reselecting the current tool still records
            ' it. Trace: a toolbox sets "ZoomTool" (prev becomes Zoom), code sets "PanTool" with
            ' False (prev stays Zoom), then "Revert" with False restores Zoom and its cursor.
            If isFromToolBox Then _PrevTool = value 'set _prevtool only when set only from a toolbox instance

            ' "Revert" is compared as a literal name, so it passes this check whenever the active
            ' tool has a real name.
            If _ActiveTool <> value Then 'dont want to repeat action if the same thing is already being clicked
                ' tool change should come only from toolboxes - alternate methods should set _ActiveTool directly (ie to avoid writing to _PrevTool)
                If isFromToolBox Then
                    _ActiveTool = value
                ElseIf value = "Revert" Then
                    _ActiveTool = _PrevTool
                Else
                    _ActiveTool = value
                End If

                If (CursorList.ContainsKey(_ActiveTool)) Then
                    ' _ActiveTool is already updated at this point, and the ToolCursor setter
                    ' relies on that to choose the node and arc cursors.
                    ToolCursor = CursorList(_ActiveTool)
                Else
                    ToolCursor = CursorList("Default")
                End If
            End If
        End Set
        Get
            Return _ActiveTool
        End Get
    End Property

    ''' <summary>
    ''' Keys must match the tool names that callers pass to ActiveTool, and Add throws if a key
    ''' repeats.
    ''' </summary>
    Sub New()
        CursorList = New Dictionary(Of String, Cursor)

        CursorList.Add("Default", Cursors.Arrow)
        CursorList.Add("EraserTool", eraser)
        CursorList.Add("MoveTool", move)
        CursorList.Add("PanTool", pan)
        CursorList.Add("PathTool", path)
        CursorList.Add("SelectionTool", selection)
        CursorList.Add("DestinationTool", starPointer)
        CursorList.Add("PoiTool", pushpin)
        CursorList.Add("ZoomTool", zoom)
        CursorList.Add("RouteTestTool", route)
        CursorList.Add("NodeArcInfoTool", street)

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
