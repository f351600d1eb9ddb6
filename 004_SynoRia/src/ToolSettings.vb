' Holds selection-tool and path-tool settings for data binding, and raises PropertyChanged
' whenever a setter stores a value. Two flags for selecting arcs and for selecting nodes are kept
' from both being False. UpdateSelectionToolMode folds them into SelectionToolMode. A mode change
' raises PropertyChanged first and then SelectionToolModeChanged with the old and new values.
Imports System.ComponentModel

Public Class ToolSettings
    Implements INotifyPropertyChanged

#Region "Events"
    Public Event SelectionToolModeChanged(OldValue As SelectionToolMode, NewValue As SelectionToolMode)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Starts as NodesAndArcs, matching both selection flags starting True.
    ''' </summary>
    Private _SelectionToolMode As SelectionToolMode = SynoRia.SelectionToolMode.NodesAndArcs
    Public Property SelectionToolMode As SelectionToolMode

        Get
            Return _SelectionToolMode
        End Get

        Set(value As SelectionToolMode)

            ' Setting the same mode again raises neither event.
            If _SelectionToolMode <> value Then
                Dim OldValue = _SelectionToolMode
                _SelectionToolMode = value
                OnPropertyChanged("SelectionToolMode")

                RaiseEvent SelectionToolModeChanged(OldValue, value)
            End If
        End Set
    End Property
#End Region

#Region "methods"
    Private _SelectionToolSelectArcs As Boolean = True
    Public Property SelectionToolSelectArcs As Boolean

        Get
            Return _SelectionToolSelectArcs
        End Get
        
        Set(value As Boolean)
            ' A False value is accepted only while nodes are still selectable. For example,
            ' clearing arcs when nodes are already cleared is ignored, with no events.
            If value OrElse _SelectionToolSelectNodes Then
                _SelectionToolSelectArcs = value
                OnPropertyChanged("SelectionToolSelectArcs")
                UpdateSelectionToolMode()
            End If
        End Set
    End Property


    Private _SelectionToolSelectNodes As Boolean = True
    Public Property SelectionToolSelectNodes As Boolean

        Get
            Return _SelectionToolSelectNodes
        End Get
        
        Set(value As Boolean)

            ' Mirrors the arcs setter: nodes can be cleared only while arcs stay selectable.
            If value OrElse _SelectionToolSelectArcs Then
                _SelectionToolSelectNodes = value
                OnPropertyChanged("SelectionToolSelectNodes")
                UpdateSelectionToolMode()
            End If
        End Set
    End Property


    Private _PathAllowDiagEdge As Boolean = True
    Public Property PathAllowDiagEdge As Boolean

        Get
            Return _PathAllowDiagEdge
        End Get
        
        Set(value As Boolean)
            _PathAllowDiagEdge = value
            OnPropertyChanged("PathAllowDiagEdge")
        End Set
    End Property

    Private _PathAutoIsect As Boolean = True
    Public Property PathAutoIsect As Boolean

        Get
            Return _PathAutoIsect
        End Get
        
        Set(value As Boolean)
            _PathAutoIsect = value
            OnPropertyChanged("PathAutoIsect")
        End Set
    End Property
#End Region

#Region "methods"
    ''' <summary>
    ''' Derives the mode from the two flags: both True gives NodesAndArcs, arcs alone gives ArsOnly,
    ''' and nodes alone gives NodesOnly.
    ''' </summary>
    Private Sub UpdateSelectionToolMode()

        If SelectionToolSelectArcs AndAlso SelectionToolSelectNodes Then
            Me.SelectionToolMode = SynoRia.SelectionToolMode.NodesAndArcs
        ElseIf SelectionToolSelectArcs Then
            Me.SelectionToolMode = SynoRia.SelectionToolMode.ArsOnly
        ElseIf SelectionToolSelectNodes Then
            Me.SelectionToolMode = SynoRia.SelectionToolMode.NodesOnly
        Else
            'Neither arcs nor nodes is checked: select both again
            _SelectionToolSelectArcs = True
            ' The backing fields are reset before the property setters run, so the setters' guards
            ' accept the values. Each setter then raises PropertyChanged and re-enters this
            ' method, which takes the first branch.
            _SelectionToolSelectNodes = True
            Me.SelectionToolMode = SynoRia.SelectionToolMode.NodesAndArcs
            SelectionToolSelectArcs = True
            SelectionToolSelectNodes = True
        End If
    End Sub
#End Region

#Region "INotifyPropertyChanged implementation"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
End Class
