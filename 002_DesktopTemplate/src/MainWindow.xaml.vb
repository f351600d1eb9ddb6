' Drives a touch-screen wayfinding window: it loads destination groups from an API, lets the user
' browse and search destinations in pages of six, and asks for a path from the chosen kiosk to the
' selected destination. A BackgroundWorker runs a connection test off the UI thread, and its
' completion starts the data requests. Search text and group choice rebuild
' GlobalVars.Destinations from GlobalVars.Destinations_Full, and a filtered CollectionViewSource
' then shows only the current page. Separately, a DispatcherTimer rotates six header controls
' through a TransitionBox, and five quick taps on a border open an exit prompt.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Class MainWindow
    ''' <summary>
    ''' Reused on each reload: ReloadData replaces it with a fresh worker, and the WithEvents
    ''' Handles clauses attach to the new instance.
    ''' </summary>
    Private WithEvents bwGetDests As BackgroundWorker

    Private BannerLines As New List(Of String)

    Private view As CollectionViewSource

    ''' <summary>
    ''' Page size used by every paging calculation, the filter and the arrow-key navigation.
    ''' </summary>
    Private itemPerPage As Integer = 6

    Private SelectNext As String = ""

    ''' <summary>
    ''' Backing fields for the currentPageIndex and totalPage properties; set them through the
    ''' properties so the page indicator text stays current.
    ''' </summary>
    Private _currentPageIndex As Integer = 0
    Private _totalPage As Integer = 0

    ''' <summary>
    ''' Makes InitDestListPaging build the view only once; later calls just recompute the pages.
    ''' </summary>
    Private HasAlreadyInited As Boolean = False
    ''' <summary>
    ''' Index in GlobalVars.Destinations of the last item accepted on the current page, written by
    ''' view_Filter.
    ''' </summary>
    Private lastIdxOnPage As Integer = -1

    Public Shared Property Instance As MainWindow

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        StopBannerTimer()
    End Sub


    ''' <summary>
    ''' Only the first window constructed becomes the shared Instance. The hc1 Loaded handler starts
    ''' the first banner display.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        txtPageIndicator.Text = ""
        If IsNothing(Instance) Then
            Instance = Me
        End If
        AddHandler hc1.Loaded, AddressOf hc1_Loaded
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Every OSK_Button inside each row of the osk panel gets the same click handler, so key
        ' behaviour depends only on the button's Text.
        ListView_Dests.Items.Clear()
        lbKiosks.Items.Clear()
        For Each mainButtonRow As Object In osk.Children
            For Each mainButtonRowButton As OSK_Button In mainButtonRow.Children
                AddHandler mainButtonRowButton.Clicked, AddressOf OSK_Button_Clicked
            Next
        Next

        ' Switches are matched case-insensitively by prefix, and the value is everything after the
        ' first '=', so "/projectname=North=Wing" gives "North=Wing".
        For Each arg As String In GlobalVars.CommandLineArgs
            If arg.ToLower.StartsWith("/projectuniqueid=") Then
                Dim startIdx As Integer = arg.IndexOf("=")
                ApiVars.ProjectUniqueId = arg.Substring(startIdx + 1)
            ElseIf arg.ToLower.StartsWith("/projectname=") Then
                Dim startIdx As Integer = arg.IndexOf("=")
                Dim name As String = arg.Substring(startIdx + 1)
                SetProjectName(name)
            End If
        Next

        ' The busy overlay stays up while the connection test runs on the worker thread.
        ShowBusy("LoadingcrlfPlease Wait")
        bwGetDests = New BackgroundWorker
        bwGetDests.RunWorkerAsync()


        StartBannerTimer()
    End Sub

    ''' <summary>
    ''' Only headers hc1, hc3 and hc5 get the project name as their banner text.
    ''' </summary>
    Public Sub SetProjectName(pName As String)
        hc1.BannerText = pName
        hc3.BannerText = pName
        hc5.BannerText = pName
    End Sub
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
    Private Sub bwGetDests_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwGetDests.DoWork
        ' Runs on the worker thread, so nothing here may touch UI elements.
        ApiHelper.Api.ConnectionTest()
    End Sub

    ''' <summary>
    ''' Raised on the thread that started the worker, here the UI thread. The two requests are
    ''' started asynchronously and are not awaited here.
    ''' </summary>
    Private Sub bwGetDests_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwGetDests.RunWorkerCompleted
        ApiHelper.Api.GetGroupedDestinationsAndPoiAsync(ApiVars.ProjectUniqueId, "0", True)
        ApiHelper.Api.GetMapImageUrlsAsync(ApiVars.ProjectUniqueId)
    End Sub

    ''' <summary>
    ''' Callable from any thread: off the UI thread it re-enters itself synchronously through
    ''' Dispatcher.Invoke and then returns.
    ''' </summary>
    Public Sub ReloadData()
        If Me.Dispatcher.CheckAccess() = False Then
            Dim ea As New Action(Sub()
                                     ReloadData()
                                 End Sub)
            Me.Dispatcher.Invoke(ea)
            Exit Sub
        End If

        ShowBusy("LoadingcrlfPlease Wait")

        ' Clears the search, the directions and both destination lists, then refreshes the view so
        ' the page empties before new data arrives.
        txtSearch.Clear()
        ListBox_Directions.ItemsSource = Nothing
        GlobalVars.Destinations_Full.Clear()
        GlobalVars.Destinations.Clear()
        Me.UpdateCurrentPage()

        ' Hides the map and its start markers until data is loaded again.
        GraphPanel1.isFirstTime = True
        GraphPanel1.Opacity = 0
        GraphPanel1.sFlag.Visibility = Visibility.Hidden
        DirectCast(GraphPanel1.MapBalloonStart, UIElement).Visibility = Visibility.Hidden

        bwGetDests = New BackgroundWorker
        bwGetDests.RunWorkerAsync()
    End Sub

#Region "List View Paging"
    ''' <summary>
    ''' Both setters rewrite the indicator from the other value, so setting either one keeps the
    ''' text consistent. The index is zero-based and is shown plus one.
    ''' </summary>
    Private Property currentPageIndex() As Integer
        Set(value As Integer)
            _currentPageIndex = value
            txtPageIndicator.Text = "Page " & CStr(value + 1) & " of " & CStr(totalPage)
        End Set
        Get
            Return _currentPageIndex
        End Get
    End Property
    Private Property totalPage() As Integer
        Set(value As Integer)
            _totalPage = value
            txtPageIndicator.Text = "Page " & CStr(currentPageIndex + 1) & " of " & CStr(value)
        End Set
        Get
            Return _totalPage
        End Get
    End Property

    ''' <summary>
    ''' Needs the ListView to be loaded and the destination list to exist; otherwise it does nothing
    ''' and can be called again later.
    ''' </summary>
    Public Sub InitDestListPaging()
        If Not IsNothing(ListView_Dests) AndAlso ListView_Dests.IsLoaded AndAlso Not IsNothing(GlobalVars.Destinations) Then
            If HasAlreadyInited Then
                Me.UpdateDestListPaging()
                Exit Sub
            End If
            HasAlreadyInited = True

            Dim iCount As Integer = GlobalVars.Destinations.Count

            view = New CollectionViewSource()

            ' Ceiling division: 13 items gives 13 \ 6 = 2, and the remainder 1 adds a page, so 3.
            ' With no items totalPage is 0 and the indicator reads "Page 1 of 0".
            totalPage = iCount \ itemPerPage
            If Not ((iCount Mod itemPerPage) = 0) Then
                totalPage = totalPage + 1
            End If

            view.Source = GlobalVars.Destinations
            ' The filter, not the source, decides which items are on the page; the source remains
            ' the whole observable list.
            AddHandler view.Filter, New FilterEventHandler(AddressOf view_Filter)
            ListView_Dests.DataContext = view
            ' The on-screen keyboard is enabled only once the list can be filtered.
            osk.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any change to the destination list resets to the first page and re-runs the filter.
    ''' </summary>
    Public Sub UpdateDestListPaging()
        Dim iCount As Integer = GlobalVars.Destinations.Count
        totalPage = iCount \ itemPerPage
        If Not ((iCount Mod itemPerPage) = 0) Then
            totalPage = totalPage + 1
        End If

        currentPageIndex = 0
        Me.UpdateCurrentPage()
    End Sub

    ''' <summary>
    ''' Accepts an item only if its position in GlobalVars.Destinations lies in [6*page, 6*page+6).
    ''' For page 1 that is indices 6 to 11.
    ''' </summary>
    Private Sub view_Filter(sender As [Object], e As FilterEventArgs)
        Dim indexOfItem As Integer = GlobalVars.Destinations.IndexOf(DirectCast(e.Item, DestinationInfo))
        If indexOfItem >= (itemPerPage * currentPageIndex) AndAlso indexOfItem < (itemPerPage * (currentPageIndex + 1)) Then
            e.Accepted = True

            ' The last visible item is either the sixth row of a full page or the final item of
            ' the last page.
            If (indexOfItem = (itemPerPage * (currentPageIndex + 1)) - 1) OrElse
                (currentPageIndex = (totalPage - 1) AndAlso indexOfItem = GlobalVars.Destinations.Count - 1) Then
                lastIdxOnPage = indexOfItem
            End If
        Else
            e.Accepted = False
        End If
    End Sub

    ''' <summary>
    ''' Wraps around: going back from page 0 lands on the last page. NextPage wraps from the last
    ''' page to page 0.
    ''' </summary>
    Private Sub PrevPage()
        If currentPageIndex > 0 Then
            currentPageIndex = currentPageIndex - 1
        Else
            currentPageIndex = totalPage - 1
        End If
        Me.UpdateCurrentPage()
    End Sub

    Private Sub NextPage()
        If currentPageIndex < totalPage - 1 Then
            currentPageIndex = currentPageIndex + 1
        Else
            currentPageIndex = 0
        End If
        Me.UpdateCurrentPage()
    End Sub
    ''' <summary>
    ''' Refresh re-evaluates view_Filter for every item in the source, which is how a page change
    ''' becomes visible.
    ''' </summary>
    Private Sub UpdateCurrentPage()
        If Not IsNothing(ListView_Dests) AndAlso ListView_Dests.IsLoaded AndAlso Not IsNothing(GlobalVars.Destinations) AndAlso Not IsNothing(view) Then
            view.View.Refresh()
        End If
    End Sub
#End Region

    Private Sub ListView_Dests_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles ListView_Dests.PreviewKeyDown
        ' Every key is marked handled, so the ListView's own key navigation never runs; only Up
        ' and Down do anything.
        Dim indexOfItem As Integer = GlobalVars.Destinations.IndexOf(ListView_Dests.SelectedItem)
        e.Handled = True

        If e.Key = Key.Down Then
            ' Moving down from the sixth row, or from the very last item, goes to the next page
            ' (wrapping to the first) and selects its top row.
            If (ListView_Dests.SelectedIndex = itemPerPage - 1) OrElse
                (currentPageIndex = (totalPage - 1) AndAlso indexOfItem = GlobalVars.Destinations.Count - 1) Then
                NextPage()
                ' Lets the refreshed filter apply before the selection index is set on the new
                ' page.
                GlobalVars.DoEvents()
                ListView_Dests.SelectedIndex = 0
            Else
                ListView_Dests.SelectedIndex += 1
            End If
        ElseIf e.Key = Key.Up Then
            If ListView_Dests.SelectedIndex = 0 Then
                PrevPage()
                ' Moving up from the top row selects the bottom row of the previous page. A
                ' partial last page is shorter: with 13 items its single row gives last = 13 mod 6
                ' - 1 = 0.
                Dim last As Integer = itemPerPage - 1
                If currentPageIndex = (totalPage - 1) AndAlso (GlobalVars.Destinations.Count Mod itemPerPage) <> 0 Then
                    last = (GlobalVars.Destinations.Count Mod itemPerPage) - 1
                End If
                GlobalVars.DoEvents()
                ListView_Dests.SelectedIndex = last
            Else
                ListView_Dests.SelectedIndex -= 1
            End If
        End If
    End Sub

#Region "Large Paging buttons"
    ''' <summary>
    ''' Each button Grid holds a normal and a pressed image; toggling every image's visibility swaps
    ''' which one shows.
    ''' </summary>
    Private Sub btnDown_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnDown.MouseDown, btnUp.MouseDown
        Dim btn As Grid = sender
        For Each Img As Image In btn.Children
            Img.Visibility = IIf(Img.Visibility = Windows.Visibility.Visible, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        Next
    End Sub

    ''' <summary>
    ''' Toggling again on release restores the normal image, and the sender picks the direction.
    ''' </summary>
    Private Sub btnDown_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnDown.MouseUp, btnUp.MouseUp
        Dim btn As Grid = sender
        For Each Img As Image In btn.Children
            Img.Visibility = IIf(Img.Visibility = Windows.Visibility.Visible, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        Next

        If sender Is btnDown Then
            NextPage()
        Else
            PrevPage()
        End If
    End Sub
#End Region

#Region "On-Screen Keyboard"
    Private Sub OSK_Button_Clicked(sender As OSK_Button)
        ' Single-character keys append their text; longer texts are commands.
        If sender.Text.Length = 1 Then
            'character
            txtSearch.Text += sender.Text
        Else
            If sender.Text = "Shift" Then
                For Each mainButtonRow As Object In osk.Children
                    For Each mainButtonRowButton As OSK_Button In mainButtonRow.Children
                        ' Only single-letter keys change case; the IsNumeric test leaves digit
                        ' keys alone.
                        If mainButtonRowButton.Text.Length = 1 AndAlso Not IsNumeric(mainButtonRowButton.Text) Then
                            mainButtonRowButton.Text = mainButtonRowButton.Text.ToLower
                        End If
                    Next
                Next
            ElseIf sender.Text = "Bksp" Then
                ' Removes the last character, or clears the box when one or no character is left.
                If txtSearch.Text.Length > 1 Then
                    txtSearch.Text = txtSearch.Text.Substring(0, txtSearch.Text.Length - 1)
                Else
                    txtSearch.Clear()
                End If
            ElseIf sender.Text = "Space" Then
                txtSearch.Text += " "
            ElseIf sender.Text = "Enter" Then
            End If
        End If
        ' Keeps the caret at the end so the next appended character follows the text.
        txtSearch.CaretIndex = txtSearch.Text.Length
    End Sub

    Private Sub btnClearSearch_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnClearSearch.MouseUp
        txtSearch.Clear()
    End Sub
#End Region

#Region "Zoom Controls"
    Private Sub ZoomButtonsControl1_ZoomIn() Handles ZoomButtonsControl1.ZoomIn
        GraphPanel1.ZoomIn()
    End Sub

    Private Sub ZoomButtonsControl1_ZoomOut() Handles ZoomButtonsControl1.ZoomOut
        GraphPanel1.ZoomOut()
    End Sub

    ''' <summary>
    ''' Reset toggles: in Fill mode it zooms to original size, otherwise it fills.
    ''' </summary>
    Private Sub ZoomButtonsControl1_ResetZoom() Handles ZoomButtonsControl1.ResetZoom
        If GraphPanel1.ZoomControl1.Mode = WPFExtensions.Controls.ZoomControlModes.Fill Then
            GraphPanel1.ZoomControl1.ZoomToOriginal()
        Else
            GraphPanel1.ZoomControl1.ZoomToFill()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Every edit rebuilds the visible list from the full list rather than narrowing the current
    ''' one, so deleting characters widens the results again.
    ''' </summary>
    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSearch.TextChanged
        If txtSearch.Text.Length = 0 Then
            GlobalVars.Destinations.Clear()
            For i As Integer = 0 To GlobalVars.Destinations_Full.Count - 1
                GlobalVars.Destinations.Add(GlobalVars.Destinations_Full(i))
            Next
        Else
            ' Case-insensitive match: description or name containing the text, or category
            ' starting with it. "caf" matches a name "Cafe" or a category "Cafeteria".
            Dim searchText As String = txtSearch.Text.ToLower
            Dim Filtered As List(Of DestinationInfo) = GlobalVars.Destinations_Full.Where(
                Function(di)
                    Return di.Description.ToLower.Contains(searchText) OrElse
                        di.name.ToLower.Contains(searchText) OrElse
                        di.Category.ToLower.StartsWith(searchText)
                End Function
                ).ToList

            GlobalVars.Destinations.Clear()
            For i As Integer = 0 To Filtered.Count - 1
                GlobalVars.Destinations.Add(Filtered(i))
            Next
        End If

        ' Always returns to page 0, since the old page may no longer exist.
        Me.UpdateDestListPaging()
    End Sub

    Private Sub ListView_Dests_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListView_Dests.SelectionChanged
        ' Any selection change clears the old directions, and the path is hidden when nothing new
        ' is selected.
        ListBox_Directions.ItemsSource = Nothing
        If (e.AddedItems.Count = 0) Then
            GraphPanel1.HidePath(True)
        Else
            GraphPanel1.HidePath(False)
        End If

        If e.AddedItems.Count > 0 Then
            ApiVars.EndingDest = e.AddedItems(0)
            ' Each selected end destination's name is appended; the list is never cleared here.
            ApiVars.GetPathEndDestNames.Add(ApiVars.EndingDest.name)
            Dim endCoord As String = ApiVars.EndingDest.x & "," & ApiVars.EndingDest.y

            ' With a kiosk start set, a path request goes out with both floors and "x,y"
            ' coordinates and the busy overlay is shown. Without one, only the end point is
            ' marked.
            If Not IsNothing(ApiVars.StartingDest) Then
                Dim startCoord As String = ApiVars.StartingDestCoords
                ApiHelper.Api.GetPathAsync(ApiHelper.AuthHeader, ApiVars.ProjectUniqueId, CStr(0), CInt(ApiVars.StartingDest.FloorNumber), startCoord, CInt(ApiVars.EndingDest.FloorNumber), endCoord, False)
                ShowBusy("ProcessingcrlfPlease Wait")
            Else
                GraphPanel1.showEndInfo(endCoord)
            End If

            GraphPanel1.txtStartName.Text = ApiVars.StartingDestName
            GraphPanel1.txtEndName.Text = ApiVars.EndingDest.name
        End If
    End Sub

    ''' <summary>
    ''' Marshals to the UI thread like ReloadData.
    ''' </summary>
    Public Sub ShowBusy(Optional txt As String = "ProcessingcrlfPlease Wait")
        If Me.Dispatcher.CheckAccess() = False Then
            Dim ea As New Action(Sub()
                                     ShowBusy(txt)
                                 End Sub)
            Me.Dispatcher.Invoke(ea)
            Exit Sub
        End If

        ' The text is set only when the overlay is not already showing, so while it is visible the
        ' first message stays even if later calls pass another.
        If Not ProcessingControl1.Visibility = Windows.Visibility.Visible Then
            ProcessingControl1._Text = txt
        End If

        ProcessingControl1.Visibility = Windows.Visibility.Visible
        ProcessingControl1._IsSpinning = True
    End Sub

    ''' <summary>
    ''' Does not switch to the UI thread, so it must be called from the UI thread.
    ''' </summary>
    Public Sub HideBusy()
        ProcessingControl1._IsSpinning = False
        ProcessingControl1.Visibility = Windows.Visibility.Hidden
    End Sub

#Region "Banner"
    ''' <summary>
    ''' Each tick advances the banner by one header, at most every ten seconds.
    ''' </summary>
    Private WithEvents BannerTimer As New System.Windows.Threading.DispatcherTimer
    Private Sub StartBannerTimer()
        BannerTimer.Interval = TimeSpan.FromSeconds(10)
        BannerTimer.Start()
    End Sub
    Private Sub StopBannerTimer()
        BannerTimer.Stop()
    End Sub

    Private Sub TransitionBox_TransitionBeginning(sender As Object, e As Transitionals.Controls.TransitionEventArgs) Handles TransitionBox.TransitionBeginning
    End Sub

    ''' <summary>
    ''' Once a rotation has happened, the header that just left is returned to InvisibleGrid.
    ''' prevIdx wraps 1 back to 6.
    ''' </summary>
    Private Sub TransitionBox_TransitionEnded(sender As Object, e As Transitionals.Controls.TransitionEventArgs) Handles TransitionBox.TransitionEnded
        ' The first display of hc1 does not count as a rotation, so hc6, which is still in
        ' InvisibleGrid, is not added to it a second time.
        If HasHeaderRotated = True Then
            Dim prevIdx As Integer = idx - 1
            If prevIdx < 1 Then
                prevIdx = 6
            End If
            Select Case prevIdx
                Case (1)
                    InvisibleGrid.Children.Add(hc1)
                Case (2)
                    InvisibleGrid.Children.Add(hc2)
                Case (3)
                    InvisibleGrid.Children.Add(hc3)
                Case (4)
                    InvisibleGrid.Children.Add(hc4)
                Case (5)
                    InvisibleGrid.Children.Add(hc5)
                Case (6)
                    InvisibleGrid.Children.Add(hc6)
            End Select
            ' Allows the next tick to start another rotation.
            hasLastTransitionEnded = True
        End If
    End Sub
    Private WithEvents bwTrans As BackgroundWorker
    Private idx As Integer = 1
    Private HasHeaderRotated As Boolean = False

    Private Sub BannerTimer_Tick(sender As Object, e As EventArgs) Handles BannerTimer.Tick
        ' Skips the tick while a transition is still running, so headers are never moved
        ' mid-transition.
        If hasLastTransitionEnded Then
            hasLastTransitionEnded = False
            HasHeaderRotated = True

            ' Cycles idx 1 to 6 and wraps back to 1.
            idx += 1
            If idx > 6 Then
                idx = 1
            End If
            Select Case idx
                Case (1)
                    ' A WPF element can have only one logical parent, so the header must leave
                    ' InvisibleGrid before it becomes the TransitionBox content.
                    InvisibleGrid.Children.Remove(hc1)
                    TransitionBox.Content = hc1
                    Exit Select
                Case (2)
                    InvisibleGrid.Children.Remove(hc2)
                    TransitionBox.Content = hc2
                    Exit Select
                Case (3)
                    InvisibleGrid.Children.Remove(hc3)
                    TransitionBox.Content = hc3
                    Exit Select
                Case (4)
                    InvisibleGrid.Children.Remove(hc4)
                    TransitionBox.Content = hc4
                    Exit Select
                Case (5)
                    InvisibleGrid.Children.Remove(hc5)
                    TransitionBox.Content = hc5
                    Exit Select
                Case (6)
                    InvisibleGrid.Children.Remove(hc6)
                    TransitionBox.Content = hc6
                    Exit Select
                Case Else
            End Select
        End If
    End Sub


    Private hasLastTransitionEnded As Boolean = True
    ''' <summary>
    ''' One-shot handler: it detaches itself, then waits half a second on a worker thread before
    ''' showing hc1.
    ''' </summary>
    Private Sub hc1_Loaded(sender As Object, e As RoutedEventArgs)
        RemoveHandler hc1.Loaded, AddressOf hc1_Loaded
        bwTrans = New BackgroundWorker
        bwTrans.RunWorkerAsync()
    End Sub

    Private Sub bwTrans_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwTrans.DoWork
        System.Threading.Thread.Sleep(500)
    End Sub
    ''' <summary>
    ''' Runs on the UI thread and puts the first header into the TransitionBox using the same
    ''' detach-then-assign order as the tick.
    ''' </summary>
    Private Sub bwTrans_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwTrans.RunWorkerCompleted
        InvisibleGrid.Children.Remove(hc1)
        TransitionBox.Content = hc1
    End Sub

#End Region

#Region "Close Button"
    Private WithEvents tmrClose As New System.Windows.Threading.DispatcherTimer
    Private CloseTapCount As Integer = 0
    ''' <summary>
    ''' Taps on images inside the border are ignored. Each other tap restarts a two-second window,
    ''' and the fifth tap asks whether to exit.
    ''' </summary>
    Private Sub ClippingBorder2_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles ClippingBorder2.PreviewMouseUp
        If TypeOf e.OriginalSource Is Image Then Exit Sub
        tmrClose.Stop()
        CloseTapCount += 1
        If CloseTapCount < 5 Then
            tmrClose.Interval = TimeSpan.FromSeconds(2)
            tmrClose.Start()
        Else
            If MessageBox.Show("Do you want to close this application?", "Exit App", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                Me.Close()
            Else
                ' Any answer other than Yes starts the tap count over.
                CloseTapCount = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' If no tap arrives within two seconds, the count resets, so all five taps must come in quick
    ''' succession.
    ''' </summary>
    Private Sub tmrClose_Tick(sender As Object, e As EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        CloseTapCount = 0
    End Sub
#End Region

    Private Sub btnGroup_Click(sender As Object, e As RoutedEventArgs)
        ' The group name comes from the clicked element's DataContext and must match a group in
        ' ApiVars.Groups; FirstOrDefault gives Nothing if none matches.
        Dim groupName As String = CStr(sender.DataContext)
        txtSelectedGroup.Text = "Group: " + groupName

        Dim groupDests As List(Of DestinationInfo) = (From grp As DestinationGroup In ApiVars.Groups
                                                      Where grp.Name = groupName
                                                      ).FirstOrDefault.Dests
        GlobalVars.Destinations_Full.Clear()
        For i As Integer = 0 To groupDests.Count - 1
            'dont add the kiosk (start dest)
            If groupDests(i) IsNot ApiVars.StartingDest Then
                GlobalVars.Destinations_Full.Add(groupDests(i))
            End If
        Next

        ' Reapplies the current search text to the new group with the same rules as
        ' txtSearch_TextChanged.
        If txtSearch.Text.Length = 0 Then
            GlobalVars.Destinations.Clear()
            For i As Integer = 0 To GlobalVars.Destinations_Full.Count - 1
                GlobalVars.Destinations.Add(GlobalVars.Destinations_Full(i))
            Next
        Else
            Dim searchText As String = txtSearch.Text.ToLower
            Dim Filtered As List(Of DestinationInfo) = (From di As DestinationInfo In GlobalVars.Destinations_Full
                                                        Where _
                                                        di.Description.ToLower.Contains(searchText) OrElse
                                                        di.name.ToLower.Contains(searchText) OrElse
                                                        di.Category.ToLower.StartsWith(searchText)
                                                        ).ToList

            GlobalVars.Destinations.Clear()
            For i As Integer = 0 To Filtered.Count - 1
                GlobalVars.Destinations.Add(Filtered(i))
            Next
        End If


        ' Shows the destination list and the back button in place of the group list.
        dockDestList.Visibility = Windows.Visibility.Visible
        svDestGroups.Visibility = Windows.Visibility.Collapsed
        btnBackToGroups.Visibility = Windows.Visibility.Visible
        txtSelectedGroup.Visibility = Windows.Visibility.Visible

        Me.UpdateDestListPaging()
    End Sub

    ''' <summary>
    ''' Shows the highlighted back image while the button is pressed.
    ''' </summary>
    Private Sub btnBackToGroups_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles btnBackToGroups.MouseDown
        imgBack.Visibility = Windows.Visibility.Collapsed
        imgBackLight.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Returns to the group list; the destination lists keep their contents.
    ''' </summary>
    Private Sub btnBackToGroups_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles btnBackToGroups.MouseUp
        imgBack.Visibility = Windows.Visibility.Visible
        imgBackLight.Visibility = Windows.Visibility.Collapsed


        dockDestList.Visibility = Windows.Visibility.Collapsed
        svDestGroups.Visibility = Windows.Visibility.Visible
        btnBackToGroups.Visibility = Windows.Visibility.Collapsed
        txtSelectedGroup.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub ChildWin_SelectKiosk_Closing(sender As Object, e As CancelEventArgs) Handles ChildWin_SelectKiosk.Closing
        ' The application cannot run without a start destination, so closing the kiosk picker
        ' without one shuts the main window.
        If IsNothing(ApiVars.StartingDest) Then
            MessageBox.Show("The Kiosk Location Name is not set." & vbCrLf & vbCrLf & "This application will now close", "Application Error", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Close()
        End If
    End Sub

    Private Sub lbKiosks_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles lbKiosks.PreviewMouseUp
        ' Finds the ListBoxItem under the clicked element; clicks outside any item give Nothing
        ' and are ignored.
        Dim lbItem As ListBoxItem = TryCast(ItemsControl.ContainerFromElement(lbKiosks, TryCast(e.OriginalSource, DependencyObject)), ListBoxItem)
        If Not IsNothing(lbItem) Then
            Dim dinfo As DestinationInfo = DirectCast(lbItem.Content, DestinationInfo)
            ApiVars.StartingDestName = dinfo.name
            ApiVars.StartingDest = dinfo
            ' Start coordinates are kept as "x,y", the same format used for the end point of path
            ' requests.
            ApiVars.StartingDestCoords = dinfo.x & "," & dinfo.y
            ChildWin_SelectKiosk.DialogResult = True
        End If
    End Sub

    Private Sub btnSetKiosk_Clicked(sender As OSK_Button) Handles btnSetKiosk.Clicked
        Dim AllDi As IEnumerable(Of DestinationInfo) = ApiVars.Groups.SelectMany(Function(dg) dg.Dests)
        ' IsKiosk is compared as the string "True". If no destination is marked as a kiosk, every
        ' destination is offered instead.
        Dim KioskDests As List(Of DestinationInfo) = AllDi.Where(Function(di) di.IsKiosk = "True").ToList

        If KioskDests.Count = 0 Then
            KioskDests = ApiVars.Groups.SelectMany(Function(dg) dg.Dests).ToList
        End If

        lbKiosks.ItemsSource = KioskDests
        ChildWin_SelectKiosk.Show()

    End Sub

End Class
