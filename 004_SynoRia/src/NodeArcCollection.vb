' Groups a set of arc and ellipse controls so they can be edited together, for example from one
' data-bound panel. The constructor copies both lists into MyList. IsPassable and IsAccessible
' read that list as a combined value: True when every item is True, False when none is, and
' Nothing when the items are mixed. Setting either property pushes the value to every item. The
' delete command does not remove anything itself; it only raises DeleteRequested for a handler to
' act on.
Imports System.ComponentModel
Imports System.Windows.Input

Public Class NodeArcCollection
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Holds arcs first, then ellipses, typed as Object. IsPassable and IsAccessible are therefore
    ''' resolved late, at run time, on each item.
    ''' </summary>
    Public Property MyList As New List(Of Object)
    Public acList As New List(Of ArcControl)
    Public ecList As New List(Of EllipseControl)

    Public Event DeleteRequested(sender As NodeArcCollection)

    ''' <summary>
    ''' With an empty MyList neither flag is cleared, so the getter returns True. For three items
    ''' reading True, True, False, both flags end False and the result is Nothing.
    ''' </summary>
    Public Property IsPassable As Boolean?
        Get
            Dim result As Boolean? = Nothing
            Dim isPassablePro As Boolean = True
            Dim isPasablleNot As Boolean = True

            For i = 0 To MyList.Count - 1
                If MyList(i).IsPassable = True Then
                    isPasablleNot = False
                Else
                    isPassablePro = False
                End If
            Next

            If isPassablePro Then
                Return True
            ElseIf isPasablleNot Then
                Return False
            End If
            Return result
        End Get
        Set(ByVal value As Boolean?)
            ' Only the aggregate property raises PropertyChanged here. Any notification for an
            ' individual item has to come from that item itself.
            For i = 0 To MyList.Count - 1
                MyList(i).IsPassable = value
            Next
            OnPropertyChanged("IsPassable")
        End Set
    End Property
    Public Property IsAccessible As Boolean?
        Get
            Dim result As Boolean? = Nothing
            Dim isAccessiblePro As Boolean = True
            Dim isAccessibleNot As Boolean = True

            For i = 0 To MyList.Count - 1
                If MyList(i).IsAccessible = True Then
                    isAccessibleNot = False
                Else
                    isAccessiblePro = False
                End If
            Next

            If isAccessiblePro Then
                Return True
            ElseIf isAccessibleNot Then
                Return False
            End If
            Return result
        End Get
        Set(ByVal value As Boolean?)
            For i = 0 To MyList.Count - 1
                MyList(i).IsAccessible = value
            Next
            OnPropertyChanged("IsAccessible")
        End Set
    End Property


    Private _OnDelete As ICommand
    Public ReadOnly Property OnDelete() As ICommand
        Get
            If _OnDelete Is Nothing Then
                ' The command is created once, on first read, and then reused. OnDeleteCanExecute
                ' always returns True, so it can always execute.
                _OnDelete = New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)
            End If
            Return _OnDelete
        End Get
    End Property
    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function
    Private Sub OnDeleteExecute()
        RaiseEvent DeleteRequested(Me)
    End Sub

    ''' <summary>
    ''' acList and ecList keep the caller's list instances. MyList is a separate copy, so items
    ''' added to those lists later are not seen by the aggregate properties.
    ''' </summary>
    Public Sub New(ByVal _acList As List(Of ArcControl), ByVal _ecList As List(Of EllipseControl))
        For Each item In _acList
            MyList.Add(item)
        Next
        For Each item In _ecList
            MyList.Add(item)
        Next

        acList = _acList
        ecList = _ecList
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
