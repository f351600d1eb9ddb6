Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' A lift groups elevator stops on several floors. Besides PropertyChanged it raises one event per
''' setting, and each fires only when the value actually changes.
''' </summary>
<Serializable()> Public Class VerticalLiftEx
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' DisplayName reads ID, but ID is a plain field, so setting it raises no change notification.
    ''' </summary>
    Public ID As Integer = 0

    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.ExpandableObjectAttribute()>
    Public Property Elevators As New ObjectModel.ObservableCollection(Of Elevator)

#Region "Events"

    Public Event DeleteRequested(sender As VerticalLiftEx)
    Public Event DirectionChanged(sender As VerticalLiftEx, oldValue As VerticalLiftDirections)
    Public Event IsDisabledChanged(sender As VerticalLiftEx, newValue As Boolean)
    Public Event ElevatorDeleted(sender As VerticalLiftEx)
    Public Event TypeChanged(sender As VerticalLiftEx)
    Public Event WeightChanged(sender As VerticalLiftEx)

#End Region

#Region "Properties"

    Private _Name As String = ""

    Private _Direction As VerticalLiftDirections = VerticalLiftDirections.Both

    ''' <summary>
    ''' _Type and _Weight are public fields. Writing them directly skips PropertyChanged,
    ''' TypeChanged and WeightChanged.
    ''' </summary>
    Public _Type As VerticalLiftTypes = VerticalLiftTypes.Elevator

    Public _Weight As Integer = 3

    Private _IsDisabled As Boolean = False

    Private _DisplayNameColor As Media.Brush = Media.Brushes.Black

#End Region

#Region "PropertyChanged interface"

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler _
               Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' DisplayName is built from Name, so both notifications are raised together.
            If Not _Name = value Then
                _Name = value
                OnPropertyChanged("Name")
                OnPropertyChanged("DisplayName")
            End If
        End Set
    End Property

    Public Sub New()
    End Sub

#End Region
#Region "Methods"


#Region "Events"

    ''' <summary>
    ''' Method used to raise event "DeleteRequested" .
    ''' </summary>
    Public Sub RaiseEvent_DeleteRequested()
        ' A VB event can only be raised inside its own class. This method lets an Elevator ask its
        ' lift to raise DeleteRequested.
        RaiseEvent DeleteRequested(Me)
    End Sub
    ''' <summary>
    ''' Implementation of ICommand "OnMenuItemDeleteClick" used to delete Elevators
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OnMenuItemDeleteClick() As System.Windows.Input.ICommand
        Get
            ' Each read returns a new RelayCommand. CanExecute is always True, so the delete entry
            ' is always enabled.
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
        Return True
    End Function

    ''' <summary>
    ''' Execute method for the ICommand OnMenuItemDeleteClick .
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnMenuItemDeleteClickExecute()
        RaiseEvent DeleteRequested(Me)

    End Sub

#End Region
    ''' <summary>
    ''' Delete an Elevator from the Vertical Lift
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Public Sub DeleteElevator(ByVal sender As Elevator)

        'Remove the Elevator
        Elevators.Remove(sender)

        'Check to see if the Vertical List is Empty
        If Elevators.Count < 2 Then
            ' With fewer than two stops left, the whole lift is dropped from the building. For
            ' example, deleting one stop of a two-stop lift leaves a count of 1, and the lift is
            ' removed. In that case the save flag below is not touched.
            CurrentlySelectedBuilding.ElevatorGroups.Remove(Me)
            Exit Sub
        End If

        ' The building is marked unsaved only while floor changes are being monitored.
        If DoMonitorBuildingFloorChanges Then
            CurrentlySelectedBuilding.IsBuildingSaved = False
        End If

    End Sub


#Region "Property Changed Events"
    ''' <summary>
    ''' Set _Direction Property
    ''' </summary>
    ''' <remarks>
    ''' If the Previous direction of the Vertical Lift is different than the requested
    ''' Then set the value of the New Direction and Alert Users.
    ''' By Raising the DirectionChanged Event
    ''' </remarks>
    Public Property Direction As VerticalLiftDirections
        Get
            Return _Direction
        End Get
        Set(ByVal value As VerticalLiftDirections)
            If Not _Direction = value Then
                ' The old value is captured before it is overwritten, because DirectionChanged
                ' carries the previous direction. The new one can be read from the sender.
                Dim PreviousDirection As VerticalLiftDirections = _Direction

                'Set the New Direction
                _Direction = value
                OnPropertyChanged("Direction")
                RaiseEvent DirectionChanged(Me, PreviousDirection)

            End If
        End Set
    End Property

    Public Property Type As VerticalLiftTypes
        Get
            Return _Type
        End Get
        Set(ByVal value As VerticalLiftTypes)
            ' When Name is empty, DisplayName falls back to the Type text, so a type change can
            ' change the label.
            If Not _Type = value Then
                _Type = value
                OnPropertyChanged("Type")
                OnPropertyChanged("DisplayName")      'This will force the DisplayName to Update
                RaiseEvent TypeChanged(Me)

            End If
        End Set
    End Property

    Public Property Weight As Integer
        Get
            Return _Weight
        End Get
        Set(ByVal value As Integer)
            If Not _Weight = value Then
                _Weight = value
                OnPropertyChanged("Weight")
                RaiseEvent WeightChanged(Me)

            End If
        End Set
    End Property

    Public Property IsDisabled As Boolean
        Get
            Return _IsDisabled
        End Get
        Set(ByVal value As Boolean)
            If Not _IsDisabled = value Then
                _IsDisabled = value
                ' The color is set before IsDisabled is announced, so handlers of IsDisabled and
                ' IsDisabledChanged already see the matching color.
                If _IsDisabled Then
                    DisplayNameColor = Media.Brushes.Red
                Else
                    DisplayNameColor = Media.Brushes.Black
                End If

                OnPropertyChanged("IsDisabled")
                ' Unlike DirectionChanged, this event passes the new value.
                RaiseEvent IsDisabledChanged(Me, value)

            End If
        End Set
    End Property


    ''' <summary>
    ''' Vertical Lift DisplayNameColor Blk if enabled
    ''' Red if disabled
    ''' </summary>
    Public Property DisplayNameColor As Media.Brush
        Get
            Return _DisplayNameColor
        End Get
        Private Set(ByVal value As Media.Brush)
            ' Raises the notification even when the brush is unchanged. It is only set from
            ' IsDisabled.
            _DisplayNameColor = value
            OnPropertyChanged("DisplayNameColor")
        End Set
    End Property


    ''' <summary>
    '''  This is a get only property to retrieve the name of the Vertical List
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns ("#ID)  string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DisplayName() As String
        Get

            Dim DisplayedName As String
            ' For example, ID 4 with Name "North" gives "(#4) North". With an empty Name and Type
            ' Elevator it gives "(#4) Elevator".
            If Name.Length > 0 Then
                DisplayedName = "(#" & ID & ") " & Name
            Else
                DisplayedName = "(#" & ID & ") " & Type.ToString
            End If

            Return DisplayedName

        End Get
    End Property


#End Region

#End Region
End Class
