' Represents one campus map entry in a toolbox and owns the GraphPanel that edits it. It also
' coordinates the editing lock through GlobalFunctions.CurrentProjectData. GetInitialLockedStatus
' fetches the lock on a background worker and stores it in LockStatus, and LockStatus_Changed then
' sets the lock icon, tooltip and CanSelect, and forces the item closed when another user holds
' the lock. Undo/redo and image changes from the GraphPanel set IsCampusSaved to False, which asks
' for a lock. While the current user holds the lock, a timer renews it every five minutes.
' RefreshLockedStatus compares timestamps to decide whether to reload a newer copy, and the text
' box opens a file dialog that loads the map image.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class CampusMapToolBoxItem
    Inherits UserControl

    Private _DataBaseId As Integer = -1
    Public Property DataBaseId() As Integer
        Get
            Return Me._DataBaseId
        End Get
        Set(ByVal value As Integer)
            Me._DataBaseId = value
        End Set
    End Property

    ''' <summary>
    ''' Selected is raised only from the IsSelected setter when the value is True and CanSelect
    ''' allows it; DeleteRequested is raised only after the user answers Yes to the delete prompt.
    ''' </summary>
    Public Event Selected(ByVal sender As CampusMapToolBoxItem)
    Public Event DeleteRequested(ByVal sender As CampusMapToolBoxItem)

    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, which the code treats as "not recorded yet". The first
    ''' locked LockStatus fills it in, and RefreshLockedStatus clears it before asking for a reload.
    ''' </summary>
    Private LastSavedDate As Date = Nothing
    Private WithEvents LockedUpdateTimer As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Renews the lock only while the current user holds it; if the lock was released or belongs to
    ''' someone else, the tick does nothing, but the timer keeps running until
    ''' Stop_LockedUpdateTimer is called.
    ''' </summary>
    Private Sub LockedUpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LockedUpdateTimer.Tick
        If Not IsNothing(LockStatus) Then
            If LockStatus.IsLocked AndAlso LockStatus.LockedById = GlobalFunctions.UserInfo.id Then
                'we're at the end and  it hasn't been checked in yet, 
                'update the lock before it runs out
                GlobalFunctions.CurrentProjectData.LockCampus(Me)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns early when already running, so repeated calls leave the current countdown alone
    ''' instead of resetting the interval.
    ''' </summary>
    Public Sub Start_LockedUpdateTimer()
        If LockedUpdateTimer.IsEnabled Then
            Exit Sub
        End If
        LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
        LockedUpdateTimer.Start()
    End Sub
    Public Sub Stop_LockedUpdateTimer()
        LockedUpdateTimer.Stop()
    End Sub

    ''' <summary>
    ''' For a new campus, IsCampusSaved never requests a lock and GetInitialLockedStatus never
    ''' fetches one.
    ''' </summary>
    Public IsNew As Boolean = False
    Private _IsCampusSaved As Boolean = True
    Public Property IsCampusSaved() As Boolean
        Get
            Return _IsCampusSaved
        End Get
        Set(ByVal value As Boolean)
            ' While change monitoring is off, the set is dropped entirely, so the stored value
            ' stays as it was and no lock is requested.
            If Not GlobalFunctions.DoMonitorBuildingFloorChanges Then
                Exit Property
            End If
            ' The equal-value check means a run of edits requests the lock once, when the flag
            ' first turns False, rather than on every edit.
            If _IsCampusSaved = value Then Exit Property
            _IsCampusSaved = value
            If Not _IsCampusSaved Then
                ' A lock is requested only when no one holds one; if anyone already holds it,
                ' including another user, nothing is sent.
                If IsNothing(LockStatus) OrElse Not LockStatus.IsLocked Then
                    If Not IsNew Then
                        GlobalFunctions.CurrentProjectData.LockCampus(Me)
                    End If
                End If
            Else
                ' Marking the campus saved stops renewal, so the held lock is left to expire on
                ' its own schedule.
                Stop_LockedUpdateTimer()
            End If
        End Set
    End Property

    'called if all undos are done, or if a redo is available, etc
    Private Sub GraphPanel_EnableDisableUndoRedoFeature(ByVal CanUndo As Boolean, ByVal CanRedo As Boolean)
        ' Any change in undo/redo availability counts as an edit, including undoing back to the
        ' start.
        IsCampusSaved = False
    End Sub
    Private Sub GraphPanel_MapImageChanged()
        IsCampusSaved = False
    End Sub

    ''' <summary>
    ''' Returns False only when a lock exists, is active and has another user's id; a null or
    ''' inactive lock lets the current user edit.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit As Boolean
        Get
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked Then
                If LockStatus.LockedById <> GlobalFunctions.UserInfo.id Then
                    'this has been locked by someone else
                    Return False
                End If
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Reloads only when the new status is unlocked, the previously stored status was locked by
    ''' another user, a save time was recorded, and the new LastUpdated is later than that time. The
    ''' new status is stored last, so the checks above read the previous one.
    ''' </summary>
    Public Sub RefreshLockedStatus(ByVal ls As RENTETORWebService.LockStatus)
        Dim PromptUserAboutNewerVersion As Boolean = False
        If Not IsNothing(ls) AndAlso Not ls.IsLocked Then
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked Then
                If LockStatus.LockedById <> GlobalFunctions.UserInfo.id Then
                    If LastSavedDate <> Date.MinValue Then
                        'this was locked by someone else
                        Dim lbi As Integer = 0
                        ' Example: LastSavedDate 10:00:00 and ls.LastUpdated 10:02:30 give 150
                        ' seconds, so the user gets the newer version; equal times give 0 and no
                        ' reload.
                        lbi = CInt(DateDiff(DateInterval.Second, LastSavedDate, ls.LastUpdated))
                        If lbi < 0 Then
                            Dim xxx As String = "wtf"
                        ElseIf lbi = 0 Then
                            Dim xxx As String = ""
                        Else
                            PromptUserAboutNewerVersion = True
                        End If
                    End If
                End If
            End If
        End If

        If PromptUserAboutNewerVersion Then
            ' Clearing the date lets LockStatus_Changed record the LastUpdated of the next lock as
            ' the new baseline.
            LastSavedDate = Date.MinValue
            GlobalFunctions.CurrentProjectData.LoadUpdatedCampus(Me)
        End If

        LockStatus = ls

    End Sub
    ''' <summary>
    ''' Backed by a dependency property, so each assignment of a different value runs
    ''' LockStatus_Changed.
    ''' </summary>
    Public Property LockStatus() As RENTETORWebService.LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(ByVal value As RENTETORWebService.LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property
    Public Shared LockStatusProperty As DependencyProperty = DependencyProperty.Register("LockStatus",
        GetType(RENTETORWebService.LockStatus), GetType(CampusMapToolBoxItem), New PropertyMetadata(Nothing, AddressOf LockStatus_Changed))
    ''' <summary>
    ''' Handles three cases: no status, locked by another user, or unlocked or locked by the current
    ''' user. Only the second case blocks selection and shows the lock icon.
    ''' </summary>
    Private Shared Sub LockStatus_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim CampMapTBItem As CampusMapToolBoxItem = o
        If IsNothing(e.NewValue) Then
            'no lock set
            CampMapTBItem.imgLock.Visibility = Windows.Visibility.Collapsed
            CampMapTBItem.CanSelect = True
            CampMapTBItem.ToolTip = Nothing
        Else
            Dim ls As RENTETORWebService.LockStatus = e.NewValue
            If ls.IsLocked Then
                'is locked
                If CampMapTBItem.LastSavedDate = Date.MinValue Then
                    CampMapTBItem.LastSavedDate = ls.LastUpdated
                End If
                If ls.LockedById <> GlobalFunctions.UserInfo.id Then
                    'this has been locked by someone else
                    CampMapTBItem.ToolTip = "'" & "Campus Map" & "' is locked for editing." & ControlChars.NewLine & _
                        "Locked By:  " & ls.LockedByName & ControlChars.NewLine & _
                        "Locked Date:  " & ls.LockedAsOf.ToString
                    CampMapTBItem.imgLock.Visibility = Windows.Visibility.Visible
                    CampMapTBItem.CanSelect = False
                    ' If the item was open when another user took the lock, it is recorded in
                    ' ForceClosedCampus and the home window's map-selected handler is called with
                    ' Nothing before the item is deselected.
                    If CampMapTBItem.IsSelected Then
                        GlobalFunctions.ForceClosedCampus = CampMapTBItem
                        HomeWindow2.Instance.XPanderPanel1_CampusMapSelected(Nothing)
                    End If
                    ' CanSelect is already False here, so this setter clears the highlight and
                    ' does not raise Selected.
                    CampMapTBItem.IsSelected = False
                Else
                    'this is locked by the current user
                    CampMapTBItem.ToolTip = Nothing
                    CampMapTBItem.imgLock.Visibility = Windows.Visibility.Collapsed
                    CampMapTBItem.CanSelect = True
                End If
            Else
                'not locked
                CampMapTBItem.ToolTip = Nothing
                CampMapTBItem.imgLock.Visibility = Windows.Visibility.Collapsed
                CampMapTBItem.CanSelect = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults to True; it gates both the IsSelected highlight and the Selected event, and MouseUp
    ''' ignores clicks while it is False.
    ''' </summary>
    Public Shared CanSelectProperty As DependencyProperty = _
  DependencyProperty.Register("CanSelect", GetType(Boolean), GetType(CampusMapToolBoxItem), New PropertyMetadata(True))
    Public Property CanSelect() As Boolean
        Get
            Return GetValue(CanSelectProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanSelectProperty, value)
        End Set
    End Property

    Public Shared MapIDProperty As DependencyProperty = _
    DependencyProperty.Register("MapID", GetType(Integer), GetType(CampusMapToolBoxItem), New PropertyMetadata(0))
    Public Property MapID() As Integer
        Get
            Return GetValue(MapIDProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(MapIDProperty, value)
        End Set
    End Property

    Private _IsSelected As Boolean = False
    ''' <summary>
    ''' The field is stored even when CanSelect is False, so IsSelected can read True while the item
    ''' shows no highlight.
    ''' </summary>
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
            ' Selected is raised on every assignment of True, even if the item was already
            ' selected.
            If value AndAlso CanSelect Then


                SelectedBorder.Background = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 208, 229, 255))
                SelectedBorder.BorderBrush = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 125, 159, 216))
                RaiseEvent Selected(Me)
            Else
                SelectedBorder.Background = Brushes.Transparent
                SelectedBorder.BorderBrush = Brushes.Transparent
            End If
        End Set
    End Property

    ''' <summary>
    ''' Registered without metadata; DoAfterInit and ApplyNewGraphPanel fill it through a binding
    ''' whose source is a new GraphPanel, so the property resolves to that instance.
    ''' </summary>
    Public Shared MyGraphPanelProperty As DependencyProperty = DependencyProperty.Register("MyGraphPanel", GetType(GraphPanel), GetType(CampusMapToolBoxItem))
    Public Property MyGraphPanel() As GraphPanel
        Get
            Return GetValue(MyGraphPanelProperty)
        End Get
        Set(ByVal value As GraphPanel)
            SetValue(MyGraphPanelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The north text block follows the content of the item selected in lbNorth. GraphPanel
    ''' handlers are attached here, not in the constructor, so edit tracking begins once the control
    ''' is loaded.
    ''' </summary>
    Private Sub CampusMapToolBoxItem_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim binding As Binding = New Binding("SelectedItem.Content")
        binding.Source = Me.lbNorth
        Me.txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, binding)

        AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
        AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged

    End Sub

    ''' <summary>
    ''' While selection is blocked, a right-click is marked handled and any other button is ignored.
    ''' Otherwise a right-click opens the options toggle instead of selecting the item.
    ''' </summary>
    Private Sub CampusMapToolBoxItem_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        If Not CanSelect Then
            If e.ChangedButton = Input.MouseButton.Right Then
                e.Handled = True
            End If
            Exit Sub
        End If
        If e.ChangedButton = Input.MouseButton.Right Then
            e.Handled = True
            btnShowFloorOpts.IsChecked = True
        Else
            IsSelected = True
        End If
    End Sub
    ''' <summary>
    ''' Gaining focus in the text box opens an image picker instead of allowing typing. The global
    ''' flag skips the handler while a dialog is already open, and the context menu is closed first.
    ''' </summary>
    Private Sub TextBox1_GotKeyboardFocus(ByVal sender As Object, ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus
        If GlobalFunctions.IsOpenFileDialogOpen Then Exit Sub
        GlobalFunctions.IsOpenFileDialogOpen = True
        ctxMnuFloorOpts.IsOpen = False
        Dim ofd As New WpfCustomFileDialog.OpenFileDialog(Of OpenImageWindow)()
        ofd.Filter = GlobalFunctions.OpenFileDialogFilter_Images
        ofd.Multiselect = False
        ofd.Title = "Select A Map Image"

        ofd.FileDlgStartLocation = WpfCustomFileDialog.AddonWindowLocation.Right
        ofd.FileDlgDefaultViewMode = WpfCustomFileDialog.NativeMethods.FolderViewMode.Title

        ofd.FileDlgOkCaption = "&Select"
        ofd.FileDlgEnableOkBtn = False

        ' The first pick for this item starts in the default map images folder; later picks start
        ' in the folder of the last chosen file.
        If String.IsNullOrEmpty(LastDir) Then
            ofd.InitialDirectory = GlobalFunctions.DefaultMapImagesDir
        Else
            ofd.InitialDirectory = LastDir
        End If
        ofd.RestoreDirectory = True

        ofd.SetPlaces("c:\", Fix(Environment.SpecialFolder.MyComputer), Fix(Environment.SpecialFolder.Favorites), _
                        Fix(Environment.SpecialFolder.CommonDesktopDirectory), Fix(Environment.SpecialFolder.MyPictures))
        Dim res As Boolean? = ofd.ShowDialog()
        GlobalFunctions.IsOpenFileDialogOpen = False

        ' ShowDialog returns a nullable Boolean; only an explicit True continues.
        If res.HasValue AndAlso res.Value Then
            LastDir = System.IO.Path.GetDirectoryName(ofd.FileName)
            TextBox1.Text = System.IO.Path.GetFileName(ofd.FileName)
            MyGraphPanel.MapImagePath = ofd.FileName


            Dim bmpToReturn As Windows.Media.Imaging.BitmapSource = Nothing
            Dim bi As BitmapImage = Imaging.ImagePathToBitmapImage(ofd.FileName)
            If Not IsNothing(bi) Then
                ' Width and Height are in device-independent units, which equal pixel counts at 96
                ' DPI. The image counts as unscaled when both sizes are at least the pixel size
                ' and no more than 2 units larger. Example: 1000 pixels wide at 96 DPI gives Width
                ' 1000, so it is not patched; at 72 DPI it gives about 1333.3, so it is rebuilt.
                If bi.Height >= bi.PixelHeight AndAlso bi.Height - bi.PixelHeight <= 2 Then
                    If bi.Width >= bi.PixelWidth AndAlso bi.Width - bi.PixelWidth <= 2 Then
                        'no need to patch the image, no scaling was detected
                        GoTo noPatchPlace
                    End If
                End If

                'patch the image, scaling was detected... this fixes the colors to scale correctly, something 
                'was incompatible between the jpeg format/spec and wpf/framework/directx 11 or something
                Try
                    If Not IsNothing(bi) Then
                        Dim DpiBmp As Double = 96D
                        Dim wd As Integer = bi.PixelWidth
                        Dim ht As Integer = bi.PixelHeight
                        ' The stride assumes 4 bytes per pixel. Example: 1000 by 800 pixels gives
                        ' a stride of 4000 and a buffer of 3,200,000 bytes.
                        Dim rawstride As Integer = (wd * 4)
                        Dim rawImage(rawstride * ht - 1) As Byte
                        bi.CopyPixels(rawImage, rawstride, 0)
                        ' The bitmap is rebuilt at 96 DPI from the same pixels, format and
                        ' palette, so its device-independent size matches its pixel size.
                        bmpToReturn = BitmapSource.Create(wd, ht, DpiBmp, DpiBmp, bi.Format, bi.Palette, rawImage, rawstride)
                    End If
                Catch ex As Exception
                    'oh well
                    If Not IsNothing(bi) Then
                        ' If the rebuild fails for any reason, the original decoded bitmap is used
                        ' as is.
                        bmpToReturn = bi
                    End If
                End Try
                GoTo thisplace
            End If

noPatchPlace:
            If Not IsNothing(bi) Then
                'no need to patch, isn't scaled (but has newer colors/format, unpatched, which is fine)
                bmpToReturn = bi
            End If


thisplace:
            ' When the image could not be decoded, bmpToReturn is still Nothing, and the panel
            ' gets Nothing while MapImagePath already holds the new path.
            MyGraphPanel.MapImage = bmpToReturn

        End If

    End Sub
    Private Sub DeleteFloorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click
        ' Only Yes raises the request; No, Cancel or closing the box leaves the item as it is.
        Dim r As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Campus Map", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNoCancel)
        If r <> MessageBoxResult.Yes Then Exit Sub
        RaiseEvent DeleteRequested(Me)
    End Sub
    Private Sub lbNorth_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lbNorth.SelectionChanged
        ' Closes the north dropdown after a choice, but only once it is loaded.
        If ddbNorth.IsLoaded Then
            ddbNorth.IsOpen = False
        End If
    End Sub

    Private LastDir As String = ""
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DoAfterInit()
    End Sub
    ''' <summary>
    ''' IsNew is set before DoAfterInit, while still inside the constructor, so it is in place
    ''' before any lock logic can read it.
    ''' </summary>
    Public Sub New(ByVal _IsNew As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        IsNew = _IsNew
        DoAfterInit()

    End Sub
    ''' <summary>
    ''' Uses the application object as the data context, creates the initial GraphPanel through a
    ''' binding and points it back at this item. Event handlers are attached later, in Loaded.
    ''' </summary>
    Private Sub DoAfterInit()
        DataContext = Application.Current

        Dim bind As Binding
        Dim instance As New GraphPanel
        bind = New Binding
        bind.Source = instance
        Me.SetBinding(MyGraphPanelProperty, bind)

        MyGraphPanel.ParentCampus = Me
    End Sub
    Private Sub ctxMnuFloorOpts_Closed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ctxMnuFloorOpts.Closed

    End Sub
    ''' <summary>
    ''' Detaches this item's handlers from the current panel, binds a fresh GraphPanel, and attaches
    ''' the handlers to it right away rather than waiting for Loaded.
    ''' </summary>
    Public Sub ApplyNewGraphPanel()
        If Not IsNothing(MyGraphPanel) Then
            RemoveHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            RemoveHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
        End If
        Dim instance As New GraphPanel
        Dim bind As Binding = New Binding
        bind.Source = instance
        Me.SetBinding(MyGraphPanelProperty, bind)
        MyGraphPanel.ParentCampus = Me

        AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
        AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
    End Sub

    ''' <summary>
    ''' A new worker is created on each GetInitialLockedStatus call.
    ''' </summary>
    Private WithEvents bwGetLockStatus As System.ComponentModel.BackgroundWorker
    Private Sub bwGetLockStatus_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        ' Runs on a background thread, and its return value becomes e.Result for the completion
        ' handler.
        e.Result = GlobalFunctions.CurrentProjectData.GetCampusLockStatus()
    End Sub
    Private Sub bwGetLockStatus_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        ' This runs on the thread that started the worker. If the fetch threw, LockStatus is left
        ' as it is.
        If IsNothing(e.Error) = False Then Return
        LockStatus = e.Result
    End Sub
    ''' <summary>
    ''' An existing campus fetches its lock asynchronously, so LockStatus stays as it is until the
    ''' fetch completes.
    ''' </summary>
    Public Sub GetInitialLockedStatus()
        If IsNew Then
            'none set for new campus
        Else
            bwGetLockStatus = New System.ComponentModel.BackgroundWorker
            bwGetLockStatus.RunWorkerAsync()
        End If
    End Sub

End Class
