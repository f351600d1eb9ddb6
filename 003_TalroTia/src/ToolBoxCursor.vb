' Tracks the active editing tool and exposes the mouse cursors a view should show for it: a
' general ToolCursor plus separate cursors for hovering nodes and arcs. Cursors are loaded once
' from embedded resources and looked up by tool name. Setting ActiveTool picks the ToolCursor, and
' the ToolCursor setter then derives NodeCursor and ArcCursor from the tool. Each change raises
' PropertyChanged for bindings. Toolbox selections are remembered, so a temporary tool set from
' elsewhere can be undone with "Revert".
Imports System.ComponentModel
Imports System.Windows.Input

Public Class ToolBoxCursor
    Implements INotifyPropertyChanged

#Region "Variables & Constructor"
    
    ''' <summary>
    ''' Maps tool name to cursor. Names not present fall back to the "Default" arrow.
    ''' </summary>
    Private CursorList As Dictionary(Of String, Cursor)

    ''' <summary>
    ''' Each cursor is built from a resource byte stream when the object is created. The hover
    ''' variants (target, finger and hand cursors) are not in CursorList and are reached only
    ''' through the ToolCursor setter.
    ''' </summary>
    Private eraser As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Eraser))
    Private eraser_Target_Anim As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Eraser_Anim))
    Private pan As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Pan))
    Private path As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Pencil_Crosshair))
    Private selection As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_RectangleSelect))
    Private zoom As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Zoom))
    Private move As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Move))
    Private route As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_RouteTest))
    Private Pencil_Target_Anim As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Pencil_Target_Anim_2))
    Private starPointer As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Star_Pointer))
    Private starFinger As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Star_Finger))
    Private pushpin As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Pushpin))
    Private pushpin_Target_Anim As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Pushpin_Target_Anim))
    Private routeHand As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Hand_RouteTest))
    Private street As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_StreetSign))
    Private streetHand As New Cursor(New System.IO.MemoryStream(My.Resources.Cursors_Hand_StreetSign))

    Public Sub New()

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

#End Region

#Region "Properties & Events"

    Public Event CursorChanged(NewCursor As Cursor)

    ''' <summary>
    ''' This relies on pan being declared above, since field initializers run in declaration order.
    ''' The start cursor matches _ActiveTool starting as PanTool.
    ''' </summary>
    Private _ToolCursor As Cursor = pan
    Public Property ToolCursor As Cursor
        Get
            Return _ToolCursor
        End Get
        Private Set(value As Cursor)

            If _ToolCursor IsNot value Then
                _ToolCursor = value
                OnPropertyChanged("ToolCursor")

                ' The arrow means no known tool cursor, so nodes and arcs show a plain hand. The
                ' other branches read _ActiveTool, which ActiveTool updates before it assigns
                ' ToolCursor. Tools without a branch, such as PanTool or ZoomTool, set both hover
                ' cursors to Nothing.
                If value Is Cursors.Arrow Then
                    NodeCursor = Cursors.Hand
                    ArcCursor = NodeCursor
                ElseIf (_ActiveTool = "PathTool") Then
                    NodeCursor = Pencil_Target_Anim
                    ArcCursor = NodeCursor
                ElseIf _ActiveTool = "DestinationTool" Then
                    NodeCursor = starFinger
                    ArcCursor = value
                ElseIf _ActiveTool = "PoiTool" Then
                    NodeCursor = pushpin_Target_Anim
                    ArcCursor = value
                ElseIf _ActiveTool = "EraserTool" Then
                    NodeCursor = eraser_Target_Anim
                    ArcCursor = NodeCursor
                ElseIf _ActiveTool = "RouteTestTool" Then
                    NodeCursor = routeHand
                    ArcCursor = value
                ElseIf _ActiveTool = "NodeArcInfoTool" Then
                    NodeCursor = streetHand
                    ArcCursor = NodeCursor
                Else : NodeCursor = Nothing
                    ArcCursor = NodeCursor
                End If

            End If

        End Set
    End Property

    Private _NodeCursor As Cursor = Cursors.Hand
    Public Property NodeCursor As Cursor
        Get
            Return _NodeCursor
        End Get
        Private Set(value As Cursor)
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
    Private _PrevTool As String = "PanTool"
    ''' <summary>
    ''' The isFromToolBox index separates user choices in the toolbox from temporary switches made
    ''' by other code.
    ''' </summary>
    Default Public Property ActiveTool(isFromToolBox As Boolean) As String
        Get
            Return _ActiveTool
        End Get
        Set(value As String)

            ' Toolbox choices are recorded even when they equal the current tool, so _PrevTool
            ' holds the last toolbox pick.
            If isFromToolBox = True Then
                _PrevTool = value
            End If

            If _ActiveTool <> value Then
                If isFromToolBox = True Then
                    _ActiveTool = value
                Else
                    ' Example: the toolbox sets PathTool, other code sets PanTool with
                    ' isFromToolBox False, then sets "Revert". _ActiveTool returns to PathTool and
                    ' the pencil cursors come back.
                    If value = "Revert" Then
                        _ActiveTool = _PrevTool
                    Else
                        _ActiveTool = value
                    End If
                End If

                ' Unknown names, meaning anything not added in the constructor, get the arrow
                ' cursor.
                If CursorList.ContainsKey(_ActiveTool) Then
                    ToolCursor = CursorList(_ActiveTool)
                Else : ToolCursor = CursorList("Default")
                End If
            End If
        End Set
    End Property

#Region "INotifyPropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#End Region

End Class
