' Wraps a group of arc and ellipse controls so they can be edited as one selection. The
' constructor puts both kinds into MyList, and IsPassable and IsAccessible read or write that flag
' across every item, returning a tri-state summary. The delete command does not remove anything
' itself; it raises DeleteRequested with this collection so a listener can act on the arcs and
' ellipses it holds.
Imports System.ComponentModel
Imports System.Windows.Input

Public Class NodeArcCollection
    Implements INotifyPropertyChanged

    'Collections to store the child controls
    Private _MyList As New List(Of Object)
    Public Property MyList As List(Of Object)
        Get
            Return _MyList
        End Get
        Set(value As List(Of Object))
            _MyList = value
        End Set
    End Property
    Public acList As New List(Of ArcControl)
    Public ecList As New List(Of EllipseControl)


    'Delete Command
    Public Event DeleteRequested(ByVal sender As NodeArcCollection)

    Public Property IsPassable As Boolean?
        Get
            Dim passable As Boolean? = Nothing
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim f As Integer

            ' Any item whose flag is not equal to True clears allTrue. An empty list leaves both
            ' flags set and so returns True. A mix of one True and one False item returns Nothing.
            For f = 0 To MyList.Count - 1
                If MyList(f).IsPassable = True Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next
            If allTrue Then
                passable = True
            ElseIf allFalse Then
                passable = False
            End If

            Return passable
        End Get
        Set(ByVal value As Boolean?)
            Dim f As Integer
            ' The value, including Nothing, is pushed to every item. PropertyChanged is raised
            ' only for this collection, not for the items.
            For f = 0 To MyList.Count - 1
                MyList(f).IsPassable = value
            Next
            OnPropertyChanged("IsPassable")
        End Set
    End Property

    Public Property IsAccessible As Boolean?
        Get
            Dim accessible As Boolean? = Nothing
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim f As Integer

            For f = 0 To MyList.Count - 1
                If MyList(f).IsAccessible = True Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next
            If allTrue Then
                accessible = True
            ElseIf allFalse Then
                accessible = False
            End If

            Return accessible
        End Get
        Set(ByVal value As Boolean?)
            Dim f As Integer
            For f = 0 To MyList.Count - 1
                MyList(f).IsAccessible = value
            Next
            OnPropertyChanged("IsAccessible")
        End Set
    End Property

    Private _OnDelete As RelayCommand
    Public ReadOnly Property OnDelete() As ICommand
        Get
            ' The command is built on first access and then reused.
            If _OnDelete Is Nothing Then
                _OnDelete = New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)
            End If
            Return _OnDelete
        End Get
    End Property
    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function
    Private Sub OnDeleteExecute()
        'Delete Multiple Selection

        RaiseEvent DeleteRequested(Me)
    End Sub


    ''' <summary>
    ''' MyList receives the arcs first, then the ellipses. The typed fields then point at the
    ''' passed-in list objects themselves, replacing their initial empty lists.
    ''' </summary>
    Public Sub New(_acList As List(Of ArcControl), _ecList As List(Of EllipseControl))
        For Each item In _acList
            MyList.Add(item)
        Next
        For Each item In _ecList
            MyList.Add(item)
        Next
        acList = _acList
        ecList = _ecList
    End Sub

    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
