' Code-behind for a WPF tool-box entry that stands for one building: it holds the building's floor
' items in a stack panel, tracks whether the building has unsaved edits, and reflects an edit lock
' fetched in the background. Setting a numeric BuildingId on an item that isn't new marks that id
' in the campus toolbox and starts a background lock lookup. The lookup's result is stored in
' LockStatus, whose change callback drives the lock icon, the tooltip and CanExpand. Floors,
' elevator groups, entrances and renames all report changes through IsBuildingSaved, which asks
' CurrentProjectData to lock the building when it first turns unsaved while
' DoMonitorBuildingFloorChanges is on. Floor ids and floor numbers come from fixed pools filled in
' DoAfterInit, and their entries are flagged frozen or used as floors are added and removed.
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows
Imports Odyssey
Imports Xceed.Wpf.Toolkit

Public Class BuildingToolBoxItem

    Public Property DataBaseId As Integer = -1
    ''' <summary>
    ''' When True, the IsBuildingSaved setter ignores every assignment, so the item never turns
    ''' unsaved and never requests a lock.
    ''' </summary>
    Public Property IsFakeOrTempBuilding As Boolean = False

    Private isFirstExpansion As Boolean = True
    ''' <summary>
    ''' Replaced with a new worker each time BuildingId changes to a numeric id on an item that
    ''' isn't new. Because the field is WithEvents, each assignment moves the DoWork and
    ''' RunWorkerCompleted handlers from the old worker to the new one.
    ''' </summary>
    Private WithEvents bwGetLockStatus As BackgroundWorker

    ''' <summary>
    ''' When set before the control loads, the Loaded handler selects, and so expands, the building.
    ''' The ContentBorderHeightUpdated setter also selects it and clears the flag.
    ''' </summary>
    Public DoSelectAfterLoad As Boolean = False
    Public Event OnSelected(sender As BuildingToolBoxItem)
    Public Event DeleteRequested(sender As BuildingToolBoxItem)
    ''' <summary>
    ''' Raised with Nothing when the selected floor is deleted, so listeners see that no floor is
    ''' active.
    ''' </summary>
    Public Event FloorSelected(sender As FloorToolBoxItem)
    Public Event AddNewFloorRequested(sender As BuildingToolBoxItem)

    ''' <summary>
    ''' AddFloor increments this and each floor deletion decrements it. Merged-floor items added by
    ''' AddMergedFloor are not counted.
    ''' </summary>
    Public Property FloorCount As Integer = 0
    Public Property DestCount As Integer = 0

    Public IsForElevatorEditor As Boolean = False

    ''' <summary>
    ''' DoAfterInit hooks CollectionChanged on this collection, so adding or removing a group marks
    ''' the building unsaved while monitoring is on.
    ''' </summary>
    Public Property ElevatorGroups As New ObservableCollection(Of VerticalLiftEx)

    ''' <summary>
    ''' Set by FloorToolBoxItem_Selected, cleared when any floor is deleted, and re-raised by
    ''' SelectLastFloor.
    ''' </summary>
    Private LastSelectedFloor As FloorToolBoxItem = Nothing

    ''' <summary>
    ''' DateTime.MinValue means no date has been recorded yet. The first locked status seen sets it
    ''' from LastUpdated, and RefreshLockedStatus compares later statuses against it.
    ''' </summary>
    Dim LastSavedDate As Date = DateTime.MinValue
    ''' <summary>
    ''' A dispatcher timer, so its Tick runs on the UI thread and can read the LockStatus dependency
    ''' property directly.
    ''' </summary>
    Private WithEvents LockedUpdateTimer As New DispatcherTimer

    ''' <summary>
    ''' Renews the lock only when the known status shows this user holding it. When the status is
    ''' unknown, unlocked or held by someone else, the tick does nothing and the timer keeps
    ''' running.
    ''' </summary>
    Private Sub LockedUpdateTimer_Tick(sender As Object, e As EventArgs) Handles LockedUpdateTimer.Tick
        If Not IsNothing(LockStatus) Then
            If LockStatus.IsLocked = True Then
                If LockStatus.LockedById = UserInfo.id Then
                    CurrentProjectData.LockBuilding(Me)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The IsEnabled check leaves a running timer alone, so repeated calls neither reset nor
    ''' duplicate it. With the five-minute interval, a lock held by this user is renewed every five
    ''' minutes until Stop_LockedUpdateTimer runs.
    ''' </summary>
    Public Sub Start_LockedUpdateTimer()
        If LockedUpdateTimer.IsEnabled = False Then
            LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
            LockedUpdateTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Called from the IsBuildingSaved setter when the building becomes saved again, which ends
    ''' lock renewal.
    ''' </summary>
    Public Sub Stop_LockedUpdateTimer()
        LockedUpdateTimer.Stop()
    End Sub

    ''' <summary>
    ''' Declared WithEvents so BuildingEntrances_CollectionChanged is attached. Entrances that sit
    ''' on a deleted floor are removed from this collection during floor deletion.
    ''' </summary>
    Public WithEvents BuildingEntrances As New ObservableCollection(Of BuildingEntrance)

    ''' <summary>
    ''' Set only through the Boolean constructor. A new item skips the lock request in
    ''' IsBuildingSaved, and its BuildingId changes neither touch the toolbox's AllowedBuildingIds
    ''' nor start a lock lookup.
    ''' </summary>
    Public IsNew As Boolean = False
    ''' <summary>
    ''' Pool of ids 0 through 500 (501 entries), each carrying frozen and used flags. SetFloorID
    ''' hands out the lowest free id and floor deletion clears both flags.
    ''' </summary>
    Public AllowedFloorIds As New List(Of IdInfo)
    ''' <summary>
    ''' Pool of floor numbers -50 through 500 (551 entries). Floor deletion looks up the deleted
    ''' floor's number here and, if that entry is frozen, reports the number as released.
    ''' </summary>
    Public AllowedFloorNumbers As New List(Of FloorNumberInfo)
    Public FloorsLockedByElevatorTool As New List(Of FloorToolBoxItem)

    Private _IsBuildingSaved As Boolean = True
    ''' <summary>
    ''' Assignments are ignored for fake or temporary buildings and while
    ''' DoMonitorBuildingFloorChanges is off, so loading code can fill the item without marking it
    ''' dirty. Only a real transition has an effect. Going to False requests a lock, unless
    ''' LockStatus already shows a lock by anyone or the building is new. Going to True stops the
    ''' renewal timer. For example, two edits in a row assign False twice, but only the first
    ''' reaches LockBuilding.
    ''' </summary>
    Public Property IsBuildingSaved As Boolean
        Get
            Return _IsBuildingSaved
        End Get
        Set(value As Boolean)
            If Not IsFakeOrTempBuilding Then
                If DoMonitorBuildingFloorChanges Then
                    If _IsBuildingSaved <> value Then
                        _IsBuildingSaved = value

                        If _IsBuildingSaved = False Then
                            If IsNothing(LockStatus) OrElse LockStatus.IsLocked = False Then
                                If Not IsNew Then CurrentProjectData.LockBuilding(Me)
                            End If
                        Else
                            Stop_LockedUpdateTimer()
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' False only when a lock is recorded and its holder id differs from the current user's. An
    ''' unknown (Nothing) status and an unlocked status both allow editing.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit As Boolean
        Get
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked Then
                If LockStatus.LockedById <> UserInfo.id Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End Get
    End Property

    Private _ContentBorderHeightUpdated As Boolean = False
    ''' <summary>
    ''' Setting this to True while DoSelectAfterLoad is pending performs the deferred selection
    ''' exactly once, because the flag is cleared before Selected is set.
    ''' </summary>
    Private Property ContentBorderHeightUpdated As Boolean
        Get
            Return _ContentBorderHeightUpdated
        End Get
        Set(value As Boolean)
            _ContentBorderHeightUpdated = value
            If value AndAlso DoSelectAfterLoad Then
                DoSelectAfterLoad = False
                Selected = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True. The change callback mirrors the value into ExpanderVisibility.
    ''' </summary>
    Public Shared CanExpandProperty As DependencyProperty = DependencyProperty.Register(
                                                    "CanExpand",
                                                    GetType(Boolean),
                                                    GetType(BuildingToolBoxItem),
                                                    New PropertyMetadata(True, AddressOf CanExpand_Changed))


    Public Property CanExpand As Boolean
        Get
            Return GetValue(CanExpandProperty)
        End Get
        Set(value As Boolean)
            SetValue(CanExpandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Uses Hidden rather than Collapsed for False, so the expander keeps its layout space while it
    ''' can't be used. e.NewValue arrives as Object and is compared late-bound.
    ''' </summary>
    Private Shared Sub CanExpand_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim BuildingTBI As BuildingToolBoxItem = DirectCast(o, BuildingToolBoxItem)
        If e.NewValue = True Then
            BuildingTBI.ExpanderVisibility = Visibility.Visible
        Else
            BuildingTBI.ExpanderVisibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Has no change callback. In this class only CanExpand_Changed writes it.
    ''' </summary>
    Public Shared ExpanderVisibilityProperty As DependencyProperty = DependencyProperty.Register(
                                                    "ExpanderVisibility",
                                                    GetType(Visibility),
                                                    GetType(BuildingToolBoxItem),
                                                    New PropertyMetadata(Visibility.Visible))


    Public Property ExpanderVisibility As Visibility
        Get
            Return GetValue(ExpanderVisibilityProperty)
        End Get
        Set(value As Visibility)
            SetValue(ExpanderVisibilityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Nothing. WPF runs LockStatus_Changed only when the new value differs from the
    ''' current one.
    ''' </summary>
    Public Shared LockStatusProperty As DependencyProperty = DependencyProperty.Register(
                                                    "LockStatus",
                                                    GetType(RENTETORWebService.LockStatus),
                                                    GetType(BuildingToolBoxItem),
                                                    New PropertyMetadata(Nothing, AddressOf LockStatus_Changed))

    Public Property LockStatus As RENTETORWebService.LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(value As RENTETORWebService.LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Produces three visual outcomes. With no status, an unlocked status, or a lock held by this
    ''' user, the lock icon is hidden, the tooltip cleared and expansion allowed. With a lock held
    ''' by another user, GridLock is shown, the tooltip names the holder and the lock time, and
    ''' expanding is disabled.
    ''' </summary>
    Private Shared Sub LockStatus_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim BuildingTBI As BuildingToolBoxItem = DirectCast(o, BuildingToolBoxItem)
        If IsNothing(e.NewValue) Then
            BuildingTBI.GridLock.Visibility = System.Windows.Visibility.Hidden
            BuildingTBI.CanExpand = True
            BuildingTBI.ToolTip = Nothing

        Else

            Dim v_ls As RENTETORWebService.LockStatus = e.NewValue
            If v_ls.IsLocked Then
                ' The date is set only once. Later locked statuses leave it alone until
                ' RefreshLockedStatus resets it before a reload.
                If BuildingTBI.LastSavedDate = DateTime.MinValue Then
                    BuildingTBI.LastSavedDate = v_ls.LastUpdated
                End If

                If v_ls.LockedById <> UserInfo.id Then
                    BuildingTBI.ToolTip = "This building is locked for editing." & vbCrLf & "Locked By:  " & v_ls.LockedByName & vbCrLf & "Locked Date:  " & v_ls.LockedAsOf.ToString
                    BuildingTBI.GridLock.Visibility = System.Windows.Visibility.Visible
                    BuildingTBI.CanExpand = False
                Else
                    BuildingTBI.ToolTip = Nothing
                    BuildingTBI.GridLock.Visibility = System.Windows.Visibility.Hidden
                    BuildingTBI.CanExpand = True
                End If
            Else
                BuildingTBI.ToolTip = Nothing
                BuildingTBI.GridLock.Visibility = System.Windows.Visibility.Hidden
                BuildingTBI.CanExpand = True
            End If
        End If
    End Sub

    Public Shared SelectedProperty As DependencyProperty = DependencyProperty.Register(
                                                           "Selected",
                                                           GetType(Boolean),
                                                           GetType(BuildingToolBoxItem),
                                                           New PropertyMetadata(False, AddressOf Selected_Changed))

    ''' <summary>
    ''' OnSelected and the highlight run in this CLR setter, not in the change callback, so they
    ''' happen on every assignment through the property, even when the value is unchanged. Bindings
    ''' write the dependency property directly and bypass this setter, which is why the expander's
    ''' Expanded and Collapsed handlers assign Selected themselves.
    ''' </summary>
    Public Property Selected As Boolean
        Get
            Return GetValue(SelectedProperty)
        End Get
        Set(value As Boolean)
            SetValue(SelectedProperty, value)
            If value = True Then
                RaiseEvent OnSelected(Me)
            End If

            If value = True Then
                ' Creates new selection-highlight brushes on each selection. Deselecting makes the
                ' background and border transparent.
                BuildingExpander.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                BuildingExpander.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))
            Else
                BuildingExpander.Background = Brushes.Transparent
                BuildingExpander.BorderBrush = Brushes.Transparent
            End If
        End Set
    End Property

    Private Shared Sub Selected_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
    End Sub

    Public Shared BuildingTypeProperty As DependencyProperty = DependencyProperty.Register(
                                                              "BuildingType",
                                                              GetType(BuildingType),
                                                              GetType(BuildingToolBoxItem),
                                                              New PropertyMetadata(BuildingType.Building))

    Public Property BuildingType As BuildingType
        Get
            Return GetValue(BuildingTypeProperty)
        End Get
        Set(value As BuildingType)
            SetValue(BuildingTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The "{NULL}" default is a placeholder that BuildingId_Changed recognises and replaces with
    ''' "Building " plus the id.
    ''' </summary>
    Public Shared BuildingNameProperty As DependencyProperty = DependencyProperty.Register(
                                                               "BuildingName",
                                                               GetType(String),
                                                               GetType(BuildingToolBoxItem),
                                                               New PropertyMetadata("{NULL}", AddressOf BuildingName_Changed))

    Public Property BuildingName As String
        Get
            Return GetValue(BuildingNameProperty)
        End Get
        Set(value As String)
            SetValue(BuildingNameProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Any name change while monitoring is on marks the building unsaved, including the automatic
    ''' renames done in BuildingId_Changed. The setter repeats the monitoring check.
    ''' </summary>
    Private Shared Sub BuildingName_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim BuildingTBI As BuildingToolBoxItem = DirectCast(o, BuildingToolBoxItem)

        If DoMonitorBuildingFloorChanges Then
            BuildingTBI.IsBuildingSaved = False
        End If
    End Sub

    ''' <summary>
    ''' A String property whose "BuildingId" default is not numeric. While the default holds,
    ''' BuildingId_Changed has not run.
    ''' </summary>
    Public Shared BuildingIdProperty As DependencyProperty = DependencyProperty.Register(
                                                         "BuildingId",
                                                         GetType(String),
                                                         GetType(BuildingToolBoxItem),
                                                         New PropertyMetadata("BuildingId", AddressOf BuildingId_Changed))
    Public Property BuildingId As String
        Get
            Return GetValue(BuildingIdProperty)
        End Get
        Set(value As String)
            SetValue(BuildingIdProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Only a non-empty new id does anything. If the id is numeric and the item isn't new, the
    ''' matching entry in the campus toolbox's AllowedBuildingIds is marked used and unfrozen, and a
    ''' lock lookup starts. The display name then follows the id only while it still holds a
    ''' placeholder or the automatic name built from the old id. For example, an id change from "3"
    ''' to "7" turns "Building 3" into "Building 7", but a typed name such as "Library" stays.
    ''' </summary>
    Private Shared Sub BuildingId_Changed(o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim BuildingTBI As BuildingToolBoxItem = DirectCast(o, BuildingToolBoxItem)

        If Not String.IsNullOrEmpty(e.NewValue) Then
            If IsNumeric(e.NewValue) AndAlso Not BuildingTBI.IsNew Then
                HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = e.NewValue)(0).frozen = False
                HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = e.NewValue)(0).used = True

                ' A new worker per change means the old worker loses its handlers through the
                ' WithEvents reassignment. A lookup still running for the previous id therefore
                ' never writes its result.
                BuildingTBI.bwGetLockStatus = New BackgroundWorker
                BuildingTBI.bwGetLockStatus.RunWorkerAsync(e.NewValue)
            End If
            If BuildingTBI.BuildingName = "Building Name here *DepProp*" Then
                BuildingTBI.BuildingName = "Building " & e.NewValue
            ElseIf BuildingTBI.BuildingName = "{NULL}" Then
                BuildingTBI.BuildingName = "Building " & e.NewValue
            ElseIf BuildingTBI.BuildingName = "Building " & e.OldValue Then
                BuildingTBI.BuildingName = "Building " & e.NewValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the expander's IsExpanded to Selected. IsExpanded binds two-way by default, so opening
    ''' or closing the expander and setting Selected stay in step.
    ''' </summary>
    Private Sub BuildingToolBoxItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim BuildingSelectedBinding As New Binding("Selected")
        BuildingSelectedBinding.Source = Me
        BuildingSelectedBinding.Mode = BindingMode.Default
        BuildingExpander.SetBinding(Expander.IsExpandedProperty, BuildingSelectedBinding)

        ' Removing before adding keeps a single subscription. DoAfterInit already subscribed,
        ' Unloaded unsubscribes, and Loaded can fire again each time the item is re-attached.
        ' Removing a handler that isn't attached has no effect.
        RemoveHandler GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged
        AddHandler GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged

        ' http://stackoverflow.com/questions/86586/how-to-set-expanded-for-a-collapsed-wpf-expander
        If DoSelectAfterLoad = True Then
            Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Detaches the global handler so an unloaded item stops reacting to tool changes until it is
    ''' loaded again.
    ''' </summary>
    Private Sub BuildingToolBoxItem_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged
    End Sub

    ''' <summary>
    ''' Only raises the request. The listener decides how the floor is created, typically by calling
    ''' AddFloor.
    ''' </summary>
    Private Sub GridAddFloor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles GridAddFloor.MouseUp
        RaiseEvent AddNewFloorRequested(Me)
    End Sub

    ''' <summary>
    ''' DoQuietly chooses FloorToolBoxItem's Boolean constructor with True. The floor is wired to
    ''' this building's handlers and inserted just before GridAddFloor. No id is assigned here,
    ''' because SetFloorID does that, and the floor is not sorted, because SortFloors does that.
    ''' </summary>
    Public Function AddFloor(Optional DoQuietly As Boolean = False) As FloorToolBoxItem
        Dim FTBI As FloorToolBoxItem = Nothing
        If DoQuietly = True Then
            FTBI = New FloorToolBoxItem(True)
        Else
            FTBI = New FloorToolBoxItem
        End If
        FTBI.ParentBuilding = Me
        AddHandler FTBI.Selected, AddressOf FloorToolBoxItem_Selected
        AddHandler FTBI.DeleteRequested, AddressOf FloorToolBoxItem_DeleteRequested
        AddHandler FTBI.IsSavedChanged, AddressOf FloorToolBoxItem_IsSavedChanged

        ' Removing and re-adding GridAddFloor around the insertion keeps the add-floor row last in
        ' the panel.
        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(FTBI)
        FloorsStackPanel.Children.Add(GridAddFloor)
        FloorCount += 1
        Return FTBI
    End Function

    ''' <summary>
    ''' Scans the id pool in ascending order and gives the floor the first id that is neither frozen
    ''' nor used. A new floor freezes the id and reports it to CurrentProjectData as taken. An
    ''' existing floor marks it used. For example, if 0 and 1 are used and 2 is frozen, a new floor
    ''' gets 3 and entry 3 becomes frozen. If no id is free, MapID keeps its prior value, yet a new
    ''' floor still reports that value.
    ''' </summary>
    Public Sub SetFloorID(FTBI As FloorToolBoxItem)

        For X = 0 To AllowedFloorIds.Count - 1
            If AllowedFloorIds(X).frozen = True Then Continue For
            If AllowedFloorIds(X).used = True Then Continue For
            If AllowedFloorIds(X).used = False AndAlso AllowedFloorIds(X).frozen = False Then

                If FTBI.IsNew = True Then AllowedFloorIds(X).frozen = True
                If FTBI.IsNew = False Then AllowedFloorIds(X).used = True

                FTBI.MapID = AllowedFloorIds(X).id
                Exit For
            End If
        Next

        If FTBI.IsNew = True Then CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, BuildingId, FTBI.MapID, True)

    End Sub

    ''' <summary>
    ''' Takes a known id directly and marks it used without checking whether it is frozen.
    ''' </summary>
    Public Sub SetFloorID(FTBI As FloorToolBoxItem, id As Integer)
        AllowedFloorIds.Where(Function(ii) ii.id = id)(0).used = True
        FTBI.MapID = id
    End Sub

    ''' <summary>
    ''' Public counterpart of FloorToolBoxItem_DeleteRequested. Unlike that handler, it does not add
    ''' an existing floor to CurrentProjectData.DeletedFloors. It removes elevators owned by the
    ''' floor's number, adjusts destination counts, removes the item, returns its id and floor
    ''' number to the pools, clears selection, and drops the floor's entrances.
    ''' </summary>
    Public Sub DeleteFloor(FTBI As FloorToolBoxItem)

        ' Indices run downward so the remaining indices stay valid if deleting an elevator removes
        ' it from these collections. The Exit For removes at most one matching elevator per group,
        ' which is the last match in index order.
        For C = ElevatorGroups.Count - 1 To 0 Step -1
            Dim VLE As VerticalLiftEx = ElevatorGroups(C)
            For E = VLE.Elevators.Count - 1 To 0 Step -1
                Dim tmpElevator As Elevator = VLE.Elevators(E)
                Dim ofn As Integer = tmpElevator.OwnersFloorNumber
                If ofn = FTBI.FloorNumber Then
                    tmpElevator.DeleteThisElevator()
                    Exit For
                End If
            Next
        Next
        GlobalFunctions.CurrentlySelectedBuilding.DestCount -= FTBI.DestCount

        FloorsStackPanel.Children.Remove(FTBI)
        FloorCount -= 1
        LastSelectedFloor = Nothing
        ' Only new floors reported their id as taken in SetFloorID, so only they report it
        ' released here.
        If FTBI.IsNew = True Then CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, BuildingId, FTBI.MapID, False)

        AllowedFloorIds.Where(Function(ii) ii.id = FTBI.MapID)(0).frozen = False
        AllowedFloorIds.Where(Function(ii) ii.id = FTBI.MapID)(0).used = False

        ' Looks the number up in the -50 to 500 pool. A frozen entry is pushed back to
        ' CurrentProjectData as no longer used.
        Dim maybe As FloorNumberInfo = AllowedFloorNumbers.Where(Function(fni) fni.number = FTBI.FloorNumber)(0)
        If maybe.frozen = True Then
            CurrentProjectData.PushFloorNumberUsed(BuildingId, FTBI.FloorNumber, False)
        End If
        If FTBI.IsSelected Then
            RaiseEvent FloorSelected(Nothing)
        End If

        ' Walks backward because RemoveAt shifts later entries. Each removal raises the Remove
        ' action, which marks the building unsaved while monitoring is on.
        For X = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(X).Floor Is FTBI Then
                BuildingEntrances.RemoveAt(X)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only places the item before GridAddFloor. It attaches no handlers, assigns no id and leaves
    ''' FloorCount unchanged.
    ''' </summary>
    Public Function AddMergedFloor() As MergedFloorsToolBoxItem
        Dim FTBI As New MergedFloorsToolBoxItem
        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(FTBI)
        FloorsStackPanel.Children.Add(GridAddFloor)
        Return FTBI
    End Function


    ''' <summary>
    ''' Routes a user collapse through the Selected setter so the highlight is cleared.
    ''' </summary>
    Private Sub BuildingExpander_Collapsed(sender As Object, e As RoutedEventArgs) Handles BuildingExpander.Collapsed
        Selected = False
    End Sub

    ''' <summary>
    ''' Routes a user expand through the Selected setter so OnSelected fires and the highlight is
    ''' applied.
    ''' </summary>
    Private Sub BuildingExpander_Expanded(sender As Object, e As RoutedEventArgs) Handles BuildingExpander.Expanded
        Selected = True
    End Sub


    ''' <summary>
    ''' Keeps a single floor selected by deselecting every other floor item in the panel. It then
    ''' remembers the sender for SelectLastFloor and forwards it.
    ''' </summary>
    Private Sub FloorToolBoxItem_Selected(sender As FloorToolBoxItem)
        For Each tmpChild In FloorsStackPanel.Children
            If TypeOf (tmpChild) Is FloorToolBoxItem Then
                Dim tmpFloorToolBoxItem As FloorToolBoxItem = tmpChild

                If tmpFloorToolBoxItem IsNot sender Then
                    tmpFloorToolBoxItem.IsSelected = False

                End If
            End If
        Next
        LastSelectedFloor = sender
        RaiseEvent FloorSelected(sender)
    End Sub

    ''' <summary>
    ''' Only asks for confirmation. On Yes, the DeleteRequested listener performs the deletion, and
    ''' on No nothing happens.
    ''' </summary>
    Private Sub DeleteBuildingToolStripMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DeleteBuildingToolStripMenuItem.Click
        ' The two carriage returns leave a blank line between the two sentences of the message.
        Dim msg As String = "Deleting this building will also delete all associated floors." &
            StrDup(2, ControlChars.Cr) & "This action cannot be undone.  Do you want to continue?"

        Dim dlg As System.Windows.MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Confirm Delete Building", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNo)
        If dlg = System.Windows.MessageBoxResult.Yes Then
            RaiseEvent DeleteRequested(Me)
        End If
    End Sub

    Private Sub txtBuildingName_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles txtBuildingName.Loaded

    End Sub


    Private Sub txtBuildingName_LostFocus(sender As Object, e As Windows.RoutedEventArgs) Handles txtBuildingName.LostFocus

    End Sub

    ''' <summary>
    ''' Handling the preview cancels the focus change, so the name text box keeps keyboard focus
    ''' while the rename submenu that holds it is open.
    ''' </summary>
    Private Sub txtBuildingName_PreviewLostKeyboardFocus(sender As Object, e As Input.KeyboardFocusChangedEventArgs) Handles txtBuildingName.PreviewLostKeyboardFocus

        If RenameBuildingToolStripMenuItem.IsSubmenuOpen = True Then
            e.Handled = True
        End If

    End Sub

    Private Sub txtBuildingName_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs) Handles txtBuildingName.PreviewMouseMove

    End Sub

    Private Sub txtBuildingName_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles txtBuildingName.SizeChanged

    End Sub


    ''' <summary>
    ''' Leaves IsNew False, so the building takes part in locking and lock lookups.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoAfterInit()
    End Sub
    ''' <summary>
    ''' IsNew is assigned after InitializeComponent, so any BuildingId set before this line is
    ''' treated as belonging to an item that isn't new.
    ''' </summary>
    Sub New(_IsNew As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        IsNew = _IsNew
        ' Add any initialization after the InitializeComponent() call.
        DoAfterInit()
    End Sub

    ''' <summary>
    ''' Binds the label and the text box to the same BuildingName, two-way. A TextBox commits its
    ''' text on focus loss by default, so a rename then updates the label and, through
    ''' BuildingName_Changed, marks the building unsaved.
    ''' </summary>
    Private Sub DoAfterInit()

        Dim buildingbinding As New Binding("BuildingName")
        buildingbinding.Source = Me
        buildingbinding.Mode = BindingMode.TwoWay
        lblBuildingName.SetBinding(TextBlock.TextProperty, buildingbinding)
        txtBuildingName.SetBinding(TextBox.TextProperty, buildingbinding)

        ' Fills the floor-number pool with 551 entries, from -50 through 500.
        For C = -50 To 500
            AllowedFloorNumbers.Add(New FloorNumberInfo(C))
        Next

        ' Loaded later removes this handler and adds it again, so the subscription is not doubled.
        AddHandler GlobalEventThingy.SelectedToolChanged, AddressOf GlobalEventThingy_SelectedToolChanged

        AddHandler ElevatorGroups.CollectionChanged, AddressOf ElevatorGroups_CollectionChanged

        ' Fills the floor-id pool with 501 entries, from 0 through 500.
        For C = 0 To 500
            AllowedFloorIds.Add(New IdInfo(C))
        Next
    End Sub

    ''' <summary>
    ''' Acts only when the user leaves "ElevatorTool" and this building is the selected one. It then
    ''' refreshes every node's lift flags the same way UpdateAllNodeVerticalLiftStatuses does.
    ''' </summary>
    Private Sub GlobalEventThingy_SelectedToolChanged(OldTool As String, NewTool As String)
        If OldTool = "ElevatorTool" AndAlso CurrentlySelectedBuilding Is Me Then
            For Each tmpChild In FloorsStackPanel.Children

                If TypeOf (tmpChild) Is FloorToolBoxItem Then
                    Dim tmpFloorToolBoxItem As FloorToolBoxItem = tmpChild
                    Dim tmpMarkedNodes As New List(Of Integer)
                    For Each tmpVerticalLiftEx In ElevatorGroups
                        For Each tmpElevator In tmpVerticalLiftEx.Elevators
                            If IsNothing(tmpElevator.TrueEllipseControl) = False Then
                                Dim tmpEllipseIndex As Integer = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children.IndexOf(tmpElevator.TrueEllipseControl)
                                If tmpEllipseIndex >= 0 Then
                                    tmpMarkedNodes.Add(tmpEllipseIndex)
                                    Dim tmpEllipseControl As EllipseControl = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children(tmpEllipseIndex)
                                    Select Case tmpVerticalLiftEx.Type
                                        Case VerticalLiftTypes.Elevator
                                            tmpEllipseControl.IsElevator = True
                                            tmpEllipseControl.IsEscalator = False
                                            tmpEllipseControl.IsStaircase = False
                                        Case VerticalLiftTypes.Escalator
                                            tmpEllipseControl.IsElevator = False
                                            tmpEllipseControl.IsEscalator = True
                                            tmpEllipseControl.IsStaircase = False
                                        Case VerticalLiftTypes.Stairs
                                            tmpEllipseControl.IsElevator = False
                                            tmpEllipseControl.IsEscalator = False
                                            tmpEllipseControl.IsStaircase = True
                                    End Select
                                End If
                            End If
                        Next
                    Next
                    For i As Integer = 0 To tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children.Count - 1
                        If tmpMarkedNodes.Contains(i) = False Then
                            Dim tmpEllipseControl As EllipseControl = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children(i)
                            tmpEllipseControl.IsElevator = False
                            tmpEllipseControl.IsEscalator = False
                            tmpEllipseControl.IsStaircase = False
                        End If
                    Next

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each floor item, finds which nodes in its graph panel are the ellipse controls of any
    ''' elevator in any group, using their index in NodesPanel.Children. Each found node gets
    ''' exactly one of the elevator, escalator or staircase flags, according to its group's Type.
    ''' All three flags are then cleared on every other node. For example, with nodes 0 to 4 and one
    ''' elevator ellipse at index 2, node 2 gets its group's flag and nodes 0, 1, 3 and 4 are
    ''' cleared.
    ''' </summary>
    Public Sub UpdateAllNodeVerticalLiftStatuses()
        For Each tmpChild In FloorsStackPanel.Children

            If TypeOf (tmpChild) Is FloorToolBoxItem Then
                Dim tmpFloorToolBoxItem As FloorToolBoxItem = tmpChild
                Dim tmpMarkedNodes As New List(Of Integer)
                For Each tmpVerticalLiftEx In ElevatorGroups
                    For Each tmpElevator In tmpVerticalLiftEx.Elevators
                        If IsNothing(tmpElevator.TrueEllipseControl) = False Then
                            Dim tmpEllipseIndex As Integer = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children.IndexOf(tmpElevator.TrueEllipseControl)
                            If tmpEllipseIndex >= 0 Then
                                tmpMarkedNodes.Add(tmpEllipseIndex)
                                Dim tmpEllipseControl As EllipseControl = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children(tmpEllipseIndex)
                                Select Case tmpVerticalLiftEx.Type
                                    Case VerticalLiftTypes.Elevator
                                        tmpEllipseControl.IsElevator = True
                                        tmpEllipseControl.IsEscalator = False
                                        tmpEllipseControl.IsStaircase = False
                                    Case VerticalLiftTypes.Escalator
                                        tmpEllipseControl.IsElevator = False
                                        tmpEllipseControl.IsEscalator = True
                                        tmpEllipseControl.IsStaircase = False
                                    Case VerticalLiftTypes.Stairs
                                        tmpEllipseControl.IsElevator = False
                                        tmpEllipseControl.IsEscalator = False
                                        tmpEllipseControl.IsStaircase = True
                                End Select
                            End If
                        End If
                    Next
                Next
                For i As Integer = 0 To tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children.Count - 1
                    If tmpMarkedNodes.Contains(i) = False Then
                        Dim tmpEllipseControl As EllipseControl = tmpFloorToolBoxItem.MyGraphPanel.NodesPanel.Children(i)
                        tmpEllipseControl.IsElevator = False
                        tmpEllipseControl.IsEscalator = False
                        tmpEllipseControl.IsStaircase = False
                    End If
                Next

            End If
        Next

    End Sub


    ''' <summary>
    ''' Follows the same steps as DeleteFloor, except for the id. A new floor reports its id
    ''' released, while an existing floor is queued in CurrentProjectData.DeletedFloors so the
    ''' deletion can be applied later.
    ''' </summary>
    Private Sub FloorToolBoxItem_DeleteRequested(sender As FloorToolBoxItem)

        For C = ElevatorGroups.Count - 1 To 0 Step -1
            Dim VLE As VerticalLiftEx = ElevatorGroups(C)
            For E = VLE.Elevators.Count - 1 To 0 Step -1
                Dim tmpElevator As Elevator = VLE.Elevators(E)
                Dim ofn As Integer = tmpElevator.OwnersFloorNumber
                If ofn = sender.FloorNumber Then
                    tmpElevator.DeleteThisElevator()
                    Exit For
                End If
            Next
        Next
        GlobalFunctions.CurrentlySelectedBuilding.DestCount -= sender.DestCount

        FloorsStackPanel.Children.Remove(sender)
        FloorCount -= 1
        LastSelectedFloor = Nothing
        If sender.IsNew = True Then
            CurrentProjectData.PushItemIdUsed(LockedItemType.Floor, BuildingId, sender.MapID, False)
        Else
            CurrentProjectData.DeletedFloors.Add(sender)
        End If


        AllowedFloorIds.Where(Function(ii) ii.id = sender.MapID)(0).frozen = False
        AllowedFloorIds.Where(Function(ii) ii.id = sender.MapID)(0).used = False


        Dim maybe As FloorNumberInfo = AllowedFloorNumbers.Where(Function(fni) fni.number = sender.FloorNumber)(0)
        If maybe.frozen = True Then
            CurrentProjectData.PushFloorNumberUsed(BuildingId, sender.FloorNumber, False)
        End If
        If sender.IsSelected Then
            RaiseEvent FloorSelected(Nothing)
        End If

        For X = BuildingEntrances.Count - 1 To 0 Step -1
            If BuildingEntrances(X).Floor Is sender Then
                BuildingEntrances.RemoveAt(X)
            End If
        Next

    End Sub

    Private Sub AvailableFloorNumbers_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Re-raises FloorSelected only if the remembered floor is still in this panel and the current
    ''' user may edit it. Otherwise nothing is raised.
    ''' </summary>
    Public Sub SelectLastFloor()
        If IsNothing(LastSelectedFloor) = False AndAlso Me.FloorsStackPanel.Children.Contains(LastSelectedFloor) AndAlso _
            LastSelectedFloor.CanCurrentUserEdit = True Then
            RaiseEvent FloorSelected(LastSelectedFloor)
        End If
    End Sub

    ''' <summary>
    ''' Collects and sorts the floor numbers, then repeatedly finds, scanning from the end, a floor
    ''' with the smallest remaining number and moves it to the end. Finally GridAddFloor is moved
    ''' last. For example, with [F3, F1, F2, Add] the panel becomes [F3, F2, Add, F1], then [F3,
    ''' Add, F1, F2], then [Add, F1, F2, F3], and finally [F1, F2, F3, Add]. Items other than floors
    ''' drift to the front. With no floor items, the loop body finds nothing and the loop ends after
    ''' one pass.
    ''' </summary>
    Public Sub SortFloors()
        Dim listOfFloorNumbers As New List(Of Integer)
        For Each tmpChild In FloorsStackPanel.Children
            If TypeOf (tmpChild) Is FloorToolBoxItem Then
                listOfFloorNumbers.Add(tmpChild.FloorNumber)
            End If
        Next


        listOfFloorNumbers.Sort()

        Do

            For I As Integer = FloorsStackPanel.Children.Count - 1 To 0 Step -1
                Dim tmpFTBI As Object = FloorsStackPanel.Children(I)
                If TypeOf tmpFTBI Is FloorToolBoxItem Then
                    If CType(tmpFTBI, FloorToolBoxItem).FloorNumber = listOfFloorNumbers(0) Then


                        FloorsStackPanel.Children.Remove(tmpFTBI)
                        FloorsStackPanel.Children.Add(tmpFTBI)
                        listOfFloorNumbers.RemoveAt(0)
                        Exit For
                    End If
                End If
            Next
        Loop Until listOfFloorNumbers.Count = 0

        FloorsStackPanel.Children.Remove(GridAddFloor)
        FloorsStackPanel.Children.Add(GridAddFloor)

    End Sub

    ''' <summary>
    ''' Marks the building unsaved, then subscribes to the change events of every group in
    ''' CurrentlySelectedBuilding.ElevatorGroups. Removing each handler before adding it keeps one
    ''' subscription per group however many collection changes occur.
    ''' </summary>
    Private Sub ElevatorGroups_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        If DoMonitorBuildingFloorChanges Then
            IsBuildingSaved = False
        End If

        For Each tmpVerticalLiftEx In CurrentlySelectedBuilding.ElevatorGroups
            RemoveHandler tmpVerticalLiftEx.DeleteRequested, AddressOf VerticalLiftEx_Changed
            AddHandler tmpVerticalLiftEx.DeleteRequested, AddressOf VerticalLiftEx_Changed

            RemoveHandler tmpVerticalLiftEx.ElevatorDeleted, AddressOf VerticalLiftEx_Changed
            AddHandler tmpVerticalLiftEx.ElevatorDeleted, AddressOf VerticalLiftEx_Changed

            RemoveHandler tmpVerticalLiftEx.DirectionChanged, AddressOf VerticalLiftEx_Direction_Changed
            AddHandler tmpVerticalLiftEx.DirectionChanged, AddressOf VerticalLiftEx_Direction_Changed

            RemoveHandler tmpVerticalLiftEx.IsDisabledChanged, AddressOf VerticalLiftEx_IsDisabled_Changed
            AddHandler tmpVerticalLiftEx.IsDisabledChanged, AddressOf VerticalLiftEx_IsDisabled_Changed

            RemoveHandler tmpVerticalLiftEx.TypeChanged, AddressOf VerticalLiftEx_Changed
            AddHandler tmpVerticalLiftEx.TypeChanged, AddressOf VerticalLiftEx_Changed

            RemoveHandler tmpVerticalLiftEx.WeightChanged, AddressOf VerticalLiftEx_Changed
            AddHandler tmpVerticalLiftEx.WeightChanged, AddressOf VerticalLiftEx_Changed
        Next

    End Sub

    ''' <summary>
    ''' Shared by the DeleteRequested, ElevatorDeleted, TypeChanged and WeightChanged events. Any of
    ''' them marks the building unsaved while monitoring is on.
    ''' </summary>
    Private Sub VerticalLiftEx_Changed(sender As VerticalLiftEx)
        If DoMonitorBuildingFloorChanges Then
            IsBuildingSaved = False
        End If
    End Sub

    Private Sub VerticalLiftEx_Direction_Changed(sender As VerticalLiftEx, oldValue As VerticalLiftDirections)
        If DoMonitorBuildingFloorChanges Then
            IsBuildingSaved = False
        End If
    End Sub

    Private Sub VerticalLiftEx_IsDisabled_Changed(sender As VerticalLiftEx, newValue As Boolean)
        If DoMonitorBuildingFloorChanges Then
            IsBuildingSaved = False
        End If
    End Sub

    ''' <summary>
    ''' Only a right click opens the options toggle, and only when no lock is recorded or this user
    ''' holds it. The click is marked handled in every case, so it goes no further up the tree.
    ''' </summary>
    Private Sub BuildingExpander_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles BuildingExpander.MouseUp
        If e.ChangedButton = System.Windows.Input.MouseButton.Right Then
            e.Handled = True
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked Then
                If LockStatus.LockedById = UserInfo.id Then
                    btnShowBuildingOpts.IsChecked = True
                End If
            Else
                btnShowBuildingOpts.IsChecked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so it touches no UI. The id string arrives in e.Argument and the
    ''' lock status returns through e.Result.
    ''' </summary>
    Private Sub bwGetLockStatus_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        Console.WriteLine("bwGetLockStatus(" & e.Argument.ToString & ")")
        e.Result = CurrentProjectData.GetBuildingLockStatus(e.Argument)
    End Sub

    ''' <summary>
    ''' The worker was started from the UI thread, so this completion handler runs there and may set
    ''' the dependency property.
    ''' </summary>
    Private Sub bwGetLockStatus_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        ' If the lookup threw, the error is in e.Error and LockStatus is left as it is.
        If e.Error IsNot Nothing Then Exit Sub
        LockStatus = e.Result
    End Sub

    ''' <summary>
    ''' Decides whether to reload before storing the new status. A reload happens only when the new
    ''' status is unlocked, the previous status was a lock held by another user, a saved date was
    ''' recorded, and the new LastUpdated is later by at least one whole second. For example, a
    ''' LastUpdated 200 seconds after LastSavedDate gives 200 and triggers a reload, while a
    ''' difference of 0 or less does not. The new status is stored last.
    ''' </summary>
    Public Sub RefreshLockedStatus(ls As RENTETORWebService.LockStatus)
        Dim reload As Boolean = False

        If Not IsNothing(ls) AndAlso ls.IsLocked = False Then
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById <> UserInfo.id AndAlso LastSavedDate <> DateTime.MinValue Then
                Dim secs As Integer = DateDiff(DateInterval.Second, LastSavedDate, ls.LastUpdated)
                If secs >= 0 Then
                    If secs = 0 Then
                        reload = False
                    Else
                        reload = True
                    End If
                End If
            End If
        End If

        If reload = True Then
            ' Nothing for a Date is DateTime.MinValue, so this marks the date as unrecorded. The
            ' next locked status then sets it again.
            LastSavedDate = Nothing
            CurrentProjectData.LoadUpdatedBuilding(Me)
        End If

        LockStatus = ls
    End Sub

    Public Sub ClearLastSelectedFloor()
        LastSelectedFloor = Nothing
    End Sub

    ''' <summary>
    ''' Detaches the three handlers that AddFloor attached, so a discarded floor no longer reaches
    ''' this building.
    ''' </summary>
    Public Sub RemoveFloorEventHandlers(FTBI As FloorToolBoxItem)
        RemoveHandler FTBI.Selected, AddressOf FloorToolBoxItem_Selected
        RemoveHandler FTBI.DeleteRequested, AddressOf FloorToolBoxItem_DeleteRequested
        RemoveHandler FTBI.IsSavedChanged, AddressOf FloorToolBoxItem_IsSavedChanged
    End Sub

    Private Sub FloorToolBoxItem_IsSavedChanged(IsSaved As Boolean)
    End Sub

    ''' <summary>
    ''' Add and Remove mark the building unsaved. Any other action, such as Reset, Replace or Move,
    ''' shows a message box naming the action and leaves the saved state unchanged.
    ''' </summary>
    Private Sub BuildingEntrances_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles BuildingEntrances.CollectionChanged
        If DoMonitorBuildingFloorChanges Then
            If e.Action = NotifyCollectionChangedAction.Add Then
                IsBuildingSaved = False
            ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
                IsBuildingSaved = False
            Else
                MsgBox("BuildingEntrances_CollectionChanged(e.Action:  " & e.Action.ToString & ")")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispatcher.Invoke runs the body synchronously on the UI thread, so callers on other threads
    ''' block until it finishes. Element 0 of GetOffsetsListAndImagesList is the offset list. It is
    ''' used both to build the merged-map XML from the current project XML and to load the
    ''' merged-floors project into the home window's toolbox.
    ''' </summary>
    Public Sub CreateEditorGrid()
        Dispatcher.Invoke(
            Sub()
                Dim offsets As List(Of FloorOffset) = CurrentProjectData.GetOffsetsListAndImagesList(Me)(0)
                CurrentProjectData.LoadMergedFloorsProject(HomeWindow2.Instance.BuildingsAndFloors_ToolBox1, CurrentProjectData.GetMergedMapsXml_Integers(CurrentProjectData.ProjectToXmlDoc.OuterXml, offsets), offsets)
            End Sub)
    End Sub

End Class
