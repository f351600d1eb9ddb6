' Represents one campus map in a WPF toolbox and owns the GraphPanel that edits it. The panel is
' exposed through a dependency property, and its undo/redo, map-image and saved-state events all
' mark the campus unsaved. When change monitoring is on, going unsaved asks CurrentProjectData to
' lock the campus, and going saved stops the lock-renewal timer. Lock information arrives from a
' BackgroundWorker or from RefreshLockedStatus and is applied in LockStatus_Changed, which sets
' the lock icon, tooltip and CanSelect, and deselects the item when another user holds the lock.
' The item also picks a map image through a custom file dialog and rescales it to 96 dpi before
' giving it to the panel.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports WpfCustomFileDialog
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Media.Imaging
Imports System.IO

Public Class CampusMapToolBoxItem


    ''' <summary>
    ''' Its change callback, LockStatus_Changed, drives the lock icon, tooltip and selectability, so
    ''' assign LockStatus rather than touching those controls directly.
    ''' </summary>
    Public Shared LockStatusProperty As DependencyProperty = _
        DependencyProperty.Register("LockStatus", GetType(RENTETORWebService.LockStatus), GetType(CampusMapToolBoxItem), New PropertyMetadata(Nothing, AddressOf LockStatus_Changed))

    ''' <summary>
    ''' Defaults to True and is set to False only by LockStatus_Changed when another user holds the
    ''' lock; MouseUp and the IsSelected setter both check it.
    ''' </summary>
    Public Shared CanSelectProperty As DependencyProperty = _
        DependencyProperty.Register("CanSelect", GetType(Boolean), GetType(CampusMapToolBoxItem), New PropertyMetadata(True))


    Public Shared MapIDProperty As DependencyProperty = _
        DependencyProperty.Register("MapID", GetType(Integer), GetType(CampusMapToolBoxItem), New PropertyMetadata(0))


    ''' <summary>
    ''' Registered with no metadata, so it stays Nothing until DoAfterInit binds a panel to it.
    ''' </summary>
    Public Shared MyGraphPanelProperty As DependencyProperty = _
        DependencyProperty.Register("MyGraphPanel", GetType(GraphPanel), GetType(CampusMapToolBoxItem))


    Public Event Selected(sender As CampusMapToolBoxItem)
    Public Event DeleteRequested(sender As CampusMapToolBoxItem)

    ''' <summary>
    ''' Nothing means no baseline yet. The first locked status sets it, and RefreshLockedStatus
    ''' compares against it to decide whether another user's save needs reloading.
    ''' </summary>
    Private LastSavedDate As Date = Nothing

    Private WithEvents LockedUpdateTimer As New DispatcherTimer
    Private WithEvents bwGetLockStatus As BackgroundWorker
    ''' <summary>
    ''' New maps skip both lock acquisition in IsCampusSaved and the initial lock-status fetch.
    ''' </summary>
    Public IsNew As Boolean = False
    ''' <summary>
    ''' These two flags are set by RaiseEventIsSavedChanged and are both cleared whenever
    ''' IsCampusSaved is set to True.
    ''' </summary>
    Private isPropertyPendingSave As Boolean = False
    Private isGraphPendingSave As Boolean = False

#Region "Event Handlers"

#Region "Initializer"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Call DoAfterInit()

    End Sub

    Public Sub New(_IsNew As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        IsNew = _IsNew
        Call DoAfterInit()

    End Sub

    ''' <summary>
    ''' The Binding has a Source and no Path, so MyGraphPanel resolves to the new panel itself.
    ''' ParentCampus gives the panel a back-reference to this item. Event handlers are attached
    ''' later, in Loaded, not here.
    ''' </summary>
    Private Sub DoAfterInit()
        Me.DataContext = Application.Current
        Dim this_gp As New GraphPanel
        Dim gpBinding As New Binding
        gpBinding.Source = this_gp
        Call SetBinding(CampusMapToolBoxItem.MyGraphPanelProperty, gpBinding)
        MyGraphPanel.ParentCampus = Me
    End Sub

#End Region

#Region "Control Events"

    Private Sub ctxMnuFloorOpts_Closed(sender As Object, e As RoutedEventArgs) Handles ctxMnuFloorOpts.Closed

    End Sub

    ''' <summary>
    ''' Handlers are removed from the old panel first so that its events can no longer mark this
    ''' item unsaved once it is replaced.
    ''' </summary>
    Public Sub ApplyNewGraphPanel()
        If Not IsNothing(MyGraphPanel) Then
            RemoveHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
            RemoveHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
            RemoveHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
        End If

        Dim this_gp As New GraphPanel
        Dim gpBinding As New Binding
        gpBinding.Source = this_gp
        Call SetBinding(CampusMapToolBoxItem.MyGraphPanelProperty, gpBinding)
        MyGraphPanel.ParentCampus = Me
        AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
        AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
        AddHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
    End Sub

#End Region

#Region "Loaded"

    Private Sub CampusMapToolBoxItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Shows the content of lbNorth's selected item as the drop-down button's text.
        Dim b As New Binding("SelectedItem.Content")
        b.Source = lbNorth
        txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, b)

        AddHandler MyGraphPanel.EnableDisableUndoRedoFeature, AddressOf GraphPanel_EnableDisableUndoRedoFeature
        AddHandler MyGraphPanel.MapImageChanged, AddressOf GraphPanel_MapImageChanged
        AddHandler MyGraphPanel.IsSavedChanged, AddressOf GraphPanel_IsSavedChanged
    End Sub

#End Region

#Region "Floor Selection"

    ''' <summary>
    ''' A right-click is always marked handled. When the item is selectable, a right-click opens the
    ''' options toggle and any other button selects it. When it is not selectable, other buttons are
    ''' left unhandled.
    ''' </summary>
    Private Sub CampusMapToolBoxItem_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        If Not Me.CanSelect Then
            If e.ChangedButton = MouseButton.Right Then
                e.Handled = True
                Exit Sub
            End If
        Else
            If e.ChangedButton = MouseButton.Right Then
                e.Handled = True
                btnShowFloorOpts.IsChecked = True
            Else
                Me.IsSelected = True
            End If
        End If
    End Sub

#End Region

#Region "Open Map Image"

    Private LastDir As String = ""
    ''' <summary>
    ''' Focusing the text box shows the image-size warning first and passes ShowOpenImageDialog as
    ''' the action to run from it.
    ''' </summary>
    Private Sub TextBox1_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus
        HomeWindow2.Instance.ShowChildWindow_ImgSizeWarn(New System.Action(AddressOf ShowOpenImageDialog))
    End Sub

    ''' <summary>
    ''' The global IsOpenFileDialogOpen flag is true only while the modal dialog is showing. The
    ''' last chosen folder is reused as the start folder, falling back to DefaultMapImagesDir when
    ''' none has been picked yet.
    ''' </summary>
    Private Sub ShowOpenImageDialog()
        GlobalFunctions.IsOpenFileDialogOpen = True
        Me.ctxMnuFloorOpts.IsOpen = False
        Dim openFileDialog = New OpenFileDialog(Of OpenImageWindow)()
        openFileDialog.Filter = OpenFileDialogFilter_Images
        openFileDialog.Multiselect = False
        openFileDialog.Title = "Select A Map Image"
        openFileDialog.FileDlgStartLocation = WpfCustomFileDialog.AddonWindowLocation.RightTop
        openFileDialog.FileDlgDefaultViewMode = NativeMethods.FolderViewMode.FVM_TILE
        openFileDialog.FileDlgOkCaption = "&Select"
        openFileDialog.FileDlgEnableOkBtn = False

        If String.IsNullOrEmpty(LastDir) Then
            openFileDialog.InitialDirectory = DefaultMapImagesDir
        Else
            openFileDialog.InitialDirectory = LastDir
        End If

        openFileDialog.RestoreDirectory = True
        openFileDialog.SetPlaces("c:\", Fix(CSIDL.CSIDL_DRIVES), Fix(CSIDL.CSIDL_FAVORITES), Fix(CSIDL.CSIDL_COMMON_DESKTOPDIRECTORY), Fix(CSIDL.CSIDL_MYPICTURES))

        Dim res = openFileDialog.ShowDialog()
        GlobalFunctions.IsOpenFileDialogOpen = False
        ' On OK, MapImagePath is set before the image is loaded, so the path is recorded even if
        ' loading returns Nothing.
        If res Then
            LastDir = IO.Path.GetDirectoryName(openFileDialog.FileName)
            Me.TextBox1.Text = IO.Path.GetFileName(openFileDialog.FileName)

            Dim PathToImageFile As String = openFileDialog.FileName
            Me.MyGraphPanel.MapImagePath = PathToImageFile
            Dim bs As BitmapSource = Nothing
            Dim img As BitmapImage = Imaging.ImagePathToBitmapImage(PathToImageFile)

            If Not IsNothing(img) Then
                ' WPF Width and Height are in 96-dpi units. A tolerance of 2 catches any image
                ' whose dpi is not 96. For example, a 1000-pixel-wide image at 72 dpi has Width
                ' 1333.3, a difference of 333, so it is rebuilt at 96 dpi; at 96 dpi Width is 1000
                ' and the original image is kept.
                If img.Height < img.PixelHeight OrElse img.Height - img.PixelHeight > 2 OrElse img.Width < img.PixelWidth _
                    OrElse img.Width - img.PixelWidth > 2 Then
                    Try
                        If Not IsNothing(img) Then
                            Dim vDpi As Double = 96
                            Dim hDpi As Double = 96

                            Dim width As Integer = img.PixelWidth
                            Dim height As Integer = img.PixelHeight
                            ' A fixed 4 bytes per pixel is used for the copy buffer. If CopyPixels
                            ' or Create throws, the Catch falls back to the unconverted image.
                            Dim stride As Integer = width * 4 ' 4 bytes per pixel
                            Dim pixelData(stride * height - 1) As Byte
                            img.CopyPixels(pixelData, stride, 0)
                            bs = BitmapSource.Create(width, height, hDpi, vDpi, img.Format, img.Palette, pixelData, stride)
                        End If


                    Catch ex As Exception
                        If Not IsNothing(img) Then
                            bs = img
                        End If
                    End Try

                Else
                    If Not IsNothing(img) Then
                        bs = img
                    End If
                End If
            End If
            ' bs stays Nothing when the file could not be loaded, which clears the panel's map
            ' image.
            MyGraphPanel.MapImage = bs
        End If

    End Sub

#End Region

#Region "NYI"

    ''' <summary>
    ''' Only Yes raises DeleteRequested; No and Cancel do nothing.
    ''' </summary>
    Private Sub DeleteFloorToolStripMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click
        If MessageBoxResult.Yes = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Campus Map", MessageBoxButtonEx.YesNoCancel) Then
            RaiseEvent DeleteRequested(Me)
        End If
    End Sub

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' -1 is the default until a database id is assigned.
    ''' </summary>
    Public Property DataBaseId As Integer = -1

#Region "CampusText"

    ''' <summary>
    ''' Closes the drop-down after a choice. The IsLoaded check skips this while the control is not
    ''' yet loaded.
    ''' </summary>
    Private Sub lbNorth_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbNorth.SelectionChanged
        If Me.ddbNorth.IsLoaded Then
            Me.ddbNorth.IsOpen = False
        End If
    End Sub

#End Region

#Region "Can User Edit"
    Private _IsCampusSaved As Boolean = True
    ''' <summary>
    ''' Setting True always clears both pending flags, even when monitoring is off. The stored value
    ''' only changes when DoMonitorBuildingFloorChanges is on and the value actually differs. Going
    ''' unsaved requests a lock unless a lock is already held by anyone or the map is new; going
    ''' saved stops the renewal timer.
    ''' </summary>
    Public Property IsCampusSaved As Boolean
        Get
            Return Me._IsCampusSaved
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                isPropertyPendingSave = False
                isGraphPendingSave = False
            End If
            If GlobalFunctions.DoMonitorBuildingFloorChanges AndAlso Me._IsCampusSaved <> value Then
                Me._IsCampusSaved = value
                If Not Me._IsCampusSaved Then
                    If (IsNothing(Me.LockStatus) OrElse Not Me.LockStatus.IsLocked) AndAlso Not IsNew Then
                        GlobalFunctions.CurrentProjectData.LockCampus(Me)
                    End If
                Else
                    Stop_LockedUpdateTimer()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any change in undo/redo availability counts as an edit; the two flags themselves are
    ''' ignored.
    ''' </summary>
    Private Sub GraphPanel_EnableDisableUndoRedoFeature(CanUndo As Boolean, CanRedo As Boolean)
        IsCampusSaved = False
    End Sub

    Private Sub GraphPanel_MapImageChanged()
        IsCampusSaved = False
    End Sub


    ''' <summary>
    ''' Returns False only when a lock exists and belongs to a different user id. No lock
    ''' information, or an unlocked status, allows editing.
    ''' </summary>
    Public ReadOnly Property CanCurrentUserEdit As Boolean
        Get
            If Not IsNothing(LockStatus) AndAlso LockStatus.IsLocked AndAlso LockStatus.LockedById <> UserInfo.id Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Saved is not read. FromProperty only chooses which pending flag to set, and the campus is
    ''' then marked unsaved. Nothing happens when monitoring is off.
    ''' </summary>
    Private Sub RaiseEventIsSavedChanged(Saved As Boolean, FromProperty As Boolean)
        If DoMonitorBuildingFloorChanges Then
            If FromProperty Then
                isPropertyPendingSave = True
            Else
                isGraphPendingSave = True
            End If
            IsCampusSaved = False
        End If
    End Sub

#End Region

#End Region

#Region "LockState"

    ''' <summary>
    ''' Renews the lock on every tick, but only while the current user is the holder.
    ''' </summary>
    Private Sub LockedUpdateTimer_Tick(sender As Object, e As EventArgs) Handles LockedUpdateTimer.Tick
        If Not IsNothing(Me.LockStatus) AndAlso Me.LockStatus.IsLocked AndAlso Me.LockStatus.LockedById = UserInfo.id Then
            GlobalFunctions.CurrentProjectData.LockCampus(Me)
        End If
    End Sub

    ''' <summary>
    ''' The IsEnabled check keeps repeated calls from restarting the 5-minute interval.
    ''' </summary>
    Public Sub Start_LockedUpdateTimer()
        If Not Me.LockedUpdateTimer.IsEnabled Then
            Me.LockedUpdateTimer.Interval = TimeSpan.FromMinutes(5)
            Me.LockedUpdateTimer.Start()
        End If
    End Sub

    Public Sub Stop_LockedUpdateTimer()
        Me.LockedUpdateTimer.Stop()
    End Sub

    ''' <summary>
    ''' Reloads the map only when another user's lock has just been released and the server's
    ''' LastUpdated is strictly later than the baseline. For example, 200 seconds later gives Secs
    ''' 200 and triggers a reload, while equal times give 0 and skip it. The baseline is reset first
    ''' so the next locked status sets a new one, and LockStatus is assigned last, after any reload.
    ''' </summary>
    Public Sub RefreshLockedStatus(ls As RENTETORWebService.LockStatus)
        Dim DoUpdateMap As Boolean = False
        If Not IsNothing(ls) AndAlso Not ls.IsLocked AndAlso Not IsNothing(Me.LockStatus) AndAlso Me.LockStatus.IsLocked AndAlso
            Me.LockStatus.LockedById <> UserInfo.id AndAlso Me.LastSavedDate <> Nothing Then
            Dim Secs As Integer = DateDiff(DateInterval.Second, Me.LastSavedDate, ls.LastUpdated)
            If Secs >= 0 AndAlso Secs <> 0 Then
                DoUpdateMap = True
            End If
        End If
        If DoUpdateMap Then
            Me.LastSavedDate = Nothing
            GlobalFunctions.CurrentProjectData.LoadUpdatedCampus(Me)
        End If

        Me.LockStatus = ls
    End Sub

    Public Property LockStatus As RENTETORWebService.LockStatus
        Get
            Return GetValue(LockStatusProperty)
        End Get
        Set(value As RENTETORWebService.LockStatus)
            SetValue(LockStatusProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing, an unlocked status, or a lock held by the current user all hide the icon and allow
    ''' selection. A lock held by another user shows who holds it, blocks selection, and, if the
    ''' item is selected, records it in ForceClosedCampus and notifies the home window before
    ''' deselecting it.
    ''' </summary>
    Private Shared Sub LockStatus_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim this = CType(o, CampusMapToolBoxItem)
        If IsNothing(e.NewValue) Then
            this.imgLock.Visibility = Windows.Visibility.Collapsed
            this.CanSelect = True
            this.ToolTip = Nothing
        Else
            Dim ls As RENTETORWebService.LockStatus = e.NewValue
            If ls.IsLocked Then
                ' The baseline is captured only once, from the first locked status seen while
                ' LastSavedDate is Nothing.
                If this.LastSavedDate = Nothing Then
                    this.LastSavedDate = ls.LastUpdated
                End If
                If ls.LockedById <> UserInfo.id Then
                    this.ToolTip = "'Campus Map' is locked for editing." & vbCrLf & _
                        "Locked By:  " & ls.LockedByName & vbCrLf & _
                        "Locked Date:  " & ls.LockedAsOf.ToString
                    this.imgLock.Visibility = Windows.Visibility.Visible
                    this.CanSelect = False
                    If this.IsSelected Then
                        ForceClosedCampus = this
                        HomeWindow2.Instance.XPanderPanel1_CampusMapSelected(Nothing)
                    End If
                    this.IsSelected = False
                Else
                    this.ToolTip = Nothing
                    this.imgLock.Visibility = Windows.Visibility.Collapsed
                    this.CanSelect = True
                End If
            Else
                this.ToolTip = Nothing
                this.imgLock.Visibility = Windows.Visibility.Collapsed
                this.CanSelect = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. The result is applied in RunWorkerCompleted, which runs on the
    ''' thread that started the worker.
    ''' </summary>
    Private Sub bwGetLockStatus_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwGetLockStatus.DoWork
        e.Result = GlobalFunctions.CurrentProjectData.GetCampusLockStatus()
    End Sub

    Private Sub bwGetLockStatus_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwGetLockStatus.RunWorkerCompleted
        ' On error, LockStatus is left unchanged.
        If IsNothing(e.Error) Then
            Me.LockStatus = e.Result
        End If
    End Sub

    ''' <summary>
    ''' A new worker is created for each call, so earlier workers are not reused.
    ''' </summary>
    Public Sub GetInitialLockedStatus()
        If Not Me.IsNew Then
            Me.bwGetLockStatus = New BackgroundWorker
            Me.bwGetLockStatus.RunWorkerAsync()
        End If
    End Sub

#End Region

#Region "Set Selected"

    Private _IsSelected As Boolean = False
    ''' <summary>
    ''' The value is always stored. The highlight and the Selected event appear only when setting
    ''' True while CanSelect is True, and setting True again raises Selected again. Setting False
    ''' clears the highlight without raising any event.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return Me._IsSelected
        End Get
        Set(value As Boolean)
            Me._IsSelected = value
            If value AndAlso Me.CanSelect Then
                '#D0E5FF
                '#7D9FD8
                Me.SelectedBorder.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                Me.SelectedBorder.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))
                RaiseEvent Selected(Me)
            Else
                Me.SelectedBorder.Background = Brushes.Transparent
                Me.SelectedBorder.BorderBrush = Brushes.Transparent
            End If
        End Set
    End Property

#End Region

#Region "CanSelect"

    Public Property CanSelect As Boolean
        Get
            Return GetValue(CampusMapToolBoxItem.CanSelectProperty)
        End Get
        Set(value As Boolean)
            SetValue(CampusMapToolBoxItem.CanSelectProperty, value)
        End Set
    End Property

#End Region

#Region "MapID"

    Public Property MapID As Integer
        Get
            Return GetValue(CampusMapToolBoxItem.MapIDProperty)
        End Get
        Set(value As Integer)
            SetValue(CampusMapToolBoxItem.MapIDProperty, value)
        End Set
    End Property

#End Region

#Region "IGraphPanel Implementation"

    ''' <summary>
    ''' Backed by the binding set in DoAfterInit or ApplyNewGraphPanel.
    ''' </summary>
    Public Property MyGraphPanel As GraphPanel
        Get
            Return GetValue(CampusMapToolBoxItem.MyGraphPanelProperty)
        End Get
        Set(value As GraphPanel)
            SetValue(CampusMapToolBoxItem.MyGraphPanelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Routed with FromProperty True, so it marks a property change as pending.
    ''' </summary>
    Private Sub GraphPanel_IsSavedChanged(IsSaved As Boolean)
        RaiseEventIsSavedChanged(IsSaved, True)
    End Sub


#End Region

End Class
