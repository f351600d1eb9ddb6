Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' One stop of a lift on a single floor. It follows its marker on the map and keeps links to the
''' lift's stops on other floors.
''' </summary>
<Serializable()> Public Class Elevator
    Implements INotifyPropertyChanged

    'This list contains all of the other Elevators on other Floors that have the same floor
    '   number as this elevator owner and are apart of the same Vertical Lift.
    Public AssocFloorNumbers As New List(Of Integer)

    'This is a list of all the Nodes on other floors that have the same location as this elevator
    '   owner and is apart of the same Vertical Lift.
    Public AssocNodes As New List(Of Node)

    'This is a public field that is used to reference to the true EllipseControl
    Public EllipseControlTrueId As String = ""

#Region "Parent And Associated Elevators"

    ''' <summary>
    ''' Gets or Sets the Vertical Lift in which the elevator is contained within.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Parent() As VerticalLiftEx = Nothing

    ''' <summary>
    ''' This is a list of all the other elevators that share the same Vertical Lift. This list is
    ''' updated automatically.
    ''' </summary>
    ''' <remarks></remarks>
    Public AssocElevators As New List(Of Elevator)

#End Region

#Region "Elevator Location"

    ''' <summary>
    ''' This is the floor number of this elevator owner.
    ''' </summary>
    ''' <remarks></remarks>
    Private _OwnersFloorNumber As Integer = Nothing
    ''' <summary>
    ''' Rebuilds the label as "Floor N". The getter appends the TrueId, so floor 3 reads "Floor 3 --
    ''' TrueId: " followed by EllipseControlTrueId.
    ''' </summary>
    Public Property OwnersFloorNumber() As Integer
        Get
            Return _OwnersFloorNumber
        End Get
        Set(value As Integer)

            _OwnersFloorNumber = value

            If Not IsNothing(OwnersNode_NotOffset) Then
                OwnersNode_NotOffset.ToString()
            End If

            'update the Elevator
            DisplayName = "Floor " & OwnersFloorNumber

        End Set
    End Property


    ''' <summary>
    ''' This is the node in the file that describes the elevator location. This property is only set
    '''     when loading the building. Be aware that,the position of the node does not change when
    '''     the FloorNode is changed by the user.
    ''' </summary>
    ''' <remarks></remarks>
    Private _AssocNode As Node = Nothing
    ''' <summary>
    ''' Only written from the OwnersNode setter, where it ends up as the last sibling node matched
    ''' for this floor.
    ''' </summary>
    Public Property AssocNode() As Node
        Get
            Return _AssocNode
        End Get
        Private Set(value As Node)
            _AssocNode = value
            OnPropertyChanged("AssocNode")
        End Set
    End Property


    ''' <summary>
    ''' This is the current node that represents the location of the Owner of this elevator. The value
    '''     of this property is updated when this FloorNode is changed by the user.
    ''' </summary>
    ''' <remarks></remarks>
    Private _OwnersNode As Node = Nothing
    Public Property OwnersNode() As Node
        Get
            Return _OwnersNode
        End Get
        Set(value As Node)
            'This is updating all the locations of the AssocNodes
            If Not IsNothing(value) AndAlso Not value.Equals(_OwnersNode) Then

                ' Moves every other stop's node for this floor to the new X and Y, so all stops of
                ' the lift agree on this floor's location. Only the first matching node per
                ' sibling is moved. A Nothing or equal value skips this step.
                For Each OtherElevator In AssocElevators
                    For i As Integer = 0 To OtherElevator.AssocNodes.Count - 1
                        If OtherElevator.AssocNodes(i).FloorNumber = OwnersFloorNumber Then
                            OtherElevator.AssocNodes(i).Position.X = value.X
                            OtherElevator.AssocNodes(i).Position.Y = value.Y
                            AssocNode = OtherElevator.AssocNodes(i)
                            Exit For
                        End If
                    Next
                Next
            End If

            ' The value is stored and announced even when propagation was skipped.
            _OwnersNode = value

            OnPropertyChanged("OwnersNode")
        End Set
    End Property

    ''' <summary>
    ''' This is the current node that represents the location of the owner's TrueEllipseControl. The value
    '''     of this property is updated when this FloorNode is changed by the user. This node does not have the
    '''     persistent offset.
    ''' </summary>
    ''' <remarks></remarks>
    Private _OwnersNode_NotOffset As Node = Nothing
    Public Property OwnersNode_NotOffset() As Node
        Get
            Return _OwnersNode_NotOffset
        End Get
        Set(value As Node)
            _OwnersNode_NotOffset = value

            OnPropertyChanged("OwnersNode_NotOffset")

            If Not IsNothing(OwnersNode_NotOffset) Then
                OwnersNode_NotOffset.ToString()
            End If

            'update the Elevator
            DisplayName = "Floor " & OwnersFloorNumber

        End Set
    End Property

#End Region

#Region "Public Properties"


#Region "General Properties"

    ''' <summary>
    ''' This is an offset value that is added to the position for display purposes. This
    '''     property is used to file the TrueEllipseControls that are associated with this
    '''     elevator.
    ''' </summary>
    Private _Offset As Double = -1
    ''' <summary>
    ''' Added to the marker's Y to form OwnersNode, and subtracted again for OwnersNode_NotOffset.
    ''' </summary>
    Public Property Offset() As Double
        Get
            Return _Offset
        End Get
        Set(value As Double)

            _Offset = value

            OnPropertyChanged("Offset")

            If Not IsNothing(OwnersNode_NotOffset) Then
                OwnersNode_NotOffset.ToString()
            End If

            'update the Elevator
            DisplayName = "Floor " & OwnersFloorNumber

        End Set
    End Property

    ''' <summary>
    ''' This is the name that is used to described this elevator.
    ''' </summary>
    Private _DisplayName As String = ""
    Public Property DisplayName() As String
        Get
            Return _DisplayName & " -- TrueId: " & EllipseControlTrueId
        End Get
        Private Set(value As String)
            _DisplayName = value
            OnPropertyChanged("DisplayName")
        End Set
    End Property

#End Region

#Region "TrueEllipseControl Associations"

    'This is the EllipseControl that is visibly represented the  on the map.
    Private WithEvents _TrueEllipseControl As EllipseControl = Nothing

    Public Property TrueEllipseControl() As EllipseControl
        Get
            Return _TrueEllipseControl
        End Get
        Set(value As EllipseControl)

            ' Assigning a WithEvents field moves the PointChanged handler from the old control to
            ' the new one.
            If _TrueEllipseControl IsNot value Then

                _TrueEllipseControl = value

                'We can assume that Elevator should have 'OwnersNode' already loaded
                If Not IsNothing(value) Then
                    ' OwnersNode must be set first, because the unshifted node is derived from it.
                    ' For example, with point (100.6, 50.4) and Offset -1, CInt gives 101 and 50.
                    ' OwnersNode Y is then 49, and NotOffset Y is 50.
                    OwnersNode = New Node(CInt(value.Point.X), CInt(value.Point.Y) + Offset, OwnersFloorNumber)
                    OwnersNode_NotOffset = New Node(OwnersNode.X, OwnersNode.Y - Offset, OwnersFloorNumber)
                End If

            End If
        End Set
    End Property

#End Region

#End Region


    Public ReadOnly Property OnMenuItemDeleteClick() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(x) OnMenuItemDeleteClickExecute(),
                                 Function() OnMenuItemDeleteClickCanExecute())
        End Get
    End Property

    ''' <summary>
    ''' CanExecute method for the ICommand OnMenuItemDeleteClick .
    ''' </summary>
    ''' <returns>The bool return value of CanExecute()</returns>
    ''' <remarks></remarks>
    Private Function OnMenuItemDeleteClickCanExecute() As Boolean

        ' Without a Parent there is no lift to raise the delete request on, so the command is
        ' disabled.
        If IsNothing(Parent) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Execute method for the ICommand OnMenuItemDeleteClick .
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnMenuItemDeleteClickExecute()
        'Delete the Vertical List and all its Elevators from the building.
        Parent.RaiseEvent_DeleteRequested()
    End Sub

#Region "Event Handlers"

    Private Sub _TrueEllipseControl_PointChanged(NewVal As Point) Handles _TrueEllipseControl.PointChanged

        ' A drag applies the same Offset arithmetic as attaching a control.
        OwnersNode = New Node(CInt(NewVal.X), CInt(NewVal.Y) + Offset, OwnersFloorNumber)
        OwnersNode_NotOffset = New Node(OwnersNode.X, OwnersNode.Y - Offset, OwnersFloorNumber)

    End Sub

#End Region

    ''' <summary>
    ''' This method is used to delete the elevator from the map.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteThisElevator()

        'Remove this Elevator from all the other Elevators
        If Not IsNothing(OwnersNode) Then
            ' Relinks the remaining stops before this one leaves. Each sibling drops its node and
            ' floor number for this floor and its link to this stop. It then inherits this stop's
            ' nodes, siblings and floor numbers, except its own floor and itself, with no
            ' duplicates. When OwnersNode is Nothing, relinking is skipped.
            For Each OtherElevator In AssocElevators

                'Delete the reference to this elevator in the other elevators
                For i As Integer = OtherElevator.AssocNodes.Count - 1 To 0 Step -1
                    ' Scanning backward with Exit For removes only the last node found for this
                    ' floor.
                    If OtherElevator.AssocNodes(i).FloorNumber = OwnersFloorNumber Then

                        OtherElevator.AssocNodes.RemoveAt(i)
                        Exit For
                    End If
                Next

                'Delete this elevator
                OtherElevator.AssocElevators.Remove(Me)

                'Delete all the references to the associated floor numbers
                OtherElevator.AssocFloorNumbers.Remove(OwnersFloorNumber)


                'Add all the associated nodes to the other elevator
                For Each OurAssocNode In AssocNodes
                    ' A sibling never gets a node for its own floor.
                    If OurAssocNode.FloorNumber <> OtherElevator.OwnersFloorNumber Then
                        If Not OtherElevator.AssocNodes.Contains(OurAssocNode) Then
                            OtherElevator.AssocNodes.Add(OurAssocNode)
                        End If
                    End If
                Next

                'Add all the Associated elevators
                For Each OurAssocElevator In AssocElevators
                    ' This stop's sibling list contains OtherElevator itself, which must not be
                    ' added to its own list.
                    If Not OtherElevator Is OurAssocElevator Then
                        If Not OtherElevator.AssocElevators.Contains(OurAssocElevator) Then
                            OtherElevator.AssocElevators.Add(OurAssocElevator)
                        End If
                    End If
                Next

                'Add all the associated floor numbers to the other elevator
                For Each OurAssocFloorNumber In AssocFloorNumbers
                    If OurAssocFloorNumber <> OtherElevator.OwnersFloorNumber Then
                        If Not OtherElevator.AssocFloorNumbers.Contains(OurAssocFloorNumber) Then
                            OtherElevator.AssocFloorNumbers.Add(OurAssocFloorNumber)
                        End If
                    End If
                Next

            Next
        End If

        ' Runs after relinking and requires Parent. It may remove the whole lift if fewer than two
        ' stops remain.
        Parent.DeleteElevator(Me)

    End Sub

#Region "PropertyChanged Interface"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class

    Public Class Elevator2
        Private _AssocElevator1_X As Double
        Public Property AssocElevator1_X As Double
            Get
                Return _AssocElevator1_X
            End Get
            Set(ByVal value As Double)
                _AssocElevator1_X = value
            End Set
        End Property
    End Class

#Region "Staircase"

    <Serializable()> Public Class Staircase

    Public FloorNodes As New List(Of FloorNode)

End Class
#End Region
