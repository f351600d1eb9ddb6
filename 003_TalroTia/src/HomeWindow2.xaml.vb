' Handles the main window's keyboard shortcuts, project saving and shutdown for a floor-plan graph
' editor. The save command, Ctrl+S and closing with unsaved changes all call SaveProject. If a
' save fails, each of them jumps back to its label and tries again for as long as the user answers
' Yes. Key-down sends zoom, undo and redo keys to the visible single-floor graph panel, or else to
' the multi-floor panel. Key-up handles saving, F8 screenshots and releasing Shift. Closing stops
' shared services, unlocks the project and, unless Shift is held, stores the window placement in
' settings.
Imports System
Imports System.Windows.Media.Imaging
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Threading.Thread
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports Xceed.Wpf.Toolkit
Imports WPFExtensions.Tools.MarginInfo
Imports System.Web
Imports System.Runtime.InteropServices
Imports WPFExtensions.Controls
Imports TalroTia.GlobalFunctions
Partial Public Class HomeWindow2
    Inherits System.Windows.Window

#Region "Events"


#End Region

#Region "Containers and other UI initialization"


#End Region

#Region "XmlSerializers and related shared members"

#Region "saving"


#End Region

#Region "Reading"

#End Region

#Region "um"

#End Region


#End Region

#Region "Implementation of objects"

#Region "BuildingsAndFloors_ToolBox objects"

    ''' <summary>
    ''' The key handlers treat a Nothing or not-loaded MyProjectData as "no project" and ignore
    ''' every shortcut after their early checks.
    ''' </summary>
    Public WithEvents MyProjectData As ProjectData
    Private BuildingsAndFloors_ToolBox1 As BuildingsAndFloors_ToolBox
    Private bitmapList As List(Of BitmapSource)

    Private WithEvents bwLoadMultiFloorEditor As BackgroundWorker


#End Region


#Region "Conversions"


#Region "Floors"

#End Region


#End Region

#End Region

#Region "Implementation of Window"


    ''' <summary>
    ''' When the window closes while maximized, this value is written to settings in place of the
    ''' live bounds, so the remembered size is the restored one.
    ''' </summary>
    Private BeforeMaximizedBounds As Rect
#End Region

#Region "Variables"
    Private WithEvents bwStateChanged As BackgroundWorker
#End Region


    Private Shared _Instance As HomeWindow2

    ''' <summary>
    ''' Shared get/set with no checks, so other code reaches the window through whatever instance
    ''' was assigned last.
    ''' </summary>
    Public Shared Property Instance() As HomeWindow2
        Get
            Return _Instance
        End Get
        Set(ByVal value As HomeWindow2)
            _Instance = value
        End Set
    End Property
    Private FloorNumbers As IEnumerable(Of FloorNumberInfo)


#Region "Download Update"
    Private MyDownloadUpdateWindow As DownloadUpdateWindow
#End Region


#Region "User Info"


#End Region

#Region "Dates/Trial Version etc"
#End Region

#Region "DestsWindow"
    Private DestsWindow1 As DestsWindow
    Private WithEvents bwZoomToAgain As BackgroundWorker
#End Region

#Region "Loading and other state"
    Private prevZoomedNode As EllipseControl
#End Region



    ''' <summary>
    ''' On failure, Yes retries through the label and No or Cancel end with nothing saved. Only a
    ''' successful save reports to the info bar.
    ''' </summary>
    Private Sub CommandBinding_SaveProject()
        Dim saveSuccess As Boolean
        Dim mbr As MessageBoxResult
Loop1:
        saveSuccess = SaveProject()
        If saveSuccess Then
            InfoBarControl1.ShowSuccess(SelectedProjectName & " has been saved.")
        Else
            mbr = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(ControlChars.Cr, 2) & "Do you want to try again?", "Save Project Result", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNoCancel, MessageBoxImage.Error)

            If mbr = MessageBoxResult.Yes Then
                GoTo Loop1
            End If
        End If
    End Sub
    ''' <summary>
    ''' If the elevator section is already open, the command expands the buildings section instead
    ''' of collapsing the elevator section.
    ''' </summary>
    Private Sub CommandBinding_OpenElevatorEditor()
        If XPanderPanel1.ExpanderElevator.IsExpanded Then
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
        Else
            XPanderPanel1.ExpanderElevator.IsExpanded = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the elevator command: if the entrances section is already open,
    ''' the buildings section is expanded instead.
    ''' </summary>
    Private Sub CommandBinding_OpenEntranceEditor()
        If XPanderPanel1.ExpanderEntrances.IsExpanded Then
            XPanderPanel1.ExpanderBuildings.IsExpanded = True
        Else
            XPanderPanel1.ExpanderEntrances.IsExpanded = True
        End If
    End Sub

    Private Sub HomeWindow2_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub


    ''' <summary>
    ''' While a download-update window exists, closing skips everything below: no save prompt, no
    ''' cleanup, no unlocking and no saved placement.
    ''' </summary>
    Private Sub HomeWindow2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not IsNothing(MyDownloadUpdateWindow) Then
            Exit Sub
        End If
        Dim trialend As Boolean = False
        ' The trial counts as ended when less than one minute is left or the end date has passed.
        ' For example, an end date 30 seconds ahead gives 0.5 minutes, which is below 1, so the
        ' save prompt is skipped. DateTime.MinValue means no end date.
        If Not IsNothing(TrialEndDate) AndAlso Not TrialEndDate = DateTime.MinValue AndAlso (TimeSpan.FromTicks(TrialEndDate.Ticks - Now.Ticks).TotalMinutes < 1) Then
            trialend = True
        End If

        ' The user is asked to save only when a project exists, it has unsaved changes and the
        ' trial has not ended.
        If Not trialend AndAlso Not IsNothing(CurrentProjectData) AndAlso Not CurrentProjectData.IsProjectSaved Then

            Dim MyMessageBoxButton = MessageBoxButton.YesNoCancel

            Dim mbr = Xceed.Wpf.Toolkit.MessageBox.Show("Do you want to save changes to " & GlobalFunctions.SelectedProjectName & "?", "Save Before Exit?", MyMessageBoxButton)
            If mbr = MessageBoxResult.Yes Then
                Dim saveSuccess As Boolean
Loop1:

                saveSuccess = SaveProject()
                Dim mbr1 As MessageBoxResult
                ' A successful save does nothing further and lets the close go ahead.
                If saveSuccess Then
                Else
                    mbr1 = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & GlobalFunctions.SelectedProjectName & " has failed." & New String(ControlChars.Cr, 2) & "Do you want to try again?", "Save Before Exit?", MyMessageBoxButton)

                    ' Yes retries the save, Cancel keeps the window open, and No closes the window
                    ' without the changes.
                    If mbr1 = MessageBoxResult.Yes Then
                        GoTo Loop1
                    ElseIf mbr1 = MessageBoxResult.Cancel Then
                        e.Cancel = True
                    End If
                End If
            ElseIf mbr = MessageBoxResult.Cancel Then
                e.Cancel = True
            End If
        End If

        ' Cleanup runs only when neither prompt cancelled the close.
        If Not e.Cancel Then
            Trace.Write("saved carti=" & My.Settings.LastCartographerInitials)

            TrialStatusUpdateTimer.Stop()
            MessengerService.Dispose()

            PushLoggedInUser(False)
            CurrentProjectData.UnlockEverything()
            ' Holding Shift while closing still logs out and unlocks, but leaves the stored window
            ' bounds and state unchanged.
            If Keyboard.Modifiers = ModifierKeys.Shift Then
                Exit Sub
            End If

            ' Maximized bounds would fill the screen, so the bounds recorded before maximizing are
            ' stored instead. The state is saved separately below so the next start can maximize
            ' again.
            If (WindowState = Windows.WindowState.Maximized) Then
                My.Settings.LastRectStruct = BeforeMaximizedBounds
            Else
                Dim r As System.Windows.Rect = ScreensClass.GetWindowBounds(Me)
                My.Settings.LastRectStruct = r
            End If
            My.Settings.LastWindowState = WindowState
            My.Settings.Save()

            My.Settings.Save()

        End If
    End Sub

    Private Sub HomeWindow2_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If IgnoreKeyStrokes Then
            Exit Sub
        End If
        Try
            ' The modifiers must equal exactly Control, so Ctrl+Shift+S does not save. The check
            ' runs on key-up and uses CurrentProjectData, not MyProjectData. A successful save
            ' exits before the F8 handling.
            If Keyboard.Modifiers = ModifierKeys.Control = True AndAlso e.Key = Key.S AndAlso CurrentProjectData.IsProjectLoaded Then
                Dim mbr As MessageBoxResult
                Dim saveSuccess As Boolean
Loop1:
                saveSuccess = SaveProject()

                If saveSuccess Then
                    InfoBarControl1.ShowSuccess(SelectedProjectName & " has been saved.")
                    Exit Sub
                Else
                    mbr = Xceed.Wpf.Toolkit.MessageBox.Show("Saving changes to " & SelectedProjectName & " has failed." & New String(ControlChars.Cr, 2) & "Do you want to try again?", "Save Project Result", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNoCancel)

                    If mbr = MessageBoxResult.Yes Then
                        GoTo Loop1
                    End If
                    ' After a failed save that is not retried, the handler ends without checking
                    ' any other keys.
                    Exit Sub
                End If
            End If
            ' F8 works even with no project loaded because the project checks come later. It
            ' captures the first open child window in the root grid. If there is none, it captures
            ' the first open popup in the graph panel. Otherwise it captures the whole window,
            ' always at 96 DPI.
            If e.Key = Key.F8 = True Then
                Dim cwFound As Boolean = False
                For Each c In rootGrid.Children
                    If TypeOf c Is Xceed.Wpf.Toolkit.ChildWindow Then
                        If CType(c, Xceed.Wpf.Toolkit.ChildWindow).IsOpen Then
                            cwFound = True
                            Imaging.SaveScreenShot(CType(c, FrameworkElement), 96, 96)
                            Exit For
                        End If
                    End If
                Next
                If Not cwFound Then
                    Dim popupFound As Boolean = False
                    Dim gp = GetGraphPanel()
                    If Not IsNothing(gp) Then
                        For Each c In gp.GraphPanel_1.Children
                            If TypeOf c Is System.Windows.Controls.Primitives.Popup Then
                                If CType(c, System.Windows.Controls.Primitives.Popup).IsOpen Then
                                    popupFound = True
                                    Imaging.SaveScreenShot(CType(CType(c, System.Windows.Controls.Primitives.Popup).Child, FrameworkElement), 96, 96)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    If Not popupFound Then
                        Imaging.SaveScreenShot(Me, 96, 96)
                    End If
                End If
            End If
            ' The shortcuts below need a loaded project and a closed POI manager.
            If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then
                Exit Sub
            End If

            If ChildWindow_PoiManager.IsOpen Then
                Exit Sub
            End If


            ' Key-down turns the context menus on when Shift is pressed and this turns them off on
            ' release, so node and arc context menus are available only while Shift is held.
            If e.Key = Key.LeftShift OrElse e.Key = Key.RightShift Then
                NodeArcContextMenusEnabled = False
            End If


        Catch ex As Exception
            ' An error is shown only for F8, where a screenshot was being saved. Errors from any
            ' other key end the handler without a message.
            If e.Key = Key.F8 Then
                Xceed.Wpf.Toolkit.MessageBox.Show("Saving the screenshot has failed." & New String(ControlChars.Cr, 2) & ex.Message, "Screenshot", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End Try
    End Sub
    Private Sub Window_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If IgnoreKeyStrokes Then
            Exit Sub
        End If
        Try

            ' No shortcut works until a project is loaded or while the POI manager window is open.
            If IsNothing(MyProjectData) OrElse Not MyProjectData.IsProjectLoaded Then
                Exit Sub
            End If

            If ChildWindow_PoiManager.IsOpen Then
                Exit Sub
            End If


            ' Ctrl+O changes the project and ends the handler, so graph panels never receive it.
            If Keyboard.Modifiers = ModifierKeys.Control AndAlso e.Key = Key.O AndAlso CurrentProjectData.IsProjectLoaded Then

                ChangeProject()

                Exit Sub
            End If

            If e.Key = Global.System.Windows.Input.Key.LeftShift OrElse e.Key = Global.System.Windows.Input.Key.RightShift Then
                NodeArcContextMenusEnabled = True
            End If


            ' The scan runs from the last child to the first and overwrites on each match, so it
            ' ends holding the lowest-index GraphPanel. With panels at indices 3 and 1, the result
            ' is the one at index 1.
            Dim SavedGraphPanel As GraphPanel = Nothing
            For i = GraphGrid.Children.Count - 1 To 0 Step -1
                If TypeOf GraphGrid.Children(i) Is GraphPanel Then
                    SavedGraphPanel = GraphGrid.Children(i)
                End If

            Next
            ' When a visible single-floor panel takes the key, the handler exits, so the
            ' multi-floor panel never sees it.
            If Not IsNothing(SavedGraphPanel) AndAlso SavedGraphPanel.Visibility = Visibility.Visible Then
                If Keyboard.Modifiers = ModifierKeys.Control Then
                    If e.Key = Key.NumPad0 OrElse e.Key = Key.D0 Then
                        ' Ctrl+0 switches between fill and original zoom depending on the current
                        ' zoom mode.
                        If SavedGraphPanel.ZoomControl1.Mode = ZoomControlModes.Fill Then
                            SavedGraphPanel.ZoomControl1.ZoomToOriginal()
                        Else
                            SavedGraphPanel.ZoomControl1.ZoomToFill()
                        End If
                    ElseIf e.Key = Key.OemPlus OrElse e.Key = Key.Add Then
                        SavedGraphPanel.ZoomIn()
                    ElseIf e.Key = Key.OemMinus OrElse e.Key = Key.Subtract Then
                        SavedGraphPanel.ZoomOut()
                    ElseIf e.Key = Key.Z Then
                        SavedGraphPanel.Undo()
                    ElseIf e.Key = Key.Y Then
                        SavedGraphPanel.ReDo()
                    End If
                ElseIf Keyboard.Modifiers = ModifierKeys.Shift Then
                    ' Shift+Escape throws away the whole undo and redo history of the panel.
                    If e.Key = Key.Escape Then
                        SavedGraphPanel.ClearUndoRedo()
                    End If
                End If
                Exit Sub
            End If

            ' This uses the same backward scan as above and also keeps the lowest-index match.
            Dim mfGraphPanel As MultiFloorGraphPanel = Nothing
            For i = GraphGrid.Children.Count - 1 To 0 Step -1
                If TypeOf GraphGrid.Children(i) Is MultiFloorGraphPanel Then
                    mfGraphPanel = GraphGrid.Children(i)
                End If
            Next

            ' The multi-floor panel gets only the zoom shortcuts, with no undo, redo or history
            ' clearing.
            If Not IsNothing(mfGraphPanel) AndAlso mfGraphPanel.Visibility = Visibility.Visible Then
                If Keyboard.Modifiers = ModifierKeys.Control Then
                    If e.Key = Key.NumPad0 OrElse e.Key = Key.D0 Then
                        If mfGraphPanel.ZoomControl1.Mode = ZoomControlModes.Fill Then
                            mfGraphPanel.ZoomControl1.ZoomToOriginal()
                        Else
                            mfGraphPanel.ZoomControl1.ZoomToFill()
                        End If
                    ElseIf e.Key = Key.OemPlus OrElse e.Key = Key.Add Then
                        mfGraphPanel.ZoomIn()
                    ElseIf e.Key = Key.OemMinus OrElse e.Key = Key.Subtract Then
                        mfGraphPanel.ZoomOut()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub


End Class
