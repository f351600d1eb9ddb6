' Lets several ArcControl objects be viewed and edited as one, for data binding. Each aggregate
' property reads every arc in MyList and reports the value they share, or Nothing when they
' disagree. Its setter writes the value to every arc and then raises PropertyChanged. The reverse
' command forwards to each arc's own OnReverse command, while the delete command only raises
' DeleteRequested so that its handler does the removal.
Imports System.ComponentModel
Imports System.Windows.Input

Public Class ArcControlCollection
    Implements INotifyPropertyChanged
#Region " Properties "
    ''' <summary>
    ''' The constructor replaces this with the caller's list, so the collection reads and writes
    ''' that same list and sees any later changes the caller makes to it.
    ''' </summary>
    Public Property MyList As New List(Of ArcControl)

    Public Event DeleteRequested(ByVal sender As ArcControlCollection)

    Private _OnReverse As ICommand
    Private _OnDelete As ICommand
#End Region

#Region " Aggregate Properties "
    ''' <summary>
    ''' Three-state summary: True when every arc is passable, False when none is, Nothing when they
    ''' are mixed. Example: two passable arcs and one that is not give Nothing. An empty list leaves
    ''' allTrue set and yields True. IsAccessible and IsTwoWay below follow the same scheme.
    ''' </summary>
    Public Property IsPassable As Boolean?
        Get
            Dim val As Boolean? = Nothing
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsPassable Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next
            If allTrue Then
                val = True
            ElseIf allFalse Then
                val = False
            End If
            Return val
        End Get
        Set(value As Boolean?)
            ' One notification is raised for the whole collection, after all arcs have been
            ' updated.
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsPassable = value
            Next
            Me.OnPropertyChanged("IsPassable")
        End Set
    End Property
    Public Property IsAccessible As Boolean?
        Get
            Dim val As Boolean? = Nothing
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsAccessible Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next
            If allTrue Then
                val = True
            ElseIf allFalse Then
                val = False
            End If
            Return val
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsAccessible = value
            Next
            Me.OnPropertyChanged("IsAccessible")
        End Set
    End Property
    Public Property IsTwoWay As Boolean?
        Get
            Dim val As Boolean? = Nothing
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsTwoWay Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next
            If allTrue Then
                val = True
            ElseIf allFalse Then
                val = False
            End If
            Return val
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsTwoWay = value
            Next
            Me.OnPropertyChanged("IsTwoWay")
        End Set
    End Property
    ''' <summary>
    ''' Reports the shared weight, or Nothing once two arcs differ. The first arc's weight seeds w,
    ''' and the loop stops at the first mismatch. Example: weights 3, 3, 5 give Nothing, while 4, 4
    ''' give 4.
    ''' </summary>
    Public Property Weight As Integer?
        Get
            Dim val As Integer? = Nothing
            Dim allSame As Boolean = True
            Dim w As Integer = Integer.MinValue
            For i As Integer = 0 To MyList.Count - 1
                If w = Integer.MinValue Then w = MyList(i).Weight
                If MyList(i).Weight <> w Then
                    allSame = False
                    Exit For
                End If
            Next
            If allSame Then
                val = w
            End If
            Return val
        End Get
        Set(value As Integer?)
            ' Nothing is ignored here: no arc changes and no notification is raised.
            If Not IsNothing(value) AndAlso value.HasValue Then
                For i As Integer = 0 To MyList.Count - 1
                    MyList(i).Weight = value
                Next
                Me.OnPropertyChanged("Weight")
            End If
        End Set
    End Property
#End Region

#Region " Aggregate Commands "
    Public ReadOnly Property OnReverse As ICommand
        Get
            ' A new RelayCommand wraps the private execute and can-execute methods below.
            Return If(_OnReverse, (New RelayCommand(AddressOf OnReverseExecute, AddressOf OnReverseCanExecute)))
        End Get
    End Property
    ''' <summary>
    ''' Reversing is offered only when every arc is one-way, meaning IsTwoWay reads False. A mixed
    ''' selection or an all two-way one disables it, and so does an empty list, which reads as True.
    ''' </summary>
    Private Function OnReverseCanExecute() As Boolean
        Dim tw = Me.IsTwoWay
        If tw.HasValue Then
            Return Not tw
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Each arc's own reverse command is run directly, without first asking that command's
    ''' CanExecute.
    ''' </summary>
    Private Sub OnReverseExecute()
        For Each item In MyList
            item.OnReverse.Execute(Nothing)
        Next
    End Sub


    Public ReadOnly Property OnDelete As ICommand
        Get
            Return If(_OnDelete, (New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)))
        End Get
    End Property
    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The collection passes itself, so the handler of DeleteRequested knows which arcs to remove.
    ''' </summary>
    Private Sub OnDeleteExecute()
        RaiseEvent DeleteRequested(Me)
    End Sub
#End Region

#Region " Methods "
    Public Sub New(ByVal L As List(Of ArcControl))
        MyList = L
    End Sub
#End Region

#Region " INotifyPropertyChanged Implementation "
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
