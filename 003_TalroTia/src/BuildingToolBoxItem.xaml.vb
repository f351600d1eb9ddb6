' Shows one building as a WPF toolbox item whose floors live in a stack panel, tracks whether the
' building has unsaved changes, and coordinates an edit lock with CurrentProjectData. Changing the
' name, the elevator groups or the entrances marks the building unsaved, which asks for a lock
' when no lock is held. Once started, a five-minute timer renews a lock the current user holds,
' and marking the building saved stops it. Lock status is fetched on a background worker when a
' numeric id is assigned, and its change callback shows the lock overlay and blocks expansion when
' another user holds the lock. Floors are added, deleted, given ids from local pools and sorted
' here, and the Selected property is kept in step with the expander's IsExpanded.
Imports System.ComponentModel
Imports System.Windows.Threading

Public Class BuildingToolBoxItem

    Public Property DataBaseId As Integer = -1
    ''' <summary>
    ''' When True, the IsBuildingSaved setter exits at once, so this building never becomes unsaved
    ''' and never requests a lock.
    ''' </summary>
    Public Property IsFakeOrTempBuilding As Boolean = False

    Private isFirstExpansion As Boolean = True

#Region "Selection"

    'smack all of this into BuildingToolBoxItem
    'so i can bind the expander's IsExpanded to the IsSelected property and prevent the foreground(bound to IsSelected)
    'and the expander's IsExpanded from getting out of sync.
    Private WithEvents bwGetLockStatus As BackgroundWorker
    ''' <summary>
    ''' A request to select this item once it is ready. Loaded honours it, and so does setting
    ''' ContentBorderHeightUpdated to True, which also clears it.
    ''' </summary>
    Public DoSelectAfterLoad As Boolean = False
    Public Event OnSelected(ByVal sender As BuildingToolBoxItem)
    Public Event DeleteRequested(ByVal sender As BuildingToolBoxItem)
    Public Event FloorSelected(ByVal sender As FloorToolBoxItem)
    Public Event AddNewFloorRequested(ByVal sender As BuildingToolBoxItem)
    ''' <summary>
    ''' Its change callback turns CanExpand into ExpanderVisibility, so blocking expansion hides the
    ''' expander toggle while keeping its layout space.
    ''' </summary>
    Public Shared CanExpandProperty As DependencyProperty = DependencyProperty.Register("CanExpand", _
                                                                                        GetType(Boolean), _
                                                                                        GetType(BuildingToolBoxItem), _
                                                                                        New PropertyMetadata(True, AddressOf CanExpand_Changed))
    Public Shared ExpanderVisibilityProperty As DependencyProperty = DependencyProperty.Register("ExpanderVisibility", _
                                                                                                 GetType(Visibility), _
                                                                                                 GetType(BuildingToolBoxItem), _
                                                                                                 New PropertyMetadata(Visibility.Visible))
    ''' <summary>
    ''' Holds the last lock state for this building. Its change callback drives the lock overlay,
    ''' the tooltip and CanExpand, and also captures LastSavedDate.
    ''' </summary>
    Public Shared LockStatusProperty As DependencyProperty = DependencyProperty.Register("LockStatus", _
                                                                                         GetType(RENTETORWebService.LockStatus), _
                                                                                         GetType(BuildingToolBoxItem), _
                                                                                         New PropertyMetadata(Nothing, AddressOf LockStatus_Changed))
    ''' <summary>
    ''' The property has no change callback logic. The highlight and the OnSelected event live in
    ''' the CLR setter, so they only run when code assigns Selected directly.
    ''' </summary>
    Public Shared SelectedProperty As DependencyProperty = DependencyProperty.Register("Selected", _
                                                                                       GetType(Boolean), _
                                                                                       GetType(BuildingToolBoxItem), _
                                                                                       New PropertyMetadata(False, AddressOf Selected_Changed))
    Public Shared BuildingTypeProperty As DependencyProperty = DependencyProperty.Register("BuildingType", _
                                                                                           GetType(BuildingType), _
                                                                                           GetType(BuildingToolBoxItem), _
                                                                                           New PropertyMetadata(BuildingType.Building))
    ''' <summary>
    ''' "{NULL}" is the starting name. BuildingId_Changed replaces it with "Building " plus the id
    ''' the first time an id is set.
    ''' </summary>
    Public Shared BuildingNameProperty As DependencyProperty = DependencyProperty.Register("BuildingName", _
                                                                                           GetType(String), _
                                                                                           GetType(BuildingToolBoxItem), _
                                                                                           New PropertyMetadata("{NULL}", AddressOf BuildingName_Changed))
    ''' <summary>
    ''' Its change callback claims the id in the toolbox's building id list, starts the lock fetch,
    ''' and renames default names to match the id.
    ''' </summary>
    Public Shared BuildingIdProperty As DependencyProperty = DependencyProperty.Register("BuildingId", _
                                                                                         GetType(String), _
                                                                                         GetType(BuildingToolBoxItem), _
                                                                                         New PropertyMetadata("BuildingId", AddressOf BuildingId_Changed))

    ''' <summary>
    ''' Kept by hand: AddFloor adds one and both delete paths subtract one. Merged floors are not
    ''' counted.
    ''' </summary>
    Public Property FloorCount As Integer = 0
    Public Property DestCount As Integer = 0
    Public IsForElevatorEditor As Boolean = False

    Public Property ElevatorGroups As New ObjectModel.ObservableCollection(Of VerticalLiftEx)

    Private LastSelectedFloor As FloorToolBoxItem = Nothing
    ''' <summary>
    ''' Date.MinValue is what VB treats as Nothing for Date, so the first locked status
    ''' LockStatus_Changed sees fills this in. RefreshLockedStatus compares later updates against
    ''' it.
    ''' </summary>
    Private LastSavedDate As Date = Date.MinValue

    ''' <summary>
    ''' Renews the lock while it runs. Start_LockedUpdateTimer starts it, and Stop_LockedUpdateTimer
    ''' or a building marked saved stops it.
    ''' </summary>
    Private WithEvents LockedUpdateTimer As New Threading.DispatcherTimer

    Private Sub LockedUpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LockedUpdateTimer.Tick
        'reaffirm that this building is locked by the current user.
        If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
            GlobalFunctions.CurrentProjectData.LockBuilding(Me)
        End If
    End Sub

    Public Sub Start_LockedUpdateTimer()
        ' Calling Start while the timer runs does nothing, so repeated calls do not reset the
        ' interval and delay the next renewal.
        If LockedUpdateTimer.IsEnabled Then
            'if it's already enabled, leave it alone
            Exit Sub
        End If
        LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
        LockedUpdateTimer.Start()
    End Sub

    Public Sub Stop_LockedUpdateTimer()
        LockedUpdateTimer.Stop()
    End Sub

#Region "Entrances"
    ''' <summary>
    ''' WithEvents so that BuildingEntrances_CollectionChanged marks the building unsaved when
    ''' entries are added or removed.
    ''' </summary>
    Public WithEvents BuildingEntrances As New ObjectModel.ObservableCollection(Of BuildingEntrance)
#End Region


    ''' <summary>
    ''' Changes behaviour in three places: a new building does not request a lock when it becomes
    ''' unsaved, does not claim its id or fetch its lock status when the id is set, and its floors
    ''' get frozen ids instead of used ones.
    ''' </summary>
    Public IsNew As Boolean = False
    ''' <summary>
    ''' Pool of floor ids from 0 to 500, filled in DoAfterInit. SetFloorID hands ids out from it and
    ''' the delete paths give them back by clearing frozen and used.
    ''' </summary>
    Public AllowedFloorIds As New List(Of IdInfo)
    ''' <summary>
    ''' Floor numbers from -50 to 500, filled in DoAfterInit. The delete paths look up the deleted
    ''' floor's number here, so that number must be in this range.
    ''' </summary>
    Public AllowedFloorNumbers As New List(Of FloorNumberInfo)
    Public FloorsLockedByElevatorTool As New List(Of FloorToolBoxItem)
    Private _IsBuildingSaved As Boolean = True
    Public Property IsBuildingSaved() As Boolean
        Get
            Return _IsBuildingSaved
        End Get
        Set(ByVal value As Boolean)
            'If Building Is Locked From Edits By Current User
            'Then IsBuildingSaved = False Is Undefined State... We Do Not Want To Be Notified As Such
            If IsFakeOrTempBuilding Then Exit Property
            ' The setter acts only while global change monitoring is on and the value really
            ' changes, so repeated edits request a lock once, not once per edit.
            If DoMonitorBuildingFloorChanges = True AndAlso _IsBuildingSaved <> value Then
                _IsBuildingSaved = value
                If _IsBuildingSaved = False Then
                    ' A lock is requested only when none is held. When another user holds the lock
                    ' nothing is requested, and CanExpand already stops that user from editing.
                    If IsNothing(LockStatus) OrElse LockStatus.IsLocked = False Then
                        If Not IsNew Then
                            'item is not locked, nor is it locked by current user, next save or useraction will force them into a lock
                            GlobalFunctions.CurrentProjectData.LockBuilding(Me)
                        End If
                    End If
                Else
                    ' Once saved, the held lock no longer needs renewing. The lock itself is not
                    ' released here.
                    Me.Stop_LockedUpdateTimer()
                End If
            End If

        End Set
    End Property
    ''' <summary>
    ''' Returns False only when a lock exists, is active, and belongs to another user. No status or
    ''' an unlocked status counts as editable.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit() As Boolean
        Get
            If IsNothing(LockStatus) = False AndAlso LockStatus.IsLocked = True AndAlso LockStatus.LockedById <> GlobalFunctions.UserInfo.id Then
                'Item Is Locked, And It IS NOT Locked By The Current User.  Access Denied
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Private _ContentBorderHeightUpdated As Boolean = False
    ''' <summary>
    ''' Setting this to True while DoSelectAfterLoad is pending consumes the flag and selects the
    ''' item, the same as the Loaded handler does.
    ''' </summary>
    Private Property ContentBorderHeightUpdated() As Boolean
        Get
            Return _ContentBorderHeightUpdated
        End Get
        Set(ByVal value As Boolean)
            _ContentBorderHeightUpdated = value
            If _ContentBorderHeightUpdated = True AndAlso DoSelectAfterLoad = True Then
                DoSelectAfterLoad = False
                Me.Selected = True
            End If
        End Set
    End Property
    Public Property CanExpand As Boolean
        Get
            Return GetValue(CanExpandProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanExpandProperty, value)
        End Set
    End Property
    Private Shared Sub CanExpand_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim tbi As BuildingToolBoxItem = CType(o, BuildingToolBoxItem)
        ' Hidden rather than Collapsed, so the header keeps its width whether or not the building
        ' can be expanded.
        If e.NewValue = True Then
            tbi.ExpanderVisibility = Visibility.Visible
        Else
            tbi.ExpanderVisibility = Visibility.Hidden
        End If
    End Sub
    Public Property ExpanderVisibility As Visibility
        Get
            Return GetValue(ExpanderVisibilityProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(ExpanderVisibilityProperty, value)
        End Set
    End Property
    Public Property LockStatus As RENTETORWebService.LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(ByVal value As RENTETORWebService.LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property
    Private Shared Sub LockStatus_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim tbi As BuildingToolBoxItem = CType(o, BuildingToolBoxItem)
        ' Nothing means the building was released, so the overlay, tooltip and expansion all
        ' return to their unlocked state.
        If IsNothing(e.NewValue) Then
            'building released
            tbi.GridLock.Visibility = Visibility.Collapsed
            tbi.CanExpand = True
            tbi.ToolTip = Nothing
        Else
            Dim ls As RENTETORWebService.LockStatus = CType(e.NewValue, RENTETORWebService.LockStatus)
            If ls.IsLocked = True Then
                ' Records the save time seen with the first lock. RefreshLockedStatus later
                ' compares against it to decide whether another user's save needs reloading.
                If tbi.LastSavedDate = Nothing Then
                    tbi.LastSavedDate = ls.LastUpdated
                End If

                'Building Is Locked
                If ls.LockedById <> GlobalFunctions.UserInfo.id Then
                    'and the lock is NOT held by the current user.

                    'don't steal a lock
                    'don't take a lock
                    tbi.ToolTip = "This building is locked for editing." & vbNewLine & _
                               "Locked By:  " & ls.LockedByName & vbNewLine & _
                               "Locked Date:  " & ls.LockedAsOf.ToString
                    ' The overlay and CanExpand False together keep another user's locked building
                    ' closed in this view.
                    tbi.GridLock.Visibility = Visibility.Visible
                    tbi.CanExpand = False
                Else
                    ' The lock is ours, so the item behaves as if it were unlocked.
                    tbi.ToolTip = Nothing
                    tbi.GridLock.Visibility = Visibility.Collapsed
                    tbi.CanExpand = True
                End If
            Else
                tbi.ToolTip = Nothing
                tbi.GridLock.Visibility = Visibility.Collapsed
                tbi.CanExpand = True
            End If
        End If
    End Sub
    Public Property Selected As Boolean
        Get
            Return GetValue(SelectedProperty)
        End Get
        Set(ByVal value As Boolean)
            ' SetValue runs first so that OnSelected handlers already read Selected as True.
            SetValue(SelectedProperty, value)

            If value = True Then
                RaiseEvent OnSelected(Me)
            End If

            If value = True Then
                'Add the highlight color
                BuildingExpander.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                BuildingExpander.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))
            Else
                'remove it
                BuildingExpander.Background = Brushes.Transparent
                BuildingExpander.BorderBrush = Brushes.Transparent
            End If

        End Set
    End Property
    Private Shared Sub Selected_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

    End Sub
    Public Property BuildingType As BuildingType
        Get
            Return GetValue(BuildingTypeProperty)
        End Get
        Set(ByVal value As BuildingType)
            SetValue(BuildingTypeProperty, value)
        End Set
    End Property
    Public Property BuildingName As String
        Get
            Return GetValue(BuildingNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(BuildingNameProperty, value)
        End Set
    End Property
    Private Shared Sub BuildingName_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim bti As BuildingToolBoxItem = CType(o, BuildingToolBoxItem)
        ' The name callback is how renames reach IsBuildingSaved. Renaming while monitoring is on
        ' can therefore request a lock.
        If DoMonitorBuildingFloorChanges = True Then
            bti.IsBuildingSaved = False
        End If
    End Sub
    Public Property BuildingId As String
        Get
            Return GetValue(BuildingIdProperty)
        End Get
        Set(ByVal value As String)
            SetValue(BuildingIdProperty, value)
        End Set
    End Property
    Private Shared Sub BuildingId_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Empty ids are ignored. Non-numeric ids skip the id bookkeeping and the lock fetch but
        ' still go through the rename step below.
        If String.IsNullOrEmpty(e.NewValue) = False Then
            ' Only existing buildings claim their id in the toolbox list. The claimed entry must
            ' be in that list, because the code reads the first match without checking that one
            ' exists.
            If IsNumeric(e.NewValue) = True AndAlso CType(o, BuildingToolBoxItem).IsNew = False Then
                'all we're doing here is saying, the one with i.id = e.NewId should no longer be able to be used.
                HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = e.NewValue)(0).frozen = False
                HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = e.NewValue)(0).used = True
                ' A fresh worker for each id change means a fetch still running for an earlier id
                ' does not stop this one from starting. Assigning the WithEvents field rewires
                ' DoWork and RunWorkerCompleted to the new worker.
                CType(o, BuildingToolBoxItem).bwGetLockStatus = New BackgroundWorker
                CType(o, BuildingToolBoxItem).bwGetLockStatus.RunWorkerAsync(e.NewValue)
            End If
            ' Only default names follow the id. For example, with old id 3, new id 7 and the name
            ' "Building 3", the name becomes "Building 7", while a name the user typed is kept.
            If CType(o, BuildingToolBoxItem).BuildingName = "Building Name here *DepProp*" Then
                CType(o, BuildingToolBoxItem).BuildingName = "Building " & e.NewValue
            ElseIf CType(o, BuildingToolBoxItem).BuildingName = "{NULL}" Then
                CType(o, BuildingToolBoxItem).BuildingName = "Building " & e.NewValue
            ElseIf CType(o, BuildingToolBoxItem).BuildingName = "Building " & e.OldValue Then
                CType(o, BuildingToolBoxItem).BuildingName = "Building " & e.NewValue
            End If
        End If
    End Sub
    Private Sub BuildingToolBoxItem_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'do a smarter binding of the IsExpanded Property of the BuildingExpander
        'to this one's Selected property so they never get out of sync.
        Dim myBinding As New Data.Binding("Selected")
        ' Binding to Selected with the default mode uses IsExpanded's own default, which is
        ' two-way. Expanding or collapsing by hand therefore writes Selected through SetValue, and
        ' the Expanded and Collapsed handlers run the setter logic.
        myBinding.Source = Me
        myBinding.Mode = Data.BindingMode.Default
        Me.BuildingExpander.SetBinding(Expander.IsExpandedProperty, myBinding)

        ' Removing before adding leaves exactly one subscription, even though DoAfterInit already
        ' subscribed and Unloaded may have removed it before a reload.
        RemoveHandler GlobalFunctions.GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged
        AddHandler GlobalFunctions.GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged

        If DoSelectAfterLoad = True Then
            Me.Selected = True
        End If

    End Sub
    Private Sub BuildingToolBoxItem_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler GlobalFunctions.GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged
    End Sub
    Private Sub GridAddFloor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles GridAddFloor.MouseUp
        RaiseEvent AddNewFloorRequested(Me)
    End Sub
    ''' <summary>
    ''' DoQuietly only picks which FloorToolBoxItem constructor is used. The new floor gets no MapID
    ''' here, so callers assign one with SetFloorID.
    ''' </summary>
    Public Function AddFloor(Optional ByVal DoQuietly As Boolean = False) As FloorToolBoxItem
        Dim ftbi As FloorToolBoxItem = CType(Nothing, FloorToolBoxItem)
        If DoQuietly Then
            ftbi = New FloorToolBoxItem(True)
        Else
            ftbi = New FloorToolBoxItem
        End If
        ftbi.ParentBuilding = Me
        AddHandler ftbi.Selected, AddressOf FloorToolBoxItem_Selected
        AddHandler ftbi.DeleteRequested, AddressOf FloorToolBoxItem_DeleteRequested
        AddHandler ftbi.IsSavedChanged, AddressOf FloorToolBoxItem_IsSavedChanged
        ' Taking the add-floor grid out and adding it back after the new floor keeps that grid
        ' last in the panel.
        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(ftbi)
        FloorsStackPanel.Children.Add(GridAddFloor)
        FloorCount += 1
        Return ftbi
    End Function
    ''' <summary>
    ''' Scans the pool from id 0 and takes the first entry that is neither frozen nor used. For
    ''' example, if 0 and 1 are used and 2 is free, MapID becomes 2. A new floor freezes its id and
    ''' an existing floor marks it used. If no entry is free, MapID is left as it was.
    ''' </summary>
    Public Sub SetFloorID(ByVal ftbi As FloorToolBoxItem)
        For i As Integer = 0 To AllowedFloorIds.Count - 1
            If AllowedFloorIds.Item(i).frozen = False AndAlso AllowedFloorIds.Item(i).used = False Then
                If ftbi.IsNew = True Then
                    AllowedFloorIds.Item(i).frozen = True
                Else
                    AllowedFloorIds.Item(i).used = True
                End If
                ftbi.MapID = AllowedFloorIds.Item(i).id
                Exit For
            End If
        Next
        If ftbi.IsNew = True Then
            'We Are Taking This New id, And Assigning It To The Building
            GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, CInt(Me.BuildingId), ftbi.MapID, True)
        End If
    End Sub
    ''' <summary>
    ''' Claims a known id, for example when loading an existing floor. The id must exist in
    ''' AllowedFloorIds (0 to 500), because the first match is read without a check.
    ''' </summary>
    Public Sub SetFloorID(ByVal ftbi As FloorToolBoxItem, ByVal id As Integer)
        CType(AllowedFloorIds.Where(Function(ii) ii.id = id)(0), IdInfo).used = True
        ftbi.MapID = id
    End Sub
    ''' <summary>
    ''' Has the same steps as FloorToolBoxItem_DeleteRequested except that an existing floor is not
    ''' added to DeletedFloors.
    ''' </summary>
    Public Sub DeleteFloor(ByVal ftbi As FloorToolBoxItem)
        'Remove Elevators On This Floor
        For x As Integer = ElevatorGroups.Count - 1 To 0 Step -1
            Dim group As VerticalLiftEx = ElevatorGroups(x)
            ' Walks each group from the end and removes at most one elevator per group whose
            ' OwnersFloorNumber matches the deleted floor.
            For y As Integer = group.Elevators.Count - 1 To 0 Step -1
                Dim elev As Elevator = group.Elevators(y)
                If elev.OwnersFloorNumber = ftbi.FloorNumber Then
                    elev.DeleteThisElevator()
                    Exit For
                End If
            Next
        Next
        ' The floor's destinations are subtracted from the globally selected building, not from
        ' this instance.
        GlobalFunctions.CurrentlySelectedBuilding.DestCount -= ftbi.DestCount
        FloorsStackPanel.Children.Remove(ftbi)
        FloorCount -= 1
        LastSelectedFloor = Nothing
        If ftbi.IsNew = True Then
            GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, CInt(Me.BuildingId), ftbi.MapID, False)
        End If
        ' Clearing both flags returns the id to the pool, so the next SetFloorID can hand it out
        ' again.
        CType(AllowedFloorIds.Where(Function(ii) ii.id = ftbi.MapID)(0), IdInfo).frozen = False
        CType(AllowedFloorIds.Where(Function(ii) ii.id = ftbi.MapID)(0), IdInfo).used = False
        ' Only a frozen floor number is reported back as free. The number must be in
        ' AllowedFloorNumbers (-50 to 500), because the first match is read without a check.
        If CType(AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = ftbi.FloorNumber)(0), FloorNumberInfo).frozen = True Then
            GlobalFunctions.CurrentProjectData.PushFloorNumberUsed(CInt(Me.BuildingId), CInt(ftbi.FloorNumber), False)
        End If

        ' FloorSelected with Nothing tells listeners the selected floor is gone, so they can fall
        ' back, for example through SelectLastFloor.
        If ftbi.IsSelected Then
            'Attempt to load last selected floor
            RaiseEvent FloorSelected(Nothing)
        End If

        'Remove Any Entrances Associated To The Deleted Floor
        For x As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            ' Iterating backwards lets RemoveAt drop several entrances on the same floor without
            ' skipping any.
            If BuildingEntrances.Item(x).Floor Is ftbi Then
                BuildingEntrances.RemoveAt(x)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Merged floors get no event handlers, no id and no FloorCount change. They are only placed
    ''' before the add-floor grid.
    ''' </summary>
    Public Function AddMergedFloor() As MergedFloorsToolBoxItem
        Dim mftbi As New MergedFloorsToolBoxItem
        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(mftbi)
        FloorsStackPanel.Children.Add(GridAddFloor)
        Return mftbi
    End Function
    ''' <summary>
    ''' Expander changes made through the two-way binding bypass the Selected setter, so these
    ''' handlers reassign Selected to apply the highlight and raise OnSelected.
    ''' </summary>
    Private Sub BuildingExpander_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BuildingExpander.Collapsed
        Me.Selected = False
    End Sub
    Private Sub BuildingExpander_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BuildingExpander.Expanded
        Me.Selected = True
    End Sub
    Private Sub FloorToolBoxItem_Selected(ByVal sender As FloorToolBoxItem)
        'we want to ensure only ONE floor is selected at all time.
        'before i was doing that by simply collapsing all the other expanders
        'but now i'm just doing it by ensuring ONLY one floortbi is selected at a time.
        For Each ftbi In FloorsStackPanel.Children
            ' Non-floor children such as merged floors and the add-floor grid are skipped.
            If TypeOf ftbi Is FloorToolBoxItem Then
                If ftbi IsNot sender Then
                    CType(ftbi, FloorToolBoxItem).IsSelected = False
                End If
            End If
        Next
        ' Remembered so that SelectLastFloor can bring the same floor back later.
        LastSelectedFloor = sender
        RaiseEvent FloorSelected(sender)
    End Sub
    Private Sub DeleteBuildingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles DeleteBuildingToolStripMenuItem.Click
        Dim msg As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Deleting this building will also delete all associated floors." & New String(vbNewLine, 2) & "This action cannot be undone.  Do you want to continue?", "Confirm Delete Building", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo)
        ' Any answer other than Yes cancels. The deletion itself is left to whoever handles
        ' DeleteRequested.
        If msg <> MessageBoxResult.Yes Then
            Exit Sub
        End If
        RaiseEvent DeleteRequested(Me)
    End Sub
    Private Sub txtBuildingName_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtBuildingName.Loaded

    End Sub
    Private Sub txtBuildingName_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtBuildingName.LostFocus

    End Sub
    Private Sub txtBuildingName_PreviewLostKeyboardFocus(ByVal sender As Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles txtBuildingName.PreviewLostKeyboardFocus
        ' Marking the event handled keeps keyboard focus in the name box while the rename submenu
        ' is open, so typing into it does not close the rename.
        If RenameBuildingToolStripMenuItem.IsSubmenuOpen Then e.Handled = True
    End Sub
    Private Sub txtBuildingName_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles txtBuildingName.PreviewMouseMove

    End Sub
    Private Sub txtBuildingName_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles txtBuildingName.SizeChanged

    End Sub

#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DoAfterInit()
    End Sub
    Public Sub New(ByVal _IsNew As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        IsNew = _IsNew
        DoAfterInit()
    End Sub
    ''' <summary>
    ''' Shared by both constructors. The name label and the name box both bind two-way to
    ''' BuildingName, so editing the box renames the building and may mark it unsaved.
    ''' </summary>
    Private Sub DoAfterInit()
        Dim mypropBinding As New Data.Binding("BuildingName")
        mypropBinding.Source = Me
        mypropBinding.Mode = Data.BindingMode.TwoWay
        lblBuildingName.SetBinding(TextBlock.TextProperty, mypropBinding)
        txtBuildingName.SetBinding(TextBox.TextProperty, mypropBinding)

        For x As Integer = -50 To 500
            AllowedFloorNumbers.Add(New FloorNumberInfo(x))
        Next

        AddHandler GlobalFunctions.GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged
        AddHandler ElevatorGroups.CollectionChanged, AddressOf ElevatorGroups_CollectionChanged

        For x As Integer = 0 To 500
            AllowedFloorIds.Add(New IdInfo(x))
        Next

    End Sub

    Private Sub GlobalEventThingy_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
        ' Runs only when the user leaves the elevator tool and this is the selected building. It
        ' repeats the flag refresh in UpdateAllNodeVerticalLiftStatuses.
        If OldTool = "ElevatorTool" AndAlso CurrentlySelectedBuilding Is Me Then
            'Refresh Node VerticalLift Statuses
            For Each o In FloorsStackPanel.Children
                If TypeOf o Is FloorToolBoxItem Then
                    Dim ftbi As FloorToolBoxItem = CType(o, FloorToolBoxItem)
                    Dim VerticalLiftNodeIndexes As New List(Of Integer)
                    For Each group As VerticalLiftEx In ElevatorGroups
                        For Each elev As Elevator In group.Elevators
                            If IsNothing(elev.TrueEllipseControl) = False Then
                                Dim nodeIndex As Integer = ftbi.MyGraphPanel.NodesPanel.Children.IndexOf(elev.TrueEllipseControl)
                                If nodeIndex >= 0 Then
                                    VerticalLiftNodeIndexes.Add(nodeIndex)
                                    Dim myEllipse As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children.Item(nodeIndex), EllipseControl)
                                    If group.Type = VerticalLiftTypes.Elevator Then
                                        myEllipse.IsElevator = True
                                        myEllipse.IsEscalator = False
                                        myEllipse.IsStaircase = False
                                    ElseIf group.Type = VerticalLiftTypes.Escalator Then
                                        myEllipse.IsElevator = False
                                        myEllipse.IsEscalator = True
                                        myEllipse.IsStaircase = False
                                    ElseIf group.Type = VerticalLiftTypes.Stairs Then
                                        myEllipse.IsElevator = False
                                        myEllipse.IsEscalator = False
                                        myEllipse.IsStaircase = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                    For x As Integer = 0 To ftbi.MyGraphPanel.NodesPanel.Children.Count - 1
                        If VerticalLiftNodeIndexes.Contains(x) = False Then
                            Dim myEllipse As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children.Item(x), EllipseControl)
                            myEllipse.IsElevator = False
                            myEllipse.IsEscalator = False
                            myEllipse.IsStaircase = False
                        End If
                    Next
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' For each floor, finds each elevator's ellipse among that floor's nodes and sets its flag
    ''' from the group's type, then clears all three flags on every other node. Every child of
    ''' NodesPanel must be an EllipseControl for these casts to work.
    ''' </summary>
    Public Sub UpdateAllNodeVerticalLiftStatuses()
        For Each o In FloorsStackPanel.Children
            If TypeOf o Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = CType(o, FloorToolBoxItem)
                Dim VerticalLiftNodeIndexes As New List(Of Integer)
                For Each group As VerticalLiftEx In ElevatorGroups
                    For Each elev As Elevator In group.Elevators
                        If IsNothing(elev.TrueEllipseControl) = False Then
                            ' IndexOf returns -1 when the elevator's ellipse is on another floor,
                            ' so each elevator only affects the floor that holds its node.
                            Dim nodeIndex As Integer = ftbi.MyGraphPanel.NodesPanel.Children.IndexOf(elev.TrueEllipseControl)
                            If nodeIndex >= 0 Then
                                VerticalLiftNodeIndexes.Add(nodeIndex)
                                Dim myEllipse As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children.Item(nodeIndex), EllipseControl)
                                ' For example, on a floor with four nodes where an Escalator
                                ' group's ellipse sits at index 2, node 2 gets IsEscalator True
                                ' and nodes 0, 1 and 3 are cleared by the loop below.
                                If group.Type = VerticalLiftTypes.Elevator Then
                                    myEllipse.IsElevator = True
                                    myEllipse.IsEscalator = False
                                    myEllipse.IsStaircase = False
                                ElseIf group.Type = VerticalLiftTypes.Escalator Then
                                    myEllipse.IsElevator = False
                                    myEllipse.IsEscalator = True
                                    myEllipse.IsStaircase = False
                                ElseIf group.Type = VerticalLiftTypes.Stairs Then
                                    myEllipse.IsElevator = False
                                    myEllipse.IsEscalator = False
                                    myEllipse.IsStaircase = True
                                End If
                            End If
                        End If
                    Next
                Next
                ' Nodes not found in any group are reset, so a node that used to be an elevator
                ' loses its marking.
                For x As Integer = 0 To ftbi.MyGraphPanel.NodesPanel.Children.Count - 1
                    If VerticalLiftNodeIndexes.Contains(x) = False Then
                        Dim myEllipse As EllipseControl = CType(ftbi.MyGraphPanel.NodesPanel.Children.Item(x), EllipseControl)
                        myEllipse.IsElevator = False
                        myEllipse.IsEscalator = False
                        myEllipse.IsStaircase = False
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handles a floor's own delete request. Unlike DeleteFloor, an existing floor is added to
    ''' DeletedFloors, while a new floor only gives back its pushed id claim.
    ''' </summary>
    Private Sub FloorToolBoxItem_DeleteRequested(ByVal sender As FloorToolBoxItem)
        'Remove Elevators On This Floor
        For x As Integer = ElevatorGroups.Count - 1 To 0 Step -1
            Dim group As VerticalLiftEx = ElevatorGroups(x)
            For y As Integer = group.Elevators.Count - 1 To 0 Step -1
                Dim elev As Elevator = group.Elevators(y)
                If elev.OwnersFloorNumber = sender.FloorNumber Then
                    elev.DeleteThisElevator()
                    Exit For
                End If
            Next
        Next
        GlobalFunctions.CurrentlySelectedBuilding.DestCount -= sender.DestCount
        FloorsStackPanel.Children.Remove(sender)
        FloorCount -= 1
        LastSelectedFloor = Nothing
        If sender.IsNew = True Then
            GlobalFunctions.CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, CInt(Me.BuildingId), sender.MapID, False)
        Else
            GlobalFunctions.CurrentProjectData.DeletedFloors.Add(sender)
        End If
        ' Returns the id to the pool. The floor's MapID must still be in AllowedFloorIds, because
        ' the first match is read without a check.
        AllowedFloorIds.Where(Function(ii) ii.id = sender.MapID)(0).frozen = False
        AllowedFloorIds.Where(Function(ii) ii.id = sender.MapID)(0).used = False
        If CType(AllowedFloorNumbers.Where(Function(fni As FloorNumberInfo) fni.number = sender.FloorNumber)(0), FloorNumberInfo).frozen = True Then
            GlobalFunctions.CurrentProjectData.PushFloorNumberUsed(CInt(Me.BuildingId), CInt(sender.FloorNumber), False)
        End If

        ' Listeners get Nothing so they can choose another floor to show.
        If sender.IsSelected Then
            'Attempt to load last selected floor
            RaiseEvent FloorSelected(Nothing)
        End If

        'Remove Any Entrances Associated To The Deleted Floor
        For x As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances.Item(x).Floor Is sender Then
                BuildingEntrances.RemoveAt(x)
            End If
        Next

    End Sub
    Private Sub AvailableFloorNumbers_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

    End Sub
    ''' <summary>
    ''' Raises FloorSelected only when a remembered floor is still in the panel and the current user
    ''' may edit it. Otherwise it does nothing.
    ''' </summary>
    Public Sub SelectLastFloor()
        If IsNothing(LastSelectedFloor) Then Return
        If FloorsStackPanel.Children.Contains(LastSelectedFloor) = False Then Return
        If LastSelectedFloor.CanCurrentUserEdit = False Then Return
        RaiseEvent FloorSelected(LastSelectedFloor)
    End Sub
    ''' <summary>
    ''' Orders the floors in ascending number. Each pass scans from the end for a floor whose number
    ''' matches the smallest remaining one and moves it to the end. For example, floors 3, 1 and 2
    ''' are moved in the order 1, 2, 3, which leaves them as 1, 2, 3.
    ''' </summary>
    Public Sub SortFloors()
        Dim FloorNumberListing As New List(Of Integer)
        For Each o In FloorsStackPanel.Children
            If TypeOf o Is FloorToolBoxItem Then
                ' Late-bound through Object, so every FloorToolBoxItem child must expose
                ' FloorNumber.
                FloorNumberListing.Add(CType(o, Object).FloorNumber)
            End If
        Next
        FloorNumberListing.Sort()
        'Remove/Readd All Floors
ReSort:
        For x As Integer = FloorsStackPanel.Children.Count - 1 To 0 Step -1
            Dim o As Object = FloorsStackPanel.Children.Item(x)
            If TypeOf o Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = CType(o, FloorToolBoxItem)
                ' Each match consumes the head of the sorted list, so after as many passes as
                ' there are floors every floor has been moved once.
                If ftbi.FloorNumber = FloorNumberListing.Item(0) Then
                    FloorsStackPanel.Children.Remove(o)
                    FloorsStackPanel.Children.Add(o)
                    FloorNumberListing.RemoveAt(0)
                    Exit For
                End If
            End If
        Next
        ' The loop repeats until every listed number has been placed.
        If FloorNumberListing.Count > 0 Then
            GoTo ReSort
        End If
        ' Floors moved to the end would otherwise sit after the add-floor grid, so the grid is
        ' moved back to the last place.
        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(GridAddFloor)
    End Sub

    ''' <summary>
    ''' Reacts only to adding, removing or replacing groups. Changes inside a group's Elevators list
    ''' are not seen here.
    ''' </summary>
    Private Sub ElevatorGroups_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If DoMonitorBuildingFloorChanges = True Then
            IsBuildingSaved = False
        End If
    End Sub

    Private Sub BuildingExpander_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles BuildingExpander.MouseUp
        ' Right-clicks are always marked handled. The options menu opens only when no lock is held
        ' or the current user holds it, so another user's locked building shows no menu.
        If e.ChangedButton = Input.MouseButton.Right Then
            e.Handled = True
            If IsNothing(LockStatus) OrElse LockStatus.IsLocked = False OrElse LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
                btnShowBuildingOpts.IsChecked = True
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' This runs on a worker thread and only makes the service call. LockStatus is a dependency
    ''' property, so it is set in RunWorkerCompleted, which BackgroundWorker raises on the thread
    ''' that started it. If the call throws, the error arrives in e.Error and LockStatus is left as it is.
    ''' </summary>
    Private Sub bwGetLockStatus_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        Console.WriteLine("bwGetLockStatus(" & e.Argument.ToString & ")")

        ' The argument is the new BuildingId value passed from BuildingId_Changed.
        e.Result = GlobalFunctions.CurrentProjectData.GetBuildingLockStatus(e.Argument)
    End Sub
    Private Sub bwGetLockStatus_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        If IsNothing(e.Error) = False Then Exit Sub
        ' Setting LockStatus here runs LockStatus_Changed on the UI thread, which updates the
        ' overlay and CanExpand.
        LockStatus = CType(e.Result, RENTETORWebService.LockStatus)
    End Sub

    ''' <summary>
    ''' Applies a lock status pushed from outside. Before storing it, it checks whether another
    ''' user's lock has just been released with a newer save, and reloads the building if so.
    ''' </summary>
    Public Sub RefreshLockedStatus(ByVal ls As RENTETORWebService.LockStatus)
        'if there's a lock, there shouldn't be edits to make
        'if the lock is ours, we can press onward and forward as usual
        Dim DoPromptUpdate As Boolean = False
        ' A reload is considered only when the new status is unlocked, the old one was locked by
        ' someone else, and a save date was recorded.
        If IsNothing(ls) = False AndAlso _
                ls.IsLocked = False AndAlso _
                IsNothing(LockStatus) = False AndAlso _
                LockStatus.IsLocked = True AndAlso _
                LockStatus.LockedById <> GlobalFunctions.UserInfo.id AndAlso _
                LastSavedDate <> Nothing Then
            'Building Was Locked
            Dim Diff As Integer = DateDiff(DateInterval.Second, LastSavedDate, ls.LastUpdated)
            If Diff < 0 Then
                'new save is from the past
            ElseIf Diff = 0 Then
                'same save
            Else
                'newsave is from the future
                DoPromptUpdate = True
            End If
        End If
        If DoPromptUpdate Then
            ' Clearing the date lets the next locked status record a fresh one through
            ' LockStatus_Changed.
            LastSavedDate = Nothing
            CurrentProjectData.LoadUpdatedBuilding(Me)
        End If
        ' Assigned after any reload, so LockStatus_Changed then clears the overlay for the
        ' released lock.
        LockStatus = ls
    End Sub

    Public Sub ClearLastSelectedFloor()
        LastSelectedFloor = Nothing
    End Sub

    ''' <summary>
    ''' Detaches the three handlers AddFloor attached, so a floor removed elsewhere no longer
    ''' reaches this building.
    ''' </summary>
    Public Sub RemoveFloorEventHandlers(ByVal ftbi As FloorToolBoxItem)
        RemoveHandler ftbi.Selected, AddressOf FloorToolBoxItem_Selected
        RemoveHandler ftbi.DeleteRequested, AddressOf FloorToolBoxItem_DeleteRequested
        RemoveHandler ftbi.IsSavedChanged, AddressOf FloorToolBoxItem_IsSavedChanged
    End Sub
    Private Sub FloorToolBoxItem_IsSavedChanged(ByVal IsSaved As Boolean)

    End Sub
    Private Sub BuildingEntrances_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles BuildingEntrances.CollectionChanged
        If DoMonitorBuildingFloorChanges = True Then
            ' Only Add and Remove mark the building unsaved. Any other action, such as Replace,
            ' Move or Reset, shows a message box naming the action and leaves the saved state
            ' unchanged.
            If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
                IsBuildingSaved = False
            ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
                IsBuildingSaved = False
            Else
                MsgBox("BuildingEntrances_CollectionChanged(e.Action:  " & e.Action.ToString & ")")
            End If
        End If
    End Sub
End Class
