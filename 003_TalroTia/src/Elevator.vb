' Models an elevator stop on one floor, linked to other elevators on other floors through
' AssocElevators, AssocNodes and AssocFloorNumbers. Its position comes from an EllipseControl:
' assigning the control or moving its point rebuilds OwnersNode with Offset added to Y, plus an
' unshifted copy. The OwnersNode setter then copies X and Y into each linked elevator's node for
' this floor. OwnersFloorNumber should be set first, since that matching and the new nodes use it.
' Setters raise PropertyChanged for binding, and deletion relinks the remaining elevators before
' Parent removes this one.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

<Serializable()>
Public Class Elevator
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Floor numbers of the linked elevators; DeleteThisElevator merges them into each remaining
    ''' elevator.
    ''' </summary>
    Public AssocFloorNumbers As New List(Of Integer)
    Public AssocNodes As New List(Of Node)
    Public EllipseControlTrueId As String = "" 'This is only necessary during the saving-to-database process.

    ''' <summary>
    ''' Needed by the delete command and by DeleteThisElevator, which leaves the final removal to
    ''' it.
    ''' </summary>
    Public Property Parent As VerticalLiftEx = Nothing

    '* These tell me which elevators this particular elevator is associated with.
    Public AssocElevators As New List(Of Elevator)

    Private _OwnersFloorNumber As Integer = 0
    Public Property OwnersFloorNumber As Integer
        Get
            Return _OwnersFloorNumber
        End Get
        Set(value As Integer)
            _OwnersFloorNumber = value
            Dim tmp As String = "{NULL}"

            If Not IsNothing(OwnersNode_NotOffset) Then
                tmp = OwnersNode_NotOffset.ToString()
            End If

            DisplayName = "Floor " & OwnersFloorNumber
        End Set
    End Property

    Private _AssocNode As Node = Nothing
    Public Property AssocNode As Node
        Get
            Return _AssocNode
        End Get
        Private Set(value As Node)
            _AssocNode = value
            OnPropertyChanged("AssocNode")
        End Set
    End Property

    Private _OwnersNode As Node = Nothing
    Public Property OwnersNode As Node
        Get
            Return _OwnersNode
        End Get
        Set(value As Node)

            If Not IsNothing(value) Then
                ' Don't equate value with _OwnersNode
                ' because _OwnersNode gets modified 
                ' when I add the offset to it.

                ' Use the OwnersFloorNumber to find the AssocNode refering to the correct floor.
                If Not value.Equals(_OwnersNode) Then
                    ' Runs only for a non-Nothing node not equal to the current one. Exit For
                    ' leaves just the inner loop, so each linked elevator has its node on this
                    ' floor moved, and AssocNode ends as the last match. On floor 3, a value at
                    ' (120, 45) sets every linked node with FloorNumber 3 to Position (120, 45).
                    For Each elevator As Elevator In AssocElevators
                        For i = 0 To elevator.AssocNodes.Count - 1
                            Dim assocNode As Node = elevator.AssocNodes.Item(i)

                            If assocNode.FloorNumber = Me.OwnersFloorNumber Then
                                elevator.AssocNodes.Item(i).Position.X = value.X
                                elevator.AssocNodes.Item(i).Position.Y = value.Y
                                Me.AssocNode = elevator.AssocNodes.Item(i)
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

            _OwnersNode = value
            OnPropertyChanged("OwnersNode")
        End Set
    End Property

    Private _OwnersNode_NotOffset As Node = Nothing
    Public Property OwnersNode_NotOffset As Node
        Get
            Return _OwnersNode_NotOffset
        End Get
        Set(value As Node)
            _OwnersNode_NotOffset = value
            OnPropertyChanged("OwnersNode_NotOffset")
            Dim tmp As String = "{NULL}"

            If Not IsNothing(OwnersNode_NotOffset) Then
                tmp = OwnersNode_NotOffset.ToString()
            End If

            DisplayName = "Floor " & OwnersFloorNumber
        End Set
    End Property


    ''' <summary>
    ''' Default -1. Changing it only relabels; the nodes keep the old offset until the control or
    ''' its point changes.
    ''' </summary>
    Private _Offset As Double = -1 ' Offset for elevator
    Public Property Offset As Double
        Get
            Return _Offset
        End Get
        Set(value As Double)
            _Offset = value
            OnPropertyChanged("Offset")

            Dim tmp As String = "{NULL}"

            If Not IsNothing(OwnersNode_NotOffset) Then
                tmp = OwnersNode_NotOffset.ToString()
            End If

            DisplayName = "Floor " & OwnersFloorNumber
        End Set
    End Property

    Private _DisplayName As String = ""
    Public Property DisplayName As String
        Get
            ' A stored label of "Floor 2" reads as "Floor 2 -- TrueId: " followed by
            ' EllipseControlTrueId.
            Return _DisplayName & " -- TrueId: " & EllipseControlTrueId
        End Get
        Private Set(value As String)
            _DisplayName = value
            OnPropertyChanged("DisplayName")
        End Set
    End Property

    ''' <summary>
    ''' WithEvents binds PointChanged to the handler below and moves the subscription whenever the
    ''' field is reassigned.
    ''' </summary>
    Private WithEvents _TrueEllipseControl As EllipseControl = Nothing
    Public Property TrueEllipseControl As EllipseControl
        Get
            Return _TrueEllipseControl
        End Get
        Set(value As EllipseControl)
            Dim newVal As EllipseControl = value
            Dim oldVal As EllipseControl = _TrueEllipseControl

            ' The same instance is ignored; assigning Nothing swaps the control but leaves both
            ' nodes unchanged.
            If Not oldVal Is newVal Then
                _TrueEllipseControl = value

                If Not IsNothing(value) Then
                    ' With the control at (100, 200) and Offset 15, OwnersNode is (100, 215), and
                    ' OwnersNode_NotOffset takes the offset back off, giving (100, 200).
                    OwnersNode = New Node(CInt(value.Point.X), CInt(value.Point.Y) + Me.Offset, Me.OwnersFloorNumber)
                    OwnersNode_NotOffset = New Node(OwnersNode.X, OwnersNode.Y - Me.Offset, Me.OwnersFloorNumber)
                End If
            End If
        End Set
    End Property

    Private Sub _TrueEllipseControl_PointChanged(ByVal NewVal As Point) Handles _TrueEllipseControl.PointChanged
        OwnersNode = New Node(CInt(NewVal.X), CInt(NewVal.Y) + Offset, OwnersFloorNumber)
        OwnersNode_NotOffset = New Node(OwnersNode.X, OwnersNode.Y - Offset, OwnersFloorNumber)
    End Sub

    ''' <summary>
    ''' Link cleanup is skipped when OwnersNode is Nothing, but Parent.DeleteElevator is always
    ''' called, so Parent must be set.
    ''' </summary>
    Public Sub DeleteThisElevator()
        '* Remove the AssocNodes from THIS's AssocElevators' AssocNodes lists.

        If Not IsNothing(OwnersNode) Then

            For Each elevator As Elevator In AssocElevators

                '* Remove the corresponding node reference from elevator
                For i = elevator.AssocNodes.Count - 1 To 0 Step -1

                    If elevator.AssocNodes.Item(i).FloorNumber = OwnersFloorNumber Then
                        elevator.AssocNodes.RemoveAt(i)
                        Exit For
                    End If

                Next

                ' List.Remove drops only the first occurrence of this elevator and of this floor
                ' number.
                elevator.AssocElevators.Remove(Me)
                elevator.AssocFloorNumbers.Remove(OwnersFloorNumber)

                '* Add the other nodes to elevator
                For Each assocNode As Node In AssocNodes

                    ' Hands this elevator's other nodes to the survivor, skipping the survivor's
                    ' own floor and nodes it already holds, so the remaining elevators stay linked
                    ' to each other.
                    If assocNode.FloorNumber <> elevator.OwnersFloorNumber AndAlso
                        Not elevator.AssocNodes.Contains(assocNode) Then

                        elevator.AssocNodes.Add(assocNode)
                    End If

                Next

                For Each otherElevator As Elevator In AssocElevators

                    ' An elevator is never added to its own link list.
                    If Not elevator Is otherElevator Then

                        If Not elevator.AssocElevators.Contains(otherElevator) Then
                            elevator.AssocElevators.Add(otherElevator)
                        End If

                    End If

                Next

                For Each otherFloor As Integer In AssocFloorNumbers

                    If otherFloor <> elevator.OwnersFloorNumber Then

                        If Not elevator.AssocFloorNumbers.Contains(otherFloor) Then
                            elevator.AssocFloorNumbers.Add(otherFloor)
                        End If

                    End If

                Next
            Next
        End If

        Parent.DeleteElevator(Me)
    End Sub

    'implements INotifyPropertyChanged 
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public ReadOnly Property OnMenuItemDeleteClick() As ICommand
        Get
            If _OnMenuItemDeleteClick Is Nothing Then
                ' Built once on first read and reused afterwards.
                _OnMenuItemDeleteClick = New RelayCommand(AddressOf OnMenuItemDeleteClickExecute, AddressOf OnMenuItemDeleteClickCanExecute)
            End If

            Return _OnMenuItemDeleteClick
        End Get
    End Property

    ''' <summary>
    ''' Keeps the menu item disabled while no Parent is set.
    ''' </summary>
    Private Function OnMenuItemDeleteClickCanExecute() As Boolean
        If IsNothing(Parent) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private _OnMenuItemDeleteClick As RelayCommand

    Private Sub OnMenuItemDeleteClickExecute()
        ' Nothing is deleted here; the request goes through Parent's event, and the removal is
        ' left to whatever handles it.
        Parent.RaiseEvent_DeleteRequested()
    End Sub

End Class

Public Class Elevator2
    Public Property AssocElevator1_X As Double
End Class
