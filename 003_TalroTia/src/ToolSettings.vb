' Holds the editor's tool options and reports every change through INotifyPropertyChanged so WPF
' bindings refresh. Two flags choose whether selection picks arcs, nodes or both. Each flag setter
' recomputes SelectionToolMode, which raises its own changed event with the old and new mode. The
' setters keep at least one of the two flags true, so the mode always matches a valid combination.
' Path options only store a value and notify.
Imports System.ComponentModel

Public Class ToolSettings
    Implements INotifyPropertyChanged


    Event SelectionToolModeChanged(ByVal OldValue As SelectionToolMode, ByVal NewValue As SelectionToolMode)
    Public Property SelectionToolMode As SelectionToolMode
        Get
            Return _SelectionToolMode
        End Get
        Set(value As SelectionToolMode)
            ' Assigning the current mode again raises no events, which stops loops when
            ' UpdateSelectionToolMode sets a mode that is already in place.
            If _SelectionToolMode <> value Then
                Dim oldval = _SelectionToolMode
                _SelectionToolMode = value
                OnPropertyChanged("SelectionToolMode")
                ' PropertyChanged is raised first, then SelectionToolModeChanged, which also
                ' passes the old mode.
                RaiseEvent SelectionToolModeChanged(oldval, value)
            End If
        End Set
    End Property
    Dim _SelectionToolMode As SelectionToolMode = SelectionToolMode.NodesAndArcs

    Public Property SelectionToolSelectArcs As Boolean
        Get
            Return _SelectionToolSelectArcs
        End Get
        Set(value As Boolean)
            ' Clearing arcs while nodes are already off is ignored without notice. Setting a flag
            ' to its current value still notifies and recomputes the mode.
            If value = False AndAlso _SelectionToolSelectNodes = False Then Exit Property

            _SelectionToolSelectArcs = value
            OnPropertyChanged("SelectionToolSelectArcs")
            UpdateSelectionToolMode()
        End Set
    End Property
    Dim _SelectionToolSelectArcs As Boolean = True

    Public Property SelectionToolSelectNodes As Boolean
        Get
            Return _SelectionToolSelectNodes
        End Get
        Set(value As Boolean)
            If value = False AndAlso _SelectionToolSelectArcs = False Then Exit Property

            _SelectionToolSelectNodes = value
            OnPropertyChanged("SelectionToolSelectNodes")
            UpdateSelectionToolMode()
        End Set
    End Property
    Dim _SelectionToolSelectNodes As Boolean = True

    Public Property PathAllowDiagEdge As Boolean
        Get
            Return _PathAllowDiagEdge
        End Get
        Set(value As Boolean)
            ' The value is stored and PropertyChanged is raised even when it has not changed.
            _PathAllowDiagEdge = value
            OnPropertyChanged("PathAllowDiagEdge")
        End Set
    End Property
    Dim _PathAllowDiagEdge As Boolean = True

    Public Property PathAutoIsect As Boolean
        Get
            Return _PathAutoIsect
        End Get
        Set(value As Boolean)
            _PathAutoIsect = value
            OnPropertyChanged("PathAutoIsect")
        End Set
    End Property
    Dim _PathAutoIsect As Boolean = True

    ''' <summary>
    ''' Maps the two flags to a mode. Arcs only becomes ArsOnly, and nodes only becomes NodesOnly.
    ''' </summary>
    Private Sub UpdateSelectionToolMode()
        If SelectionToolSelectArcs AndAlso SelectionToolSelectNodes Then
            SelectionToolMode = SelectionToolMode.NodesAndArcs
        ElseIf SelectionToolSelectArcs Then
            SelectionToolMode = SelectionToolMode.ArsOnly
        ElseIf SelectionToolSelectNodes Then
            SelectionToolMode = SelectionToolMode.NodesOnly
        Else
            'naughty, setting values behind settor's back :)
            _SelectionToolSelectArcs = True
            ' Because the setters keep one flag true, this branch runs only as a fallback. It sets
            ' both fields first so the setter guards below cannot refuse.
            _SelectionToolSelectNodes = True
            SelectionToolMode = SelectionToolMode.NodesAndArcs 'also fire this event explicitly
            ' Both fields are already true here, so each setter call notifies, re-enters this
            ' method and takes the first branch. The mode is unchanged, so no further events fire
            ' and the recursion ends.
            SelectionToolSelectArcs = True
            SelectionToolSelectNodes = True
        End If
    End Sub

#Region " NOTIFY PROPERTY CHANGED "
    Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raising with no subscribers does nothing.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region


End Class
