Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Threading
Imports WpfCustomFileDialog
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Threading
Imports TalroTia.RENTETORWebService
Public Class FloorToolBoxItem
    Inherits UserControl

    Public Shared LockStatusProperty As DependencyProperty = DependencyProperty.Register("LockStatus", GetType(LockStatus), GetType(FloorToolBoxItem), New PropertyMetadata(CType(Nothing, LockStatus), New PropertyChangedCallback(AddressOf LockStatus_Changed)))
    Public Shared CanSelectProperty As DependencyProperty = DependencyProperty.Register("CanSelect", GetType(Boolean), GetType(FloorToolBoxItem), New PropertyMetadata(True))
    Public Shared MyGraphPanelProperty As DependencyProperty = DependencyProperty.Register("MyGraphPanel", GetType(GraphPanel), GetType(FloorToolBoxItem))
    Public Shared MapIDProperty As DependencyProperty = DependencyProperty.Register("MapID", GetType(Integer), GetType(FloorToolBoxItem), New PropertyMetadata(-1, New PropertyChangedCallback(AddressOf MapId_Changed)))
    Public Shared FloorNameProperty As DependencyProperty = DependencyProperty.Register("FloorName", GetType(String), GetType(FloorToolBoxItem), New PropertyMetadata("Floor Name here *DepProp*", New PropertyChangedCallback(AddressOf FloorName_Changed)))
    Private Shared SelfReference As FloorToolBoxItem = Nothing
    ''' <summary>
    ''' FloorNumber is a nullable Integer. Its validation goes through SelfReference rather than
    ''' the instance being set, so the error text and flag land on whichever floor last opened
    ''' its menu.
    ''' </summary>
    Public Shared FloorNumberProperty As DependencyProperty = DependencyProperty.Register("FloorNumber", GetType(Integer?), GetType(FloorToolBoxItem),
    New PropertyMetadata(New PropertyChangedCallback(AddressOf FloorNumber_Changed)) _
                                                , New ValidateValueCallback(AddressOf FloorNumberValidateCallback))

    Public Property DataBaseId As Integer = -1
    ''' <summary>
    ''' We will use this to synch the update date for when the Floor was fetched from the database,
    ''' or when it was saved to the database. This Date is used to check for conflicts
    ''' when the Draft user wants to see the newest version of the floor.
    ''' </summary>
    ''' <remarks></remarks>
    Private LastSavedDate As Date = Date.MinValue

    Private WithEvents LockedUpdateTimer As New DispatcherTimer

    Public Event Selected(ByVal sender As FloorToolBoxItem)
    Public Event DeleteRequested(ByVal sender As FloorToolBoxItem)
    Public Event IsSavedChanged(ByVal IsSaved As Boolean)

    Public Property DestCount As Integer = 0
    Public Property ParentBuilding As BuildingToolBoxItem = Nothing

    Private WithEvents bwGetLockStatus As BackgroundWorker

    Public IsNew As Boolean = False

#Region "LockStatus"

    ''' <summary>
    ''' Renews the server lock only while this user holds it; any other state leaves the lock
    ''' alone.
    ''' </summary>
    Private Sub LockedUpdateTimer_Tick(sender As Object, e As EventArgs) Handles LockedUpdateTimer.Tick

        '==================================================================================================
        '   Do nothing if LockStatus is Nothing, or if the floor is no longer locked,
        '   or if it is locked by a different user.  This safe condition should not occur, but is just
        '   a sanity test.
        '==================================================================================================
        If IsNothing(Me.LockStatus) _
        OrElse Me.LockStatus.IsLocked = False _
        OrElse Me.LockStatus.LockedById <> UserInfo.id Then
            Return
        End If

        '=======================================================================
        '   If we made it here, then we know this floor is locked by
        '   the current user, so now we can renew the web server's lock timer.
        '-----------------------------------------------------------------------
        CurrentProjectData.LockFloor(Me)

    End Sub

    Public Sub Start_LockedUpdateTimer()
        '=============================================================
        '   We can improve performance with this simple check.
        '   If the timer is currently running, then don't start
        '   it again.
        '-------------------------------------------------------------
        If LockedUpdateTimer.IsEnabled = True Then
            Return
        End If

        '=============================================================
        '   Set interval to 5 minutes and start the timer.
        '-------------------------------------------------------------
        LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
        LockedUpdateTimer.Start()

    End Sub

    Public Sub Stop_LockedUpdateTimer()
        LockedUpdateTimer.Stop()
    End Sub

    Private _IsFloorSaved As Boolean = True
    Private isPropertyPendingSave As Boolean = False    '   When True, property has changed
    Private isGraphPendingSave As Boolean = False       '   When True, graph has changed

    ''' <summary>
    ''' Setting False asks the server for the floor lock, unless it is already locked or the
    ''' floor has never been saved. Setting True stops lock renewal.
    ''' </summary>
    Public Property IsFloorSaved() As Boolean
        Get
            Return _IsFloorSaved
        End Get
        Set(ByVal value As Boolean)
            '==============================================================
            '   Although values elsewhere are changing, and making this value
            '   change to false, we will overrie that behavior here when
            '   explicitly setting the value to True.
            '--------------------------------------------------------------
            '   This is also set Here because this control only concerns 
            '   itself with the graphpanel being dirty.
            '--------------------------------------------------------------
            If value Then
                isPropertyPendingSave = False
                isGraphPendingSave = False
            End If

            If DoMonitorBuildingFloorChanges = False Then Return

            ' Unchanged values return early, so repeated edits do not request the lock again.
            If _IsFloorSaved = value Then Return
            _IsFloorSaved = value

            If _IsFloorSaved = False Then

                ' Any existing lock, including one this user already holds, skips the request.
                If IsNothing(Me.LockStatus) = False _
                    AndAlso Me.LockStatus.IsLocked Then
                    Return
                End If

                If IsNew Then
                    ' Do nothing to lock interface
                    ' until we save it to the server at least once
                Else
                    CurrentProjectData.LockFloor(Me)
                End If

            Else      '   Floor state has been changed to saved

                Stop_LockedUpdateTimer()

            End If

        End Set
    End Property

    ''' <summary>
    ''' False only when a lock is held by someone else. No status, an unlocked status, or this
    ''' user's own lock all allow editing.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit() As Boolean
        Get
            If IsNothing(Me.LockStatus) = False _
            AndAlso Me.LockStatus.IsLocked = True _
            AndAlso Me.LockStatus.LockedById <> UserInfo.id Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Records whether a property or the graph is dirty, then marks the floor unsaved. Nothing
    ''' happens while change monitoring is off.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(ByVal Saved As Boolean, ByVal FromProperty As Boolean)
        If DoMonitorBuildingFloorChanges Then
            If FromProperty Then
                isPropertyPendingSave = True
            Else
                isGraphPendingSave = True
            End If

            IsFloorSaved = False
        End If
    End Sub

    Public Sub RefreshLockedStatus(ls As LockStatus)
        '========================================================================================================
        '   This sub either runs when this floor's LockStatus is refreshed from the MainBuildingWorker,
        '   or when it is called from the Title bar menu in HomeWindow2.
        '   When this is invoked from the Title Bar menu, the ls is Nothing.
        '--------------------------------------------------------------------------------------------------------
        '   We set CanUpdate to True if the readonly user just grabbed a lock on the floor with sure knowledge
        '   that it could be modified because the current user has just locked it, and we know for a fact that
        '   the draft user would have grabbed the floor to save their pending changes before releasing the lock.
        '--------------------------------------------------------------------------------------------------------
        Dim CanUpdate As Boolean = False
        ' Reload only when the server now reports the floor unlocked, this control last saw it
        ' locked by another user, and a save date is known. Any other combination just
        ' replaces the status below.
        If IsNothing(ls) = False _
           AndAlso ls.IsLocked = False _
           AndAlso IsNothing(Me.LockStatus) = False _
           AndAlso Me.LockStatus.IsLocked _
           AndAlso Me.LockStatus.LockedById <> UserInfo.id _
           AndAlso Me.LastSavedDate <> Date.MinValue Then
            Dim n As Integer
            ' Whole seconds from our copy's save time to the server's last update. For
            ' example, a server update 90 seconds after LastSavedDate gives n = 90 and a
            ' reload; the same second gives 0 and no reload.
            n = DateDiff(DateInterval.Second, Me.LastSavedDate, ls.LastUpdated)
            If n < 0 Then
                ' We're currently using the value in our control, but the latest version of the floor
                '   was saved before we opened it, and there are no locks, so don't try to update
            ElseIf n = 0 Then
                ' We don't need to update the floor here, because it's the same version as the one at the server

            Else    '==========================================================================================
                '   Seeing as the lock on the Floor was released successfully on the server sometime after
                '   our version was saved, we can try to update the draft control 
                '   if none of it's parameters have been changed by the Readonly user.
                '------------------------------------------------------------------------------------------
                CanUpdate = True

            End If
        End If

        If CanUpdate Then
            ' Perform the actual network transfer to get the floor into the readonly user's session
            Me.LastSavedDate = Date.MinValue
            CurrentProjectData.LoadUpdatedFloor(Me)

        End If

        '========================================================================================================
        '   Finally, even if a null is passed, it means that the lockstatus no longer exists on the server.
        '   We will then get rid of this control's current lockstatus.
        '--------------------------------------------------------------------------------------------------------
        Me.LockStatus = ls
    End Sub

    Public Property LockStatus() As LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(ByVal value As LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Three outcomes: cleared or unlocked, locked by this user, and locked by someone else.
    ''' Only the last shows the overlay, sets tooltips naming the lock holder, blocks selection
    ''' and deselects the floor.
    ''' </summary>
    Private Shared Sub LockStatus_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        '============================================================================
        '   When this event triggers, it's nearly certainly due to a change from
        '   the server.  So, we know that the changes will not come from the GUI
        '   thread, while we will be either setting/resetting
        '   LockStatus, or changing the lock bit to True or False.
        '   There is no condition where we will have the lock bit changed to
        '   true, and not have to check if WE are the ones who locked it.
        '   So in contrast to testing the CanCurrentUserEdit property,
        '   we instead test to see if this user is the one who
        '   locked the floor in the database.
        '--------------------------------------------------------------------------
        Dim _Floor As FloorToolBoxItem = o

        If IsNothing(e.NewValue) Then
            _Floor.GridLock.Visibility = Visibility.Collapsed
            _Floor.ToolTip = Nothing
            _Floor.CanSelect = True
            _Floor.SelectedBorder.ToolTip = _Floor.SelectedBorder.Tag
        Else
            '   Get a reference to the value for efficiency.
            Dim _lockStatus As LockStatus = e.NewValue
            '===================================================================================
            '   The user will be able to tell when someone else has locked the floor
            '   by looking at the opaque layer and lock symbol.  So, we don't want to
            '   clutter up the interface with tooltips in this case.  However, if
            '   this user is the one locking the floor, the only case where we
            '   would see this, then we will set a tooltip there.
            '--------------------------------------------------------------------------------
            If _lockStatus.IsLocked Then
                '============================================================================
                '   Set LastSavedDate if not set or if floor fetched from server
                '----------------------------------------------------------------------------
                If _Floor.LastSavedDate = Date.MinValue Then
                    _Floor.LastSavedDate = _lockStatus.LastUpdated
                End If

                If _lockStatus.LockedById <> UserInfo.id Then

                    '============================================================================
                    '   Set tooltip on Floor Text telling which user has this floor locked
                    '----------------------------------------------------------------------------
                    _Floor.SelectedBorder.ToolTip =
                      "This floor is locked for editing." & vbCrLf &
                      "Locked By:  " & _lockStatus.LockedByName & vbCrLf &
                      "Locked Date:  " & _lockStatus.LockedAsOf.ToString
                    _Floor.ToolTip =
                      "This floor is locked for editing." & vbCrLf &
                      "Locked By:  " & _lockStatus.LockedByName & vbCrLf &
                      "Locked Date:  " & _lockStatus.LockedAsOf.ToString
                    _Floor.GridLock.Visibility = Visibility.Visible

                    _Floor.CanSelect = False

                    '========================================================
                    '   If this floor is currently selected, then we need to
                    '   show a message to the user.  Something changed the
                    '   Locking status of the floor, this control notes this
                    '   change, and so it needs to disallow the user's
                    '   editing.
                    '--------------------------------------------------------
                    If _Floor Is CurrentlySelectedFloor Then
                        ForceClosedFloor = _Floor
                        HomeWindow2.Instance.XPanderPanel1_FloorSelected(Nothing)
                    End If

                    _Floor.IsSelected = False

                Else    '   We locked it.
                    _Floor.ToolTip = Nothing
                    _Floor.SelectedBorder.ToolTip = _Floor.SelectedBorder.Tag

                    _Floor.GridLock.Visibility = Visibility.Collapsed
                    _Floor.CanSelect = True
                End If
            Else    '   Not locked
                _Floor.ToolTip = Nothing
                _Floor.SelectedBorder.ToolTip = _Floor.SelectedBorder.Tag

                _Floor.GridLock.Visibility = Visibility.Collapsed
                _Floor.CanSelect = True
            End If

        End If
    End Sub

#End Region

    Public Property CanSelect As Boolean
        Get
            Return GetValue(CanSelectProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanSelectProperty, value)
        End Set
    End Property

    Private _IsSelected As Boolean = False

    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)

            '========================================================================
            '   If the Floor is locked by a different user, then don't allow 
            '   it to be selected.
            '------------------------------------------------------------------------
            If value Then
                If IsNothing(Me.LockStatus) = False _
                   AndAlso Me.LockStatus.IsLocked _
                   AndAlso Me.LockStatus.LockedById <> UserInfo.id Then
                    Xceed.Wpf.Toolkit.MessageBox.Show(
                      "Locked By:  " & Me.LockStatus.LockedByName & vbCrLf &
                      "Locked Date:  " & Me.LockStatus.LockedAsOf.ToString,
                      "This floor is locked for editing",
                      MessageBoxButtonEx.OK,
                      MessageBoxImage.Error)
                    Return
                End If
            End If

            _IsSelected = value

            '===========================================================================
            '   Manage visual appearance of control here
            '---------------------------------------------------------------------------
            If value Then   '   Is being selected 
                SelectedBorder.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                SelectedBorder.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))

                ' Raised on every selection, even if the floor was already selected.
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
        Set(ByVal value As GraphPanel)
            SetValue(MyGraphPanelProperty, value)
        End Set
    End Property


    Public Property MapID As Integer
        Get
            Return GetValue(MapIDProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(MapIDProperty, value)
            ' Flagged even when the value is unchanged; setting an equal value does not run
            ' MapId_Changed.
            HasMapIDBeenSet = True
        End Set
    End Property
    Public HasMapIDBeenSet As Boolean = False

    Private Shared Sub MapId_Changed(
                                  ByVal o As DependencyObject,
                                  ByVal e As DependencyPropertyChangedEventArgs)

        ' New floors are not on the server yet, so no lock status is fetched. For existing
        ' floors ParentBuilding must be set before MapID, because its BuildingId is read here.
        Dim _floor As FloorToolBoxItem = o
        If _floor.IsNew = True Then
            Return
        End If

        ' Assigning the WithEvents field moves the handlers to the new worker. A result from
        ' an earlier, still running worker is then not applied.
        _floor.bwGetLockStatus = New BackgroundWorker
        _floor.bwGetLockStatus.RunWorkerAsync({_floor.ParentBuilding.BuildingId, e.NewValue})

    End Sub




    Public Property FloorName As String
        Get
            Return GetValue(FloorNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(FloorNameProperty, value)

        End Set
    End Property

    Private Shared Sub FloorName_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim _floor As FloorToolBoxItem = o
        _floor.RaiseEventIsSavedChanged(False, True)
    End Sub

#Region "   FloorNumber"

    Public Property FloorNumber As Integer?
        Get
            Return GetValue(FloorNumberProperty)
        End Get
        Set(ByVal value As Integer?)
            SetValue(FloorNumberProperty, value)
        End Set
    End Property

    Private Shared Sub FloorNumber_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim _floor As FloorToolBoxItem = o

        If e.NewValue Is Nothing Then
            Return
        End If
        Dim NewValue As Integer? = e.NewValue

        If NewValue.HasValue = False Then Exit Sub

        If IsNothing(_floor.ParentBuilding) Then Return

        Dim num As FloorNumberInfo =
                  _floor.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = NewValue.Value).ElementAtOrDefault(0)

        ' The graph panel takes the new number before the used/frozen checks, so it follows
        ' even a number that is then treated as taken.
        _floor.MyGraphPanel.FloorNumber = NewValue.Value

        Dim FloorNumHasChanged As Boolean = False

        ' Free number: release the previous good number and claim the new one. A frozen
        ' previous number is released on the server; an unfrozen one only has its local used
        ' flag cleared.
        If num.frozen = False _
        AndAlso num.used = False Then
            FloorNumHasChanged = True
            If _floor.LastGoodFloorNum.HasValue Then
                If _floor.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = _floor.LastGoodFloorNum.Value).ElementAtOrDefault(0).frozen Then
                    CurrentProjectData.PushFloorNumberUsed(
                         _floor.ParentBuilding.BuildingId,
                         _floor.LastGoodFloorNum.Value,
                         False)
                Else
                    If _floor.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = _floor.LastGoodFloorNum.Value).ElementAtOrDefault(0).used Then
                        _floor.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = _floor.LastGoodFloorNum.Value).ElementAtOrDefault(0).used = False
                    End If

                End If

                CurrentProjectData.PushFloorNumberUsed(_floor.ParentBuilding.BuildingId, NewValue.Value, True)
            Else
                ' Taken number: a new floor claims it on the server, an existing floor only
                ' marks it used locally, and either way it becomes LastGoodFloorNum.
                If _floor.IsNew Then
                    CurrentProjectData.PushFloorNumberUsed(_floor.ParentBuilding.BuildingId, NewValue.Value, True)
                Else
                    _floor.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = NewValue.Value).ElementAtOrDefault(0).used = True
                End If
                _floor.LastGoodFloorNum = NewValue

            End If

        End If
        '   LastKnownFloorNumber begins at int.MinValue when a floor is loaded
        If FloorNumHasChanged Then
            ' Integer.MinValue marks the first number assigned since load. Elevators are only
            ' retargeted on later changes. For example, going from 2 to 3 moves elevators
            ' owned by floor 2 onto 3, and their OwnersNode is rebuilt with the new number.
            If _floor.LastKnownFloorNumber <> Integer.MinValue Then
                '============================================================
                '   Update all OwnersFloorNumber in all elevators for this floor
                '------------------------------------------------------------
                Dim el As VerticalLiftEx
                For n = _floor.ParentBuilding.ElevatorGroups.Count - 1 To 0 Step -1
                    el = _floor.ParentBuilding.ElevatorGroups(n)
                    Dim ele As Elevator
                    For m = el.Elevators.Count - 1 To 0 Step -1
                        ele = el.Elevators(m)
                        If ele.OwnersFloorNumber = _floor.LastKnownFloorNumber Then
                            ele.OwnersFloorNumber = NewValue.Value
                            ele.OwnersNode = New Node(ele.OwnersNode.X, ele.OwnersNode.Y, ele.OwnersFloorNumber)
                            ele.OwnersNode_NotOffset.Position.Y = ele.OwnersFloorNumber
                            ' Only the first matching elevator in each group is moved. Any
                            ' others in that group keep the old floor number.
                            Exit For
                        End If
                    Next
                Next
                _floor.LastKnownFloorNumber = num.number

            Else
                _floor.LastKnownFloorNumber = num.number
            End If
        End If

        _floor.RaiseEventIsSavedChanged(False, True)

    End Sub

    ''' <summary>
    ''' Shared callback, so it runs for every FloorNumber value set on any instance. It only
    ''' reports through SelfReference, the floor whose options menu was opened last. It always
    ''' returns True, so WPF never rejects a value here; an invalid number only raises
    ''' InValidFloorNumberSelected and the error text, and MenuItem1_SubmenuClosed reverts it.
    ''' </summary>
    Private Shared Function FloorNumberValidateCallback(ByVal value As Object) As Boolean

        If IsNothing(SelfReference) _
           OrElse IsNothing(SelfReference.ParentBuilding) Then
            Return True
        End If

        Dim NewNum As Integer? = value
        If NewNum.HasValue Then
            Dim num As FloorNumberInfo =
            SelfReference.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = NewNum.Value).ElementAtOrDefault(0)

            ' We have changed disallow from local variable
            ' to a property in order to allow saving the
            ' graph when the number is invalid because
            ' the same as this floor's old number(which
            ' has become disallowed as the result of stuff like
            ' deleting the number).
            If num.number <> SelfReference.LastGoodFloorNum AndAlso (num.frozen OrElse num.used) Then
                SelfReference.ErrorMsgFloorNum.Text = "The floor number """ & value.ToString & """ has already been used by another floor."
                SelfReference.InValidFloorNumberSelected = True
            Else
                SelfReference.InValidFloorNumberSelected = False
            End If
        Else
            SelfReference.InValidFloorNumberSelected = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks the other floors of the selected building, skipping the floor in SelfReference.
    ''' With no building selected, nothing counts as used.
    ''' </summary>
    Private Shared Function IsFloorUsed(ByVal FloorNum As Integer) As Boolean
        If IsNothing(CurrentlySelectedBuilding) Then Return False

        For Each itm In CurrentlySelectedBuilding.FloorsStackPanel.Children
            If IsNothing(SelfReference) = False AndAlso
               itm Is SelfReference Then
                Continue For
            End If
            If TypeOf (itm) Is FloorToolBoxItem AndAlso
               CType(itm, FloorToolBoxItem).FloorNumber = FloorNum Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region

    Private _InValidFloorNumberSelected As Boolean = False
    Private Property InValidFloorNumberSelected As Boolean
        Get
            Return _InValidFloorNumberSelected
        End Get
        Set(ByVal value As Boolean)
            _InValidFloorNumberSelected = value
            If _InValidFloorNumberSelected Then

                ' Guarded because the shared validate callback can set this flag on a floor
                ' before its elements exist.
                If IsNothing(ErrorMsgFloorNum) = False Then
                    ErrorMsgFloorNum.Visibility = Visibility.Visible
                End If

            Else

                If IsNothing(ErrorMsgFloorNum) = False Then
                    ErrorMsgFloorNum.Visibility = Visibility.Collapsed
                End If
            End If
        End Set
    End Property


    Private Sub FloorToolBoxItem_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        ' The North button shows the content of the selected list item and stays empty until
        ' one is picked.
        Dim myBinding As Binding = New Binding("SelectedItem.Content")
        myBinding.Source = lbNorth
        txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, myBinding)

        If IsNothing(MyGraphPanel) = False Then
            RemoveHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            RemoveHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            RemoveHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
            AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            AddHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
        End If

        SelectedBorder.ToolTip = SelectedBorder.Tag
    End Sub


    ''' <summary>
    ''' Right-click opens the options unless another user holds the lock. Handled stops the
    ''' click from reaching parent elements. Any other button selects the floor.
    ''' </summary>
    Private Sub FloorToolBoxItem_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
        If e.ChangedButton = Input.MouseButton.Right Then
            e.Handled = True
            If IsNothing(LockStatus) = False Then
                If LockStatus.IsLocked = False Then
                    ' Not locked
                ElseIf LockStatus.LockedById = UserInfo.id Then
                    ' Locked by this user
                Else
                    Return
                End If
            End If

            btnShowFloorOpts.IsChecked = True
        Else
            IsSelected = True
        End If

    End Sub

    Private Sub TextBox1_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus

        If IsOpenFileDialogOpen Then Exit Sub
        ' The context menu is closed first so it does not stay open over the file dialog.
        IsOpenFileDialogOpen = True
        ctxMnuFloorOpts.IsOpen = False
        Dim ofd As New OpenFileDialog(Of OpenImageWindow)
        With ofd
            .Filter() = OpenFileDialogFilter_Images
            .Multiselect = False
            .Title = "Select A Map Image"
            .FileDlgStartLocation = AddonWindowLocation.Right
            .FileDlgDefaultViewMode() = NativeMethods.FolderViewMode.Title
            .FileDlgOkCaption = "&Select"
            .FileDlgEnableOkBtn = False

            If String.IsNullOrEmpty(LastDir) Then
                .InitialDirectory = DefaultMapImagesDir
            Else
                .InitialDirectory = LastDir
            End If
            .RestoreDirectory = True
            .SetPlaces(New Object() {"c:\", Fix(17), Fix(6), Fix(25), Fix(39)})
        End With

        Dim doit As Boolean? = ofd.ShowDialog()
        IsOpenFileDialogOpen = False
        If doit Then
            LastDir = System.IO.Path.GetDirectoryName(ofd.FileName)
            TextBox1.Text = System.IO.Path.GetFileName(ofd.FileName)
            ' The chosen file is recorded first. It is replaced by the converted png path only
            ' when that file was written; on any failure the original path and image are kept.
            MyGraphPanel.MapImagePath = ofd.FileName

            Dim b As BitmapSource = Nothing
            Dim bum As BitmapImage = Imaging.ImagePathToBitmapImage(ofd.FileName)

            '   Images whose size does not match a uniform dpi of 96 are converted
            '       and saved as a png bitmap with a uniform dpi of 96.

            '   Change img and DataBase only if file properties vary from dpi96 plus or minus 2 points.
            If IsNothing(bum) = False Then
                ' Height and Width are in device-independent units, and at 96 dpi they equal
                ' the pixel size. For example, 1000 pixels at 72 dpi gives 1333.3 units and is
                ' rescaled. At 100 dpi it gives 960, which is below the pixel count and is
                ' also rescaled. Only differences of 0 to 2 units above the pixel size keep
                ' the file as is.
                If bum.Height >= bum.PixelHeight _
                AndAlso (bum.Height - bum.PixelHeight) <= 2 _
                AndAlso bum.Width >= bum.PixelWidth _
                AndAlso (bum.Width - bum.PixelWidth) <= 2 Then
                    '   No change made, so use the image as it is
                    b = bum
                Else
                    '   Change made, so re-create image file and save in DB-local region.
                    Try
                        Dim pngFileString As String = DefaultMapImagesDir & System.IO.Path.GetFileName(ofd.FileName)
                        pngFileString = pngFileString.Replace(Path.GetExtension(pngFileString), ".png")
                        If IsNothing(bum) = False Then
                            Dim dpi As Double = 96 ' pick what you want here

                            ' get the original pixels
                            Dim width As Integer = bum.PixelWidth
                            Dim height As Integer = bum.PixelHeight
                            ' Bytes per row from the pixel format. For example, 800 x 600 at
                            ' 32 bits per pixel gives a stride of 3200 and a 1,920,000-byte buffer.
                            Dim stride As Integer = (width * bum.Format.BitsPerPixel + 7) \ 8
                            Dim pixels As Byte() = New Byte(stride * height - 1) {}
                            bum.CopyPixels(pixels, stride, 0)

                            ' now create a dpi-adjusted source
                            b = BitmapSource.Create(width, height, dpi, dpi, bum.Format, bum.Palette, pixels, stride)

                            '   Get valid file string if possible
                            Dim n As Integer = 0
                            ' Digits are appended to the current name, not swapped. If map.png
                            ' exists the next try is map1.png, and if that exists too the next
                            ' is map12.png.
                            Do While File.Exists(pngFileString)
                                n += 1
                                Dim fi = Path.GetFileName(pngFileString)
                                Dim ext As String = Path.GetExtension(pngFileString)
                                Dim newChangedFileName As String = fi.Replace(ext, "") & n & ext
                                pngFileString = pngFileString.Replace(fi, newChangedFileName)

                            Loop

                            '   Save image file to DB-local region
                            Using stream = New FileStream(pngFileString, FileMode.Create) 'Create the stream to save our png to
                            Try

                            Dim encoder = New PngBitmapEncoder() 'Create a new png encoder to encode your new adjusted image
                            encoder.Interlace = PngInterlaceOption.Default
                            encoder.Frames.Add(BitmapFrame.Create(b)) 'Supply the new adjusted and decoded image to the encoder as a new bitmapframe
                            encoder.Save(stream) 'Now you will have all your magic wrote to the stream

                            Catch
                                stream.Close()
                                File.Delete(pngFileString)
                                Throw
                            End Try
                            stream.Close()  'Remember to close the stream. 
                            End Using

                            '   This will be the interface bit map from 
                            '   loading the saved map png image.
                            MyGraphPanel.MapImagePath = pngFileString

                        End If

                    Catch ex As Exception

                        ' Any error while converting or writing falls back to the image as
                        ' loaded, so the panel still gets a picture.
                        If IsNothing(bum) = False Then
                            b = bum
                        End If
                    End Try
                End If
            Else
                If IsNothing(bum) = False Then
                    b = bum
                End If
            End If

            MyGraphPanel.MapImage = b


        End If


    End Sub

#Region "Delete Floor"

    ''' <summary>
    ''' Only raises DeleteRequested after a Yes; removing the floor is left to the handler.
    ''' </summary>
    Private Sub DeleteFloorToolStripMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click

        Dim res As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Floor", MessageBoxButtonEx.YesNo)

        If res <> System.Windows.MessageBoxResult.Yes Then Return
        RaiseEvent DeleteRequested(Me)

    End Sub

#End Region


#Region "   NumberBox Docking"

#Region "FloorNumber Changed"

    Private Sub nupFloorNumber_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles nupFloorNumber.ValueChanged
        Dim v As Integer? = e.NewValue
        If v.HasValue Then
            Dim num As FloorNumberInfo =
           ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = v.Value).ElementAtOrDefault(0)
            If num.frozen = False _
            AndAlso num.used = False Then
                LastGoodFloorNum = v.Value

            End If

        End If
        ' With nullable operands the comparison is Nothing when either side is Nothing, and If
        ' treats that as False. So the spinner is only forced back to FloorNumber when both
        ' have values and differ.
        If v <> FloorNumber Then
            nupFloorNumber.Value = FloorNumber
        End If

    End Sub

    Private Sub MenuItem1_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles MenuItem1.SubmenuOpened
        ' The shared validate callback has no instance argument. Pointing SelfReference here
        ' makes it check numbers against this floor's building and LastGoodFloorNum.
        SelfReference = Me
    End Sub

    Private Sub MenuItem1_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles MenuItem1.SubmenuClosed
        '   The data is validated as the UpDownBase calls ValidateValue()
        If InValidFloorNumberSelected AndAlso LastGoodFloorNum.HasValue Then
            FloorNumber = LastGoodFloorNum
        End If
        ErrorMsgFloorNum.Visibility = System.Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Floors are re-sorted after the menu closes, so a new number takes effect in the list
    ''' order at that point.
    ''' </summary>
    Private Sub ctxMnuFloorOpts_Closed(sender As Object, e As RoutedEventArgs) Handles ctxMnuFloorOpts.Closed
        Dim _Building As BuildingToolBoxItem = Me.FindAncestor(Of BuildingToolBoxItem)()
        If IsNothing(_Building) = False Then
            _Building.SortFloors()
        End If

    End Sub

    Private Sub ctxMnuFloorOpts_Opened(sender As Object, e As RoutedEventArgs) Handles ctxMnuFloorOpts.Opened
        SelfReference = Me
    End Sub

#End Region


    Private Sub lbNorth_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbNorth.SelectionChanged

        If ddbNorth.IsLoaded = True Then
            ddbNorth.IsOpen = False
        End If
    End Sub

#End Region

#Region "Raised Links"

    Public LastGoodFloorNum As Integer?

    Private LastKnownFloorNumber As Integer = Integer.MinValue

    Private LastDir As String = ""

    Private Sub GraphPanel_EnableDisableUndoRedoFeature(CanUndo As Boolean, CanRedo As Boolean)

        ' The graph matches its last saved undo state. If no property edit is pending and this
        ' user holds the lock, the floor counts as saved and the lock is released.
        If MyGraphPanel.DoesUndoRedoIdsMatchLastSavedIds() = True Then
            isGraphPendingSave = False
            If isPropertyPendingSave = False _
            AndAlso IsNothing(Me.LockStatus) = False _
            AndAlso Me.LockStatus.IsLocked = True _
            AndAlso Me.CanCurrentUserEdit = True Then
                Me.IsFloorSaved = True
                CurrentProjectData.UnlockFloor(Me)
            End If
        Else
            RaiseEventIsSavedChanged(False, False)
        End If
    End Sub
    Private Sub GraphPanel_MapImageChanged()
        RaiseEventIsSavedChanged(False, True)
    End Sub
    Private Sub GraphPanel_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(IsSaved, True)
    End Sub

#End Region

#Region "Async Steps to a successfull sync call to webservice"

    ''' <summary>
    ''' Runs on a worker thread. Argument is {BuildingId, MapID} as passed by MapId_Changed.
    ''' </summary>
    Private Sub bwGetLockStatus_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        e.Result = CurrentProjectData.GetFloorLockStatus(e.Argument(0), e.Argument(1))
    End Sub

    ''' <summary>
    ''' Completion runs on the thread that started the worker, so LockStatus can be set here.
    ''' </summary>
    Private Sub bwGetLockStatus_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        ' This one calls on the main gui thread always.
        If IsNothing(e.Error) = False Then Return
        LockStatus = e.Result
    End Sub

#End Region

#Region "Apply New Graph and Properties from Server"

    ''' <summary>
    ''' The old panel's handlers are removed first so its events no longer mark this floor
    ''' unsaved or release its lock.
    ''' </summary>
    Public Sub ApplyNewGraphPanel()

        If IsNothing(MyGraphPanel) = False Then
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


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' The browse button opens the same dialog as focusing the path box.
        TextBox1_GotKeyboardFocus(Nothing, Nothing)
    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoAfterInit()
    End Sub

    Public Sub New(ByVal _IsNew As Boolean)
        InitializeComponent()
        IsNew = _IsNew

        DoAfterInit()
    End Sub


    Private Sub DoAfterInit()

        DataContext = Application.Current

        ' The graph panel is supplied through a binding rather than set directly. ParentFloor
        ' lets the panel reach this floor.
        Dim gp As New GraphPanel
        Dim myBinding As Binding = New Binding()
        myBinding.Source = gp
        SetBinding(MyGraphPanelProperty, myBinding)
        MyGraphPanel.ParentFloor = Me

        '   Set up default bindings
        Dim myTxtBinding_FloorName As Binding
        ' One TwoWay binding serves the label, the rename box and the tooltip, so typing in
        ' txtFloorName renames the floor and marks it unsaved.
        myTxtBinding_FloorName = New Binding("FloorName")
        myTxtBinding_FloorName.Source = Me
        myTxtBinding_FloorName.Mode = BindingMode.TwoWay
        lblFloorName.SetBinding(TextBlock.TextProperty, myTxtBinding_FloorName)
        txtFloorName.SetBinding(TextBox.TextProperty, myTxtBinding_FloorName)
        tipName.SetBinding(TextBlock.TextProperty, myTxtBinding_FloorName)

        Dim myTxtBinding_FloorNumber As Binding
        myTxtBinding_FloorNumber = New Binding("FloorNumber")
        myTxtBinding_FloorNumber.Source = Me
        myTxtBinding_FloorNumber.Mode = BindingMode.TwoWay
        nupFloorNumber.SetBinding(IntegerUpDown.ValueProperty, myTxtBinding_FloorNumber)
        tipNum.SetBinding(TextBlock.TextProperty, myTxtBinding_FloorNumber)

        If IsNothing(CurrentlySelectedBuilding) = False Then
            ' The default name uses the building's current floor count. Setting it also runs
            ' FloorName_Changed and marks the floor unsaved.
            FloorName = "Floor #" & CurrentlySelectedBuilding.FloorCount
        End If

    End Sub

End Class
