' Provides a WPF list item for one floor of a building. The item owns that floor's GraphPanel,
' tracks whether the floor has unsaved changes, and coordinates an edit lock through
' GlobalFunctions.CurrentProjectData. Name, number, map image and graph changes go through
' RaiseEventIsSavedChanged into IsFloorSaved, which asks for a lock when the floor first becomes
' unsaved. Lock state arrives in the LockStatus dependency property, either from a
' BackgroundWorker started when MapID changes or from RefreshLockedStatus; its change callback
' updates the lock icon, tooltips and selectability, and can force-close the open floor. Floor
' numbers are checked against the parent building's AllowedFloorNumbers, and the shared
' SelfReference, set when the context menu opens, lets the shared validation callback reach the
' floor being edited.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports SynoRia.RENTETORWebService
Imports Xceed
Imports System.Windows.Media.Imaging
Imports WpfCustomFileDialog

''' <summary>
''' Interaction logic for FloorToolBoxItem.xaml
''' </summary>
Partial Public Class FloorToolBoxItem : Inherits UserControl
    ''' <summary>
    ''' Leaves IsNew False, so a later MapID change starts a lock-status query and becoming unsaved
    ''' can request a lock.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeComponent()
        DoAfterInit()
    End Sub

    ''' <summary>
    ''' IsNew is assigned before DoAfterInit because DoAfterInit sets FloorName, which marks the
    ''' floor unsaved; a floor created with True therefore does not request a lock for its default
    ''' name.
    ''' </summary>
    Public Sub New(ByVal _IsNew As Boolean)
        MyBase.New()
        Call InitializeComponent()
        IsNew = _IsNew
        DoAfterInit()
    End Sub

#Region "PROPERTIES"

    ''' <summary>
    ''' Holds the LastUpdated of the first lock seen on this floor; MinValue means none is recorded.
    ''' RefreshLockedStatus compares a later status against it to decide whether to reload.
    ''' </summary>
    Private LastSavedDate As Date = Date.MinValue
    Public Shared LockStatusProperty As DependencyProperty =
        DependencyProperty.Register("LockStatus", GetType(LockStatus), GetType(SynoRia.FloorToolBoxItem), New PropertyMetadata(Nothing, AddressOf LockStatus_Changed))

    ''' <summary>
    ''' Resolves to one of two visual states. Nothing, an unlocked status or a lock held by this
    ''' user hides the lock grid, allows selection and restores the border tooltip from its Tag. A
    ''' lock held by another user shows the grid, the lock tooltips and blocks selection.
    ''' </summary>
    Private Shared Sub LockStatus_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim CurItm As SynoRia.FloorToolBoxItem = CType(o, SynoRia.FloorToolBoxItem)
        If IsNothing(e.NewValue) Then
            CurItm.GridLock.Visibility = Visibility.Collapsed
            CurItm.ToolTip = Nothing
            CurItm.CanSelect = True
            CurItm.SelectedBorder.ToolTip = CurItm.SelectedBorder.Tag
            Exit Sub
        End If
        Dim ls As LockStatus = e.NewValue
        If ls.IsLocked Then
            ' Only the first lock is recorded, so later refreshes do not move the baseline until
            ' RefreshLockedStatus resets it after a reload.
            If CurItm.LastSavedDate = Date.MinValue Then
                CurItm.LastSavedDate = ls.LastUpdated
            End If
            If ls.LockedById <> GlobalFunctions.UserInfo.id Then
                CurItm.SelectedBorder.ToolTip = "This floor is locked for editing." & vbCrLf & "Locked By:  " & ls.LockedByName & vbCrLf & "Locked Date:  " & ls.LockedAsOf.ToString
                CurItm.ToolTip = "This floor is locked for editing." & vbCrLf & "Locked By:  " & ls.LockedByName & vbCrLf & "Locked Date:  " & ls.LockedAsOf.ToString
                CurItm.GridLock.Visibility = Visibility.Visible
                CurItm.CanSelect = False
                ' If another user's lock lands on the floor open now, it is recorded as
                ' force-closed and the home window's floor-selection handler runs with Nothing to
                ' close it.
                If CurItm Is GlobalFunctions.CurrentlySelectedFloor Then
                    GlobalFunctions.ForceClosedFloor = CurItm
                    HomeWindow2.Instance.XPanderPanel1_FloorSelected(Nothing)
                End If
                ' Setting False skips the lock check in IsSelected, so the deselect is always
                ' applied.
                CurItm.IsSelected = False
            Else
                CurItm.ToolTip = Nothing
                CurItm.SelectedBorder.ToolTip = CurItm.SelectedBorder.Tag
                CurItm.GridLock.Visibility = Visibility.Collapsed
                CurItm.CanSelect = True
            End If
        Else
            CurItm.ToolTip = Nothing
            CurItm.SelectedBorder.ToolTip = CurItm.SelectedBorder.Tag
            CurItm.GridLock.Visibility = Visibility.Collapsed
            CurItm.CanSelect = True
        End If
    End Sub

    ''' <summary>
    ''' Defaults to True, so a floor with no lock information can be selected.
    ''' </summary>
    Public Shared CanSelectProperty As DependencyProperty = DependencyProperty.Register("CanSelect", GetType(Boolean), GetType(FloorToolBoxItem), New PropertyMetadata(True))
    Public Event Selected(sender As SynoRia.FloorToolBoxItem)
    Public Event DeleteRequested(sender As SynoRia.FloorToolBoxItem)

    Public Property DestCount As Integer = 0
    ''' <summary>
    ''' Must be set before a non-new floor gets its MapID or a floor number, because those callbacks
    ''' read its BuildingId, AllowedFloorNumbers and ElevatorGroups.
    ''' </summary>
    Public Property ParentBuilding As BuildingToolBoxItem = Nothing

    ''' <summary>
    ''' A new worker is assigned on each MapID change; WithEvents moves the DoWork and
    ''' RunWorkerCompleted handlers to the new instance.
    ''' </summary>
    Private WithEvents bwGetLockStatus As System.ComponentModel.BackgroundWorker

#Region "Locked Updater Timer"

    Private WithEvents LockedUpdateTimer As New System.Windows.Threading.DispatcherTimer

    ''' <summary>
    ''' Only renews a lock held by the current user, by calling LockFloor again at each tick.
    ''' </summary>
    Private Sub LockedUpdateTimer_Tick(sender As Object, e As EventArgs) Handles LockedUpdateTimer.Tick
        If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
            GlobalFunctions.CurrentProjectData.LockFloor(Me)
        End If
    End Sub

    ''' <summary>
    ''' Calling again while running changes nothing; the interval is set only when the timer starts.
    ''' </summary>
    Public Sub Start_LockedUpdateTimer()
        If Not LockedUpdateTimer.IsEnabled Then
            LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
            LockedUpdateTimer.Start()
        End If
    End Sub

    Public Sub Stop_LockedUpdateTimer()
        LockedUpdateTimer.Stop()
    End Sub

#End Region

#Region "Is Pending Save Changes Stuff"

    Public Event IsSavedChanged(IsSaved As Boolean)

    Public Property DataBaseId As Integer = -1

    Private _IsFloorSaved As Boolean = True
    ''' <summary>
    ''' Setting True clears both pending flags even when change monitoring is off; with monitoring
    ''' off the stored flag itself never changes.
    ''' </summary>
    Public Overloads Property IsFloorSaved As Boolean
        Get
            Return _IsFloorSaved
        End Get
        Set(value As Boolean)
            If value Then
                isPropertyPendingSave = False
                isGraphPendingSave = False
            End If
            If Not GlobalFunctions.DoMonitorBuildingFloorChanges Then
                Exit Property
            End If
            ' Repeating the current value does nothing, so a lock is requested only on the
            ' transition from saved to unsaved.
            If _IsFloorSaved = value Then 'leave
                Exit Property
            End If
            _IsFloorSaved = value
            If Not _IsFloorSaved Then
                ' A lock is requested only when no lock is held by anyone and the floor is not
                ' new; a lock held by another user is left alone.
                If (IsNothing(LockStatus) OrElse Not LockStatus.IsLocked) AndAlso Not IsNew Then
                    GlobalFunctions.CurrentProjectData.LockFloor(Me)
                End If
            Else
                ' Once saved there is nothing to keep locked, so the periodic lock renewal stops.
                Stop_LockedUpdateTimer()
            End If
        End Set
    End Property

    ''' <summary>
    ''' False only while another user holds the lock; a missing status counts as editable.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit As Boolean
        Get
            If (Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById <> GlobalFunctions.UserInfo.id) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Record whether the unsaved state came from a property (name, number, map image) or from the
    ''' graph; the undo/redo handler may only mark the floor saved when no property change is
    ''' pending.
    ''' </summary>
    Private isPropertyPendingSave As Boolean = False,
            isGraphPendingSave As Boolean = False
    ''' <summary>
    ''' New floors skip the lock query in MapId_Changed, never request a lock in IsFloorSaved, and
    ''' push their first floor number to the project data.
    ''' </summary>
    Public IsNew As Boolean = False

    ''' <summary>
    ''' Sets the pending flag for the given source and then drives IsFloorSaved to False, which may
    ''' request a lock; does nothing while monitoring is off.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(ByVal Saved As Boolean, ByVal FromProperty As Boolean)
        'Call this to update IsFloorSaved
        If Not GlobalFunctions.DoMonitorBuildingFloorChanges Then
            Exit Sub
        End If
        If FromProperty Then
            isPropertyPendingSave = True
        Else
            isGraphPendingSave = True
        End If
        IsFloorSaved = False
    End Sub

#End Region

#Region "LockStatus"

    ''' <summary>
    ''' Reloads only when the incoming status is unlocked, the current one was locked by another
    ''' user, a baseline date is recorded, and the new LastUpdated is later by at least one second.
    ''' Example: baseline 10:00:00 and LastUpdated 10:00:30 give sec = 30, so the floor reloads;
    ''' equal times give 0 and earlier times give a negative value, so neither reloads.
    ''' </summary>
    Public Sub RefreshLockedStatus(ByVal ls As LockStatus)
        Dim ShouldReload As Boolean = False
        If Not IsNothing(ls) AndAlso Not ls.IsLocked AndAlso
            Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso
            LockStatus.LockedById <> GlobalFunctions.UserInfo.id AndAlso
            LastSavedDate <> Date.MinValue Then
            'if lockstatus is not locked
            'and if my current lockstatus is locked and locked by not me
            'and if my "lastSavedDate" is > Date.minvalue
            '        then I should reload myself
            Dim sec As Integer = DateDiff(DateInterval.Second, LastSavedDate, ls.LastUpdated) 'if > 0 then ls.LastUpdated is AFTER my LastSavedDate
            If sec >= 0 Then
                If sec <> 0 Then
                    ShouldReload = True
                End If
            End If

        End If

        ' The new status is applied before any reload so the lock visuals clear first.
        LockStatus = ls
        If ShouldReload Then
            ' Clearing the baseline lets the next lock record a fresh LastUpdated.
            LastSavedDate = Date.MinValue
            GlobalFunctions.CurrentProjectData.LoadUpdatedFloor(Me)
        End If
    End Sub

    Public Property LockStatus As LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(value As LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property

#End Region

    Public Property CanSelect As Boolean
        Get
            Return GetValue(CanSelectProperty)
        End Get
        Set(value As Boolean)
            SetValue(CanSelectProperty, value)
        End Set
    End Property

    Private _IsSelected As Boolean = False
    ''' <summary>
    ''' Selecting is refused with a message while another user holds the lock, leaving the value
    ''' unchanged; deselecting is always allowed. Selected is raised on every set to True, even if
    ''' already selected.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            If value Then
                If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById <> GlobalFunctions.UserInfo.id Then
                    Xceed.Wpf.Toolkit.MessageBox.Show("Locked By:  " & LockStatus.LockedByName & vbCrLf & "Locked Date:  " & LockStatus.LockedAsOf.ToString, "This floor is locked for editing", Xceed.Wpf.Toolkit.MessageBoxButtonEx.OK, MessageBoxImage.Error)
                    Exit Property
                End If
            End If
            _IsSelected = value
            If value Then
                SelectedBorder.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                SelectedBorder.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))
                RaiseEvent Selected(Me)
            Else
                SelectedBorder.Background = Brushes.Transparent
                SelectedBorder.BorderBrush = Brushes.Transparent
            End If
        End Set
    End Property

    Public Property MyGraphPanel As GraphPanel
        Get
            Return GetValue(MyGraphPanelProperty)
        End Get
        Set(value As GraphPanel)
            SetValue(MyGraphPanelProperty, value)
        End Set
    End Property

    Public Shared MyGraphPanelProperty As DependencyProperty = DependencyProperty.Register("MyGraphPanel", GetType(GraphPanel), GetType(FloorToolBoxItem))
    ''' <summary>
    ''' Defaults to -1. WPF runs MapId_Changed only when the value actually changes, whereas
    ''' HasMapIDBeenSet is set on every assignment through this property.
    ''' </summary>
    Public Shared MapIDProperty As DependencyProperty = DependencyProperty.Register("MapID", GetType(Integer), GetType(FloorToolBoxItem), New PropertyMetadata(-1, AddressOf MapId_Changed))
    Public Property MapID As Integer
        Get
            Return GetValue(MapIDProperty)
        End Get
        Set(value As Integer)
            SetValue(MapIDProperty, value)
            HasMapIDBeenSet = True
        End Set
    End Property
    Public HasMapIDBeenSet As Boolean = False

    ''' <summary>
    ''' For existing floors, starts a background lock query with the parent building's id and the
    ''' new map id; the result is applied in bwGetLockStatus_RunWorkerCompleted.
    ''' </summary>
    Private Shared Sub MapId_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim CurItm As SynoRia.FloorToolBoxItem = CType(o, SynoRia.FloorToolBoxItem)
        If CurItm.IsNew Then
            Exit Sub
        End If
        CurItm.bwGetLockStatus = New System.ComponentModel.BackgroundWorker
        CurItm.bwGetLockStatus.RunWorkerAsync({CurItm.ParentBuilding.BuildingId, e.NewValue})
    End Sub

    ''' <summary>
    ''' Any change to the name, including the default set in DoAfterInit, marks a property change as
    ''' pending.
    ''' </summary>
    Public Shared FloorNameProperty As DependencyProperty = DependencyProperty.Register("FloorName", GetType(String), GetType(SynoRia.FloorToolBoxItem), New PropertyMetadata("Floor Name here *DepProp*", AddressOf FloorName_Changed))
    Public Property FloorName As String
        Get
            Return GetValue(FloorNameProperty)
        End Get
        Set(value As String)
            SetValue(FloorNameProperty, value)
        End Set
    End Property

    Private Shared Sub FloorName_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, FloorToolBoxItem).RaiseEventIsSavedChanged(False, True)
    End Sub

    ''' <summary>
    ''' Shared by every floor item; set when a floor's context menu or number submenu opens, so
    ''' FloorNumberValidateCallback, which has no instance, acts on that floor.
    ''' </summary>
    Private Shared SelfReference As SynoRia.FloorToolBoxItem = Nothing

    ''' <summary>
    ''' The validation callback always returns True, so no value is rejected; it only shows or hides
    ''' the error text.
    ''' </summary>
    Public Shared FloorNumberProperty As DependencyProperty = DependencyProperty.Register("FloorNumber", GetType(Nullable(Of Integer)), GetType(FloorToolBoxItem), New PropertyMetadata(AddressOf FloorNumber_Changed), AddressOf FloorNumberValidateCallback)
    Public Property FloorNumber As Nullable(Of Integer)
        Get
            Return GetValue(FloorNumberProperty)
        End Get
        Set(value As Nullable(Of Integer))
            SetValue(FloorNumberProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Ignores null numbers and floors without a parent building. The graph panel always takes the
    ''' new number. When the new entry is neither frozen nor used, the previous good number is
    ''' released and the new one is claimed. Example: moving from 3 to a free 5 frees entry 3
    ''' (pushed as unused if frozen, else cleared locally), pushes 5 as used, and sets
    ''' LastGoodFloorNum to 5.
    ''' </summary>
    Private Shared Sub FloorNumber_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim NewV As Nullable(Of Integer) = e.NewValue
        Dim OldV As Nullable(Of Integer) = e.OldValue
        If NewV.HasValue Then
            Dim cf As FloorToolBoxItem = CType(o, FloorToolBoxItem)
            If Not IsNothing(cf.ParentBuilding) Then
                Dim NewItm As FloorNumberInfo = cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = NewV.Value).ElementAtOrDefault(0)
                Dim OldItm As FloorNumberInfo = Nothing
                If cf.LastGoodFloorNum.HasValue Then
                    OldItm = cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = cf.LastGoodFloorNum.Value).ElementAtOrDefault(0)
                End If
                cf.MyGraphPanel.FloorNumber = NewV.Value
                Dim doDp As Boolean = False
                If Not NewItm.frozen AndAlso Not NewItm.used Then
                    'we can do this
                    doDp = True

                    If cf.LastGoodFloorNum.HasValue Then
                        If cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = cf.LastGoodFloorNum.Value).ElementAtOrDefault(0).frozen Then
                            Map_PushFloorNumberUsed(cf, cf.LastGoodFloorNum.Value, False)
                        Else
                            If cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = cf.LastGoodFloorNum.Value).ElementAtOrDefault(0).used Then
                                'free the last good number, the new one is used by THIS Floor below.
                                cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = cf.LastGoodFloorNum.Value).ElementAtOrDefault(0).used = False
                            End If
                        End If
                        Map_PushFloorNumberUsed(cf, NewV.Value, True)
                        cf.LastGoodFloorNum = NewV.Value
                    Else
                        ' With no previous good number, a new floor pushes its claim to the
                        ' project data, while an existing floor only marks the local entry used.
                        If cf.IsNew Then
                            'we are brand new
                            Map_PushFloorNumberUsed(cf, NewV.Value, True)
                        Else
                            'we are not new... LastGoodFloorNum should be valued
                            cf.ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = NewV.Value).ElementAtOrDefault(0).used = True
                        End If
                        cf.LastGoodFloorNum = NewV.Value
                    End If
                End If

                ' Elevators move only when the number was accepted and an earlier accepted number
                ' exists. The inner loop scans from the end, so in each group the highest-indexed
                ' elevator on the old floor is rebased: its owner node is rebuilt with the new
                ' floor number as the third coordinate, and its unoffset node's Y takes the same
                ' number.
                If doDp AndAlso cf.LastKnownFloorNumber <> Integer.MinValue Then
                    'this is for my elevators... 
                    For i As Integer = cf.ParentBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                        Dim group As VerticalLiftEx = cf.ParentBuilding.ElevatorGroups(i)
                        For j As Integer = group.Elevators.Count - 1 To 0 Step -1
                            Dim elev As Elevator = group.Elevators(j)
                            'only the first elevator owned by this floor in each group is moved
                            If elev.OwnersFloorNumber = cf.LastKnownFloorNumber Then
                                elev.OwnersFloorNumber = NewV.Value
                                elev.OwnersNode = New Node(elev.OwnersNode.X, elev.OwnersNode.Y, elev.OwnersFloorNumber)
                                elev.OwnersNode_NotOffset.Position.Y = elev.OwnersFloorNumber
                                Exit For
                            End If
                        Next
                    Next
                    cf.LastKnownFloorNumber = NewItm.number
                ElseIf doDp Then
                    ' The first accepted number only records the baseline, since no earlier floor
                    ' number exists to move elevators from.
                    cf.LastKnownFloorNumber = NewItm.number
                End If
                ' Reached for any non-null number on a floor with a parent building, including
                ' numbers that were not accepted.
                cf.RaiseEventIsSavedChanged(False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports a floor number's used state to the project data under the parent building's id.
    ''' </summary>
    Private Shared Sub Map_PushFloorNumberUsed(cf As FloorToolBoxItem, FloorNum As Integer, Used As Boolean)
        GlobalFunctions.CurrentProjectData.PushFloorNumberUsed(cf.ParentBuilding.BuildingId, FloorNum, Used)
    End Sub

    ''' <summary>
    ''' Runs before the value changes. With no SelfReference or parent it does nothing. It shows the
    ''' error only when a previous good number exists, the picked number differs from it, and the
    ''' entry is frozen or used. Example: last good 2, picking a used 4 shows the error; picking 2
    ''' again clears it; with no last good number a taken number also clears it.
    ''' </summary>
    Private Shared Function FloorNumberValidateCallback(value As Object) As Boolean
        If IsNothing(SelfReference) OrElse IsNothing(SelfReference.ParentBuilding) Then
            Return True
        End If

        Dim v As Nullable(Of Integer) = CType(value, Nullable(Of Integer))
        If v.HasValue Then
            Dim fni As FloorNumberInfo = SelfReference.ParentBuilding.AllowedFloorNumbers.Where(Function(f As FloorNumberInfo) f.number = v.Value).ElementAtOrDefault(0)

            Dim isOtherNumber As Nullable(Of Boolean)
            Dim lastGood As Nullable(Of Integer) = SelfReference.LastGoodFloorNum
            Dim pickedNumber As Integer = fni.number
            If lastGood.HasValue = False Then
                isOtherNumber = Nothing
            Else
                isOtherNumber = New Nullable(Of Boolean)(lastGood.GetValueOrDefault <> pickedNumber)
            End If
            If Not isOtherNumber.HasValue OrElse isOtherNumber.GetValueOrDefault Then
                If fni.frozen OrElse fni.used Then
                    If isOtherNumber.HasValue Then
                        SelfReference.ErrorMsgFloorNum.Text = "The floor number """ & value.ToString & """ has already been used by another floor."
                        SelfReference.InValidFloorNumberSelected = True
                    Else
                        SelfReference.InValidFloorNumberSelected = False
                    End If
                Else
                    SelfReference.InValidFloorNumberSelected = False
                End If
            Else
                SelfReference.InValidFloorNumberSelected = False
            End If
        Else
            SelfReference.InValidFloorNumberSelected = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Scans the floor items of the currently selected building, skipping SelfReference, and
    ''' returns True when another floor already has this number; a floor with no number never
    ''' matches because the nullable comparison yields Nothing.
    ''' </summary>
    Private Shared Function IsFloorUsed(FloorNum As Integer) As Boolean
        If IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then
            Return False
        End If
        For Each cf As Object In GlobalFunctions.CurrentlySelectedBuilding.FloorsStackPanel.Children
            'give myself permission to pick my "SelfReference" or "ME"
            If IsNothing(SelfReference) OrElse cf IsNot SelfReference Then
                If TypeOf (cf) Is FloorToolBoxItem Then
                    If CType(cf, FloorToolBoxItem).FloorNumber = FloorNum Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    Private _InValidFloorNumberSelected As Boolean = False
    ''' <summary>
    ''' Besides storing the flag, shows or collapses ErrorMsgFloorNum, and MenuItem1_SubmenuClosed
    ''' uses the flag to decide whether to revert the number.
    ''' </summary>
    Private Property InValidFloorNumberSelected As Boolean
        Get
            Return _InValidFloorNumberSelected
        End Get
        Set(value As Boolean)
            _InValidFloorNumberSelected = value
            If _InValidFloorNumberSelected Then
                If Not IsNothing(ErrorMsgFloorNum) Then
                    ErrorMsgFloorNum.Visibility = Visibility.Visible
                End If
            Else
                If Not IsNothing(ErrorMsgFloorNum) Then
                    ErrorMsgFloorNum.Visibility = Visibility.Collapsed
                End If
            End If
        End Set
    End Property

#End Region

#Region "EVENT HANDLERS"

    ''' <summary>
    ''' Loaded can fire again when the control re-enters the visual tree, so handlers are removed
    ''' before being added to keep a single subscription per panel.
    ''' </summary>
    Private Sub FloorToolBoxItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'show the selected orientation in the drop down button
        Dim bindFNI As New Binding("SelectedItem.Content")
        bindFNI.Source = lbNorth
        txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, bindFNI)
        If Not IsNothing(MyGraphPanel) Then
            RemoveHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            RemoveHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            RemoveHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
            AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            AddHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
        End If
        ' Tag holds the default tooltip, which LockStatus_Changed also restores when a lock is
        ' lifted.
        SelectedBorder.ToolTip = SelectedBorder.Tag
    End Sub

    ''' <summary>
    ''' A right click is marked handled and opens the floor options unless another user holds the
    ''' lock; any other button tries to select, which IsSelected may refuse.
    ''' </summary>
    Private Sub FloorToolBoxItem_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        If e.ChangedButton = MouseButton.Right Then
            e.Handled = True
            If IsNothing(LockStatus) OrElse Not LockStatus.IsLocked OrElse LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
                btnShowFloorOpts.IsChecked = True
            End If
        Else
            IsSelected = True
        End If
    End Sub

#End Region

#Region "Temp Workaround for the OpenImageWindow (_Take 2_)"
    ''' <summary>
    ''' The image dialog opens through the home window's size warning, which receives
    ''' ShowOpenImageDialog as the action to run.
    ''' </summary>
    Private Sub TextBox1_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus
        HomeWindow2.Instance.ShowChildWindow_ImgSizeWarn(AddressOf ShowOpenImageDialog)
    End Sub

    ''' <summary>
    ''' Folder of the last chosen image; while empty the dialog starts in the default map images
    ''' folder.
    ''' </summary>
    Private LastDir As String = ""
    ''' <summary>
    ''' The last floor number accepted as free. It is released when the number changes, restored
    ''' when the submenu closes on an invalid pick, and compared against in validation.
    ''' </summary>
    Public LastGoodFloorNum As Nullable(Of Integer) = Nothing

    ''' <summary>
    ''' The global flag marks the modal dialog as open for its whole lifetime, and the options menu
    ''' is closed first so it does not stay over the dialog.
    ''' </summary>
    Private Sub ShowOpenImageDialog()
        GlobalFunctions.IsOpenFileDialogOpen = True

        ctxMnuFloorOpts.IsOpen = False

        Dim Dlg As New OpenFileDialog(Of OpenImageWindow)
        Dlg.Filter = GlobalFunctions.OpenFileDialogFilter_Images
        Dlg.Multiselect = False

        Dlg.Title = "Select A Map Image"
        Dlg.FileDlgStartLocation = CType(1, WpfCustomFileDialog.AddonWindowLocation)
        Dlg.FileDlgDefaultViewMode = CType(28718, WpfCustomFileDialog.NativeMethods.FolderViewMode)
        Dlg.FileDlgOkCaption = "&Select"
        Dlg.FileDlgEnableOkBtn = False
        If String.IsNullOrEmpty(LastDir) Then
            Dlg.InitialDirectory = GlobalFunctions.DefaultMapImagesDir
        Else
            Dlg.InitialDirectory = LastDir
        End If
        Dlg.RestoreDirectory = True

        'shell special folder ids (CSIDL)
        Dlg.SetPlaces(New Object() {"c:\", 17, 6, 25, 39})

        ' ShowDialog returns a nullable result; only an explicit True is treated as a selection.
        Dim dr As Nullable(Of Boolean) = Dlg.ShowDialog()

        GlobalFunctions.IsOpenFileDialogOpen = False
        If dr.HasValue AndAlso dr.Value Then
            LastDir = IO.Path.GetDirectoryName(Dlg.FileName)
            TextBox1.Text = IO.Path.GetFileName(Dlg.FileName)
            ' The chosen file becomes the map path at once; it is replaced below if a 96 DPI copy
            ' is written.
            MyGraphPanel.MapImagePath = Dlg.FileName
            RaiseEventIsSavedChanged(False, True)

            Dim ToBeDisplayed As BitmapSource = Nothing
            Dim inImg As BitmapImage = Nothing
            Try
                ' Load errors are swallowed, leaving inImg Nothing so the URI fallback below is
                ' tried.
                inImg = Imaging.ImagePathToBitmapImage(Dlg.FileName)
            Catch ex As Exception

            End Try
            ' A BitmapImage's Width and Height are in device-independent units (pixels × 96 /
            ' DPI), so they differ from the pixel size when the file is not 96 DPI. Example: 1000
            ' px at 72 DPI gives Height ≈ 1333, more than 2 above, and at 192 DPI gives 500,
            ' below; both are re-encoded.
            If Not IsNothing(inImg) AndAlso (inImg.Height < inImg.PixelHeight OrElse
                                    inImg.Height - inImg.PixelHeight > 2 OrElse
                                    inImg.Width < inImg.PixelWidth OrElse
                                    inImg.Width - inImg.PixelWidth > 2) Then
                Try
                    Dim newPath As String = GlobalFunctions.DefaultMapImagesDir & IO.Path.GetFileName(Dlg.FileName)
                    If Not IsNothing(inImg) Then
                        'since we're going to do a transformation, the DPI values seem lost.
                        'Let's go forward and set the DPI explicitly.
                        Dim dpi As Double = 96
                        Dim width As Integer = inImg.PixelWidth
                        Dim height As Integer = inImg.PixelHeight
                        ' Rounds bits per row up to whole bytes. Example: 1001 px at 24 bpp gives
                        ' (24024 + 7) \ 8 = 3003 bytes.
                        Dim stride As Integer = (width * inImg.Format.BitsPerPixel + 7) \ 8 ' bytes per row
                        Dim pixelByteArray As Byte() = New Byte(height * stride - 1) {}
                        inImg.CopyPixels(pixelByteArray, stride, 0)
                        ' Rebuilding from raw pixels at 96 DPI makes the displayed size equal the
                        ' pixel size.
                        ToBeDisplayed = BitmapSource.Create(width, height, dpi, dpi, inImg.Format, inImg.Palette, pixelByteArray, stride)

                        'renew a file so as not to overwrite the original
                        Dim iterative As Integer = 0
                        ' Appends a counter before the extension until the name is free. Example:
                        ' map.png exists, so map1.png is tried; if that exists, the counter is
                        ' appended to the current name, giving map12.png.
                        While IO.File.Exists(newPath)
                            iterative += 1
                            Dim noPath As String = IO.Path.GetFileName(newPath)
                            Dim ext As String = IO.Path.GetExtension(newPath)
                            Dim newName As String = noPath.Replace(ext, "") & CStr(iterative) & ext
                            newPath = newPath.Replace(noPath, newName)
                        End While

                        ' FileMode.Create truncates any file at that path, so a file is written
                        ' only after the loop finds a free name.
                        Dim fs As New IO.FileStream(newPath, IO.FileMode.Create)
                        Try
                        ' The encoder follows the file extension; JPEG copies are saved at quality
                        ' 75.
                        Select Case IO.Path.GetExtension(newPath).ToLower
                            Case ".png"
                                Dim png As New PngBitmapEncoder
                                png.Interlace = PngInterlaceOption.Default
                                png.Frames.Add(BitmapFrame.Create(ToBeDisplayed))
                                png.Save(fs)
                            Case ".bmp", ".dib"
                                Dim bmp As New BmpBitmapEncoder
                                bmp.Frames.Add(BitmapFrame.Create(ToBeDisplayed))
                                bmp.Save(fs)
                            Case ".tiff", ".tif"
                                Dim tiff As New TiffBitmapEncoder
                                tiff.Frames.Add(BitmapFrame.Create(ToBeDisplayed))
                                tiff.Save(fs)
                            Case ".jpg", ".jpeg", ".jpe"
                                Dim jpg As New JpegBitmapEncoder
                                jpg.QualityLevel = 75
                                jpg.Frames.Add(BitmapFrame.Create(ToBeDisplayed))
                                jpg.Save(fs)
                            Case Else
                                Throw New NotSupportedException("Unsupported image format.")
                        End Select
                        Catch
                            fs.Close()
                            IO.File.Delete(newPath)
                            Throw
                        End Try
                        fs.Close()
                        ' The map path switches to the copy only after it has been written in
                        ' full.
                        MyGraphPanel.MapImagePath = newPath
                    End If

                Catch ex As Exception
                    If Not IsNothing(inImg) Then
                        ToBeDisplayed = inImg
                    End If
                End Try
            Else
                ' Used when the image is already close to 96 DPI or could not be loaded; a failed
                ' URI load leaves ToBeDisplayed Nothing.
                If Not IsNothing(inImg) Then
                    ToBeDisplayed = inImg
                Else
                    Try
                        ToBeDisplayed = New BitmapImage(New Uri(Dlg.FileName, UriKind.Absolute))
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' May assign Nothing when every load attempt failed.
            MyGraphPanel.MapImage = ToBeDisplayed
        End If
    End Sub
#End Region

#Region "Context Menu Options"

    ''' <summary>
    ''' Only asks for confirmation and raises DeleteRequested; the removal is left to whoever
    ''' handles the event.
    ''' </summary>
    Private Sub DeleteFloorToolStripMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click
        Dim r As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Floor", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo)
        If r = MessageBoxResult.Yes Then
            RaiseEvent DeleteRequested(Me)
        End If
    End Sub

    ''' <summary>
    ''' Records the spinner value as the last good number when its entry is free. If the spinner
    ''' then disagrees with FloorNumber, it is pushed back to FloorNumber. A null on either side
    ''' makes the nullable comparison Nothing, so no reset happens.
    ''' </summary>
    Private Sub nupFloorNumber_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles nupFloorNumber.ValueChanged
        Dim newNum As Nullable(Of Integer) = CType(e.NewValue, Nullable(Of Integer))
        If newNum.HasValue Then
            Dim np As FloorNumberInfo = ParentBuilding.AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = newNum.Value).ElementAtOrDefault(0)
            If Not np.frozen AndAlso Not np.used Then
                LastGoodFloorNum = newNum.Value
            End If
        End If
        If newNum <> FloorNumber Then
            nupFloorNumber.Value = FloorNumber
        End If
    End Sub

    ''' <summary>
    ''' Closes the drop-down after a pick, but not before it has loaded, so an initial selection
    ''' does not act on it.
    ''' </summary>
    Private Sub lbNorth_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbNorth.SelectionChanged
        If Not ddbNorth.IsLoaded Then
            Exit Sub
        End If
        ddbNorth.IsOpen = False
    End Sub

#End Region

#Region "GRAPH PANEL SUBSCRIPTIONS"

    Private Sub GraphPanel_EnableDisableUndoRedoFeature(CanUndo As Boolean, CanRedo As Boolean)
        Dim CurrentItemName As String = FloorName
        Dim UnDoRedoMatches As Boolean = MyGraphPanel.DoesUndoRedoIdsMatchLastSavedIds()
        ' When the undo position matches the last save, the graph is back to its saved state. If
        ' this user holds the lock and no property change is pending, the floor is marked saved
        ' and the lock is given back.
        If UnDoRedoMatches Then
            ' The graph no longer differs from the saved state, so its pending flag is cleared
            ' whether or not the floor can be marked saved.
            isGraphPendingSave = False
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso CanCurrentUserEdit AndAlso Not isPropertyPendingSave Then
                IsFloorSaved = True
                GlobalFunctions.CurrentProjectData.UnlockFloor(Me)
            End If
        Else
            'the floor lock timer SHOULD be restarted if we are ok with locking since
            'it auto-stops when IsFloorSaved = True
            RaiseEventIsSavedChanged(False, False)
        End If
    End Sub

    ''' <summary>
    ''' A new map image counts as a property change, not a graph change.
    ''' </summary>
    Private Sub GraphPanel_MapImageChanged()
        RaiseEventIsSavedChanged(False, True)
    End Sub

    ''' <summary>
    ''' Whatever IsSaved carries, RaiseEventIsSavedChanged sets the property-pending flag and marks
    ''' the floor unsaved.
    ''' </summary>
    Private Sub GraphPanel_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(IsSaved, True)
    End Sub


    ''' <summary>
    ''' Runs off the UI thread; the argument is the array built in MapId_Changed, holding the
    ''' building id first and the map id second.
    ''' </summary>
    Private Sub bwGetLockStatus_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        e.Result = GlobalFunctions.CurrentProjectData.GetFloorLockStatus(e.Argument(0), e.Argument(1))
    End Sub

    ''' <summary>
    ''' Runs back on the UI thread, where setting the dependency property is allowed; on error the
    ''' previous status is kept.
    ''' </summary>
    Private Sub bwGetLockStatus_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        If IsNothing(e.Error) Then
            LockStatus = e.Result
        End If
    End Sub

    ''' <summary>
    ''' Detaches from the old panel first so its events stop marking this floor unsaved, then
    ''' creates a new panel, points it back at this floor and subscribes to it.
    ''' </summary>
    Public Sub ApplyNewGraphPanel()
        If Not IsNothing(MyGraphPanel) Then
            RemoveHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            RemoveHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            RemoveHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
        End If
        MyGraphPanel = New GraphPanel
        MyGraphPanel.ParentFloor = Me
        AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
        AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
        AddHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
    End Sub

#End Region

    ''' <summary>
    ''' MinValue means no floor number has been accepted yet, so FloorNumber_Changed moves no
    ''' elevators.
    ''' </summary>
    Private LastKnownFloorNumber As Integer = Integer.MinValue
    ''' <summary>
    ''' Runs after InitializeComponent, since it binds named elements from the XAML.
    ''' </summary>
    Private Sub DoAfterInit()
        Me.DataContext = Application.Current
        'Create a graph panel when being initialized
        Dim tmpPnl As New GraphPanel
        ' A binding with a Source and no Path resolves to the source object itself, so
        ' MyGraphPanel reads back as tmpPnl.
        Dim myBind As New Binding
        myBind.Source = tmpPnl
        SetBinding(FloorToolBoxItem.MyGraphPanelProperty, myBind)
        MyGraphPanel.ParentFloor = Me

        ' One two-way binding feeds the label, the edit box and the tooltip, so editing the box
        ' updates FloorName and the others.
        Dim bindName As New Binding("FloorName")
        bindName.Source = Me
        bindName.Mode = BindingMode.TwoWay

        lblFloorName.SetBinding(TextBlock.TextProperty, bindName)
        txtFloorName.SetBinding(TextBox.TextProperty, bindName)
        tipName.SetBinding(TextBlock.TextProperty, bindName)

        Dim bindNumber As New Binding("FloorNumber")
        bindNumber.Source = Me
        bindNumber.Mode = BindingMode.TwoWay

        nupFloorNumber.SetBinding(Xceed.Wpf.Toolkit.IntegerUpDown.ValueProperty, bindNumber)
        tipNum.SetBinding(TextBlock.TextProperty, bindNumber)

        ' The default name comes from the selected building's floor count; setting it fires
        ' FloorName_Changed and marks the floor unsaved.
        If Not IsNothing(GlobalFunctions.CurrentlySelectedBuilding) Then FloorName = "Floor #" & GlobalFunctions.CurrentlySelectedBuilding.FloorCount

    End Sub


#Region "FLOOR CONTEXT MENU STUFF"

    ''' <summary>
    ''' Points SelfReference at this floor before its number can be edited, so validation acts on
    ''' it.
    ''' </summary>
    Private Sub MenuItem1_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles MenuItem1.SubmenuOpened
        SelfReference = Me
    End Sub

    ''' <summary>
    ''' On leaving the submenu after an invalid pick, assigning the last good number runs validation
    ''' and FloorNumber_Changed again to restore it; the error text is always hidden.
    ''' </summary>
    Private Sub MenuItem1_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles MenuItem1.SubmenuClosed
        If InValidFloorNumberSelected AndAlso LastGoodFloorNum.HasValue Then
            'quick hack to use the validation rule and reset on leave of the submenu item
            FloorNumber = LastGoodFloorNum
        End If
        ErrorMsgFloorNum.Visibility = Visibility.Collapsed
    End Sub

    'When the context menu closes, let the parent building re-sort its floors
    Private Sub ctxMnuFloorOpts_Closed(sender As Object, e As RoutedEventArgs) Handles ctxMnuFloorOpts.Closed
        ' After the options menu closes, the enclosing building re-sorts its floors so a changed
        ' number shows in order; a floor outside a building is left alone.
        Dim cb As BuildingToolBoxItem = VisualTreeHelperExtensions.FindAncestor(Of BuildingToolBoxItem)(Me)
        If Not IsNothing(cb) Then
            cb.SortFloors()
        End If
    End Sub

    'if the context menu opens, set the SelfReference in case i dont get focus
    Private Sub ctxMnuFloorOpts_Opened(sender As Object, e As RoutedEventArgs) Handles ctxMnuFloorOpts.Opened
        SelfReference = Me
    End Sub

#End Region

    ''' <summary>
    ''' Closes the options menu first, then follows the same warning and dialog path as focusing
    ''' TextBox1.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ctxMnuFloorOpts.IsOpen = False
        HomeWindow2.Instance.ShowChildWindow_ImgSizeWarn(AddressOf ShowOpenImageDialog)
    End Sub
End Class
