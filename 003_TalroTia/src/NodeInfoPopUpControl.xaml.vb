' Code-behind for a pop-up editor that reshapes one child window around whatever its DataContext
' holds: a single EllipseControl, a list of them, a single ArcControl, a list of them, or a
' NodeArcCollection. When the DataContext changes, the handler sets captions and texts, shows or
' hides tabs and grid rows, and binds lbNodes, gridAttr and lbDepts. A list is first wrapped in a
' collection object held in ecc or acc; a NodeArcCollection is held as is in nacc. A second
' dialog, AddEditPrompt, adds or renames DepartmentGroup items, and itemBeingEdited carries the
' chosen item from the row buttons to the prompt's Closed handler. Closing the window clears the
' wrappers and the DataContext and raises Closed; each wrapper's DeleteRequested is passed on to
' the host as this control's own event.
Imports System.Collections.ObjectModel
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports Xceed.Wpf.Toolkit.Primitives
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.ComponentModel

Public Class NodeInfoPopUpControl
    ''' <summary>
    ''' Nothing means the add/edit prompt is adding a new item. It is set from a row's Edit or
    ''' Remove button and reset once the prompt closes or the removal ends.
    ''' </summary>
    Dim itemBeingEdited As DepartmentGroup
    Dim depts As New ObservableCollection(Of DepartmentGroup)
    Dim depts2 As New ObservableCollection(Of DepartmentGroup)

    Public Event Opened(sender As Object, e As System.EventArgs)
    Public Event Closed(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' Set only when a list of EllipseControl is shown. The add and remove handlers test it first
    ''' to decide whether changes go to the wrapper or to a single EllipseControl DataContext, so it
    ''' must be cleared on close.
    ''' </summary>
    Private WithEvents ecc As EllipseControlCollection

    ''' <summary>
    ''' Re-raised from ecc.DeleteRequested so the host can remove the wrapped items itself; the two
    ''' events below work the same way for acc and nacc.
    ''' </summary>
    Public Event EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)

    Private WithEvents acc As ArcControlCollection

    Public Event ArcControlCollection_DeleteRequested(sender As ArcControlCollection)

    Private WithEvents nacc As NodeArcCollection

    Public Event NodeArcCollection_DeleteRequested(sender As NodeArcCollection)

    ''' <summary>
    ''' Drives a short delay before the first list entry is expanded, when lbNodes holds exactly one
    ''' item.
    ''' </summary>
    Private WithEvents bwSleep As BackgroundWorker

    Dim IsClosing As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Title() As String
        Get
            Return mainChildWindow.Caption
        End Get
        Set(ByVal value As String)
            mainChildWindow.Caption = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base Show, so only calls made through a NodeInfoPopUpControl reference
    ''' reach this one and open the inner child window.
    ''' </summary>
    Public Shadows Sub Show()
        IsClosing = False
        Me.mainChildWindow.Show()
    End Sub

    Public Sub Close()
        Me.mainChildWindow.Close()
    End Sub

    ''' <summary>
    ''' Runs in two passes over the DataContext type: first the texts and captions, then visibility,
    ''' row sizes and bindings. A type not listed in either chain keeps the previous layout. Closing
    ''' sets DataContext to Nothing, which re-enters here and leaves at the IsNothing check.
    ''' </summary>
    Private Sub NodeInfoPopUpControl_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        If Not ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            If IsNothing(DataContext) Then Exit Sub
            TabControl1.SelectedIndex = 0

            If TypeOf DataContext Is List(Of EllipseControl) Then
                txtOverviewDescription.Text = "This list shows you all currently selected waypoints."
                txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoints.  Changes will be applied to all selected waypoints."

                Me.mainChildWindow.Caption = "Selected Waypoints - Attributes & Directory Information Editor"
                btnDeleteSelection.Content = "Delete Selected Waypoints"
            ElseIf TypeOf DataContext Is EllipseControl Then
                txtOverviewDescription.Text = "This list shows you the currently selected waypoint."
                txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoint."

                Me.mainChildWindow.Caption = "Selected Waypoint - Attributes & Directory Information Editor"
                btnDeleteSelection.Content = "Delete This Waypoint"

                txtBoxName.Watermark = "Name of destination and/or a room number."
            ElseIf TypeOf DataContext Is ArcControl Then
                txtOverviewDescription.Text = "This list shows you the currently selected path."
                txtAttrDescription.Text = "This tab allows you to manage the various options for the selected path."

                Me.mainChildWindow.Caption = "Selected Path - Attributes Editor"
                btnDeleteSelection.Content = "Delete This Path"

                txtBoxName.Watermark = "Name of path. i.e. 'Hwy 65'"
            ElseIf TypeOf DataContext Is List(Of ArcControl) Then
                txtOverviewDescription.Text = "This list shows you all currently selected paths."
                txtAttrDescription.Text = "This tab allows you to manage the various options for the selected paths.  Changes will be applied to all selected paths."

                Me.mainChildWindow.Caption = "Selected Paths - Attributes Editor"
                btnDeleteSelection.Content = "Delete Selected Paths"
            ElseIf TypeOf DataContext Is NodeArcCollection Then
                txtOverviewDescription.Text = "This list shows you all currently selected waypoints and paths."
                txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoints and paths.  Changes will be applied to all selected waypoints and paths."

                Me.mainChildWindow.Caption = "Selected Waypoints & Paths - Attributes Editor"
                btnDeleteSelection.Content = "Delete Selected Waypoints & Paths"
            End If

            ' lbDepts always lists every project group. Its SelectedItemsOverride binding, set
            ' below, marks which of them the current selection belongs to.
            Dim bndng As New Binding("GroupsList") With {
                .Source = GlobalFunctions.CurrentProjectData
            }
            lbDepts.SetBinding(ItemsControl.ItemsSourceProperty, bndng)

            If TypeOf DataContext Is List(Of EllipseControl) Then
                lbAltNamesContainer.Visibility = Visibility.Collapsed
                lblAltNamesHidden.Visibility = Visibility.Visible
                tabDepartments.Visibility = Visibility.Visible
                tabAlsoHere.Visibility = Visibility.Visible

                ' A default GridLength is Auto, so the row is sized to its content; GridLength(0)
                ' collapses it. With several waypoints the Name row is hidden, since one name
                ' cannot apply to all of them.
                rowIsDestination.Height = New GridLength
                rowIsPassable.Height = New GridLength
                rowIsKiosk.Height = New GridLength
                rowIsAccessible.Height = New GridLength
                rowPoiCat.Height = New GridLength
                rowName.Height = New GridLength(0)
                rowDescription.Height = New GridLength
                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' Assigning to the WithEvents field also hooks ecc_DeleteRequested. The wrapper,
                ' not the raw list, becomes gridAttr's context so that one edit applies to every
                ' selected item.
                ecc = New EllipseControlCollection(DataContext)
                Dim bndng4 As New Binding("MyList") With {.Source = ecc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, bndng4)
                gridAttr.DataContext = ecc

                Dim bndng3 As New Binding("Groups") With {.Source = ecc}
                lbDepts.SetBinding(Selector.SelectedItemsOverrideProperty, bndng3)

                Me.Title = "Selected Waypoints - Attributes & Directory Information Editor"
            ElseIf TypeOf DataContext Is EllipseControl Then
                lbAltNamesContainer.Visibility = Visibility.Visible
                lblAltNamesHidden.Visibility = Visibility.Collapsed
                tabDepartments.Visibility = Visibility.Visible
                tabAlsoHere.Visibility = Visibility.Visible

                rowIsDestination.Height = New GridLength
                rowIsPassable.Height = New GridLength
                rowIsKiosk.Height = New GridLength
                rowIsAccessible.Height = New GridLength
                rowPoiCat.Height = New GridLength
                rowName.Height = New GridLength
                rowDescription.Height = New GridLength
                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' A one-element array lets lbNodes use the same item display as the list cases.
                ' The alternate names and groups bind straight to the control's own Departments
                ' and Groups.
                lbNodes.ItemsSource = New EllipseControl() {DataContext}
                Dim bndng2 As New Binding("Departments") With {.Source = DataContext}
                lbAltNames.SetBinding(ItemsControl.ItemsSourceProperty, bndng2)
                gridAttr.DataContext = DataContext

                Dim bndng3 As New Binding("Groups") With {.Source = DataContext}
                lbDepts.SetBinding(Selector.SelectedItemsOverrideProperty, bndng3)

                Me.Title = "Selected Waypoint - Attributes & Directory Information Editor"
            ElseIf TypeOf DataContext Is ArcControl Then
                tabDepartments.Visibility = Visibility.Collapsed
                tabAlsoHere.Visibility = Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)
                rowIsPassable.Height = New GridLength
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength
                rowPoiCat.Height = New GridLength(0)
                rowName.Height = New GridLength
                rowDescription.Height = New GridLength(0)
                rowWeight.Height = New GridLength
                rowOneTwoWay.Height = New GridLength


                ' Paths have no groups, names list or destination flags, so only the passable,
                ' accessible, name, weight and direction rows stay visible.
                lbNodes.ItemsSource = New ArcControl() {DataContext}

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = DataContext

                ' A source-less binding replaces any Groups binding left from an earlier waypoint
                ' selection, so lbDepts no longer writes into that object's Groups.
                Dim bndng3 As New Binding
                bndng3.Source = Nothing
                lbDepts.SetBinding(Selector.SelectedItemsOverrideProperty, bndng3)
            ElseIf TypeOf DataContext Is List(Of ArcControl) Then
                tabDepartments.Visibility = Visibility.Collapsed
                tabAlsoHere.Visibility = Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)
                rowIsPassable.Height = New GridLength
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength
                rowPoiCat.Height = New GridLength(0)
                rowName.Height = New GridLength
                rowDescription.Height = New GridLength(0)
                rowWeight.Height = New GridLength
                rowOneTwoWay.Height = New GridLength

                acc = New ArcControlCollection(DataContext)
                Dim bndng2 As New Binding("MyList") With {.Source = acc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, bndng2)

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = acc

                Dim bndng3 As New Binding
                bndng3.Source = Nothing
                lbDepts.SetBinding(Selector.SelectedItemsOverrideProperty, bndng3)
            ElseIf TypeOf DataContext Is NodeArcCollection Then
                tabDepartments.Visibility = Visibility.Collapsed
                tabAlsoHere.Visibility = Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)
                rowIsPassable.Height = New GridLength
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength
                rowPoiCat.Height = New GridLength(0)
                rowName.Height = New GridLength(0)
                rowDescription.Height = New GridLength(0)
                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' The DataContext is already a collection with MyList and DeleteRequested, so it
                ' is used without wrapping. Every attribute row is hidden here and only the flag
                ' rows remain.
                nacc = DataContext
                Dim bndng2 As New Binding("MyList") With {.Source = nacc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, bndng2)

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = nacc

                Dim bndng3 As New Binding
                bndng3.Source = Nothing
                lbDepts.SetBinding(Selector.SelectedItemsOverrideProperty, bndng3)
            End If
        End If

        ' When only one item is listed, its Expander is opened after a delay. The search runs
        ' later because lbNodes creates its item visuals only after the new ItemsSource is
        ' applied.
        If lbNodes.Items.Count = 1 Then
            bwSleep = New BackgroundWorker
            bwSleep.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so the 500 ms wait does not freeze the window.
    ''' </summary>
    Private Sub bwSleep_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwSleep.DoWork
        System.Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted comes back on the UI thread that started the worker, so lbNodes can be
    ''' searched here. If no Expander is found, nothing changes.
    ''' </summary>
    Private Sub bwSleep_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwSleep.RunWorkerCompleted
        Dim expdr As Expander = lbNodes.FindDescendant(Of Expander)()
        If Not IsNothing(expdr) Then
            expdr.IsExpanded = True
        End If
    End Sub

    ''' <summary>
    ''' itemBeingEdited stays Nothing, so the prompt's Closed handler adds an item. btnClose loses
    ''' IsCancel and IsDefault so Enter and Esc typed in the prompt do not close the main window;
    ''' strPrompt_Closed restores both.
    ''' </summary>
    Private Sub btnAddAltName_Click(sender As Object, e As RoutedEventArgs) Handles btnAddAltName.Click
        Me.AddEditPrompt.Caption = "Add New Item"
        txtName.Text = ""
        txtDesc.Text = ""
        ShowAddEditPrompt()
        btnClose.IsCancel = False
        btnClose.IsDefault = False
    End Sub

    ''' <summary>
    ''' Same setup as the alternate-name button. Which list receives the new item is decided at
    ''' close time by whether lbAltNames is visible, not by which button was pressed.
    ''' </summary>
    Private Sub btnAddDept_Click(sender As Object, e As RoutedEventArgs) Handles btnAddDept.Click
        Me.AddEditPrompt.Caption = "Add New Item"
        txtName.Text = ""
        txtDesc.Text = ""
        ShowAddEditPrompt()
        btnClose.IsCancel = False
        btnClose.IsDefault = False
    End Sub

    ''' <summary>
    ''' DialogResult is nullable; GetValueOrDefault gives False when the prompt closed without a
    ''' result, so nothing is saved.
    ''' </summary>
    Private Sub strPrompt_Closed(sender As Object, e As System.EventArgs) Handles AddEditPrompt.Closed
        btnClose.IsCancel = True
        btnClose.IsDefault = True
        If (AddEditPrompt.DialogResult.GetValueOrDefault()) Then
            If IsNothing(itemBeingEdited) Then
                Dim NewDetp1 As New DepartmentGroup(txtName.Text)
                NewDetp1.Description = txtDesc.Text

                ' A visible lbAltNames means the new item is an alternate name for the selection's
                ' Departments. Otherwise it is a group that must also exist project-wide.
                If lbAltNames.IsVisible = True Then
                    If Not IsNothing(ecc) Then
                        ecc.Departments.Add(NewDetp1)
                    ElseIf TypeOf DataContext Is EllipseControl Then
                        CType(DataContext, EllipseControl).Departments.Add(NewDetp1)
                    End If
                Else
                    ' The group is added to the project list first, then its last entry (the one
                    ' just added) goes into the selection's Groups so it shows as selected. For
                    ' example, a list of 4 grows to 5 and index 4 is taken.
                    GlobalFunctions.CurrentProjectData.GroupsList.Add(NewDetp1)
                    If Not IsNothing(ecc) Then
                        ecc.Groups.Add(GlobalFunctions.CurrentProjectData.GroupsList(GlobalFunctions.CurrentProjectData.GroupsList.Count - 1))
                    ElseIf TypeOf DataContext Is EllipseControl Then
                        CType(DataContext, EllipseControl).Groups.Add(GlobalFunctions.CurrentProjectData.GroupsList(GlobalFunctions.CurrentProjectData.GroupsList.Count - 1))
                    End If
                End If
            Else
                'Change name/desc
                itemBeingEdited.Name = txtName.Text
                itemBeingEdited.Description = txtDesc.Text

                ' Refresh redraws both lists so the renamed item shows its new name and
                ' description.
                lbDepts.Items.Refresh()
                lbAltNames.Items.Refresh()
            End If
        End If
        ' Runs whatever the result was, so the next prompt starts empty and in add mode.
        itemBeingEdited = Nothing
        txtName.Text = ""
        txtDesc.Text = ""
    End Sub

    ''' <summary>
    ''' An empty name gives DialogResult False, which closes the prompt the same way Cancel does, so
    ''' nothing is added or renamed.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        If Not String.IsNullOrEmpty(txtName.Text) Then
            AddEditPrompt.DialogResult = True
        Else
            AddEditPrompt.DialogResult = False
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        AddEditPrompt.DialogResult = False
    End Sub

    ''' <summary>
    ''' sender's DataContext is the DepartmentGroup of the clicked row. The button's ToolTip text,
    ''' "Edit" or "Remove", picks the action.
    ''' </summary>
    Private Sub EditDeleteButton_Click(sender As Object, e As RoutedEventArgs)
        If TypeOf e.OriginalSource Is System.Windows.Controls.Button Then
            Dim b As System.Windows.Controls.Button = e.OriginalSource
            itemBeingEdited = sender.DataContext
            If b.ToolTip = "Edit" Then
                txtName.Text = itemBeingEdited.Name
                txtDesc.Text = itemBeingEdited.Description
                Me.AddEditPrompt.Caption = "Edit Item"
                ShowAddEditPrompt()
                btnClose.IsCancel = False
                btnClose.IsDefault = False
            ElseIf b.ToolTip = "Remove" Then
                Dim msgbxresult As MessageBoxResult = System.Windows.MessageBox.Show("Are you sure?", "Remove Item", System.Windows.MessageBoxButton.YesNo)
                If msgbxresult = Windows.MessageBoxResult.Yes Then
                    ' Typed as Object so the same late-bound Departments and Groups calls work on
                    ' either the ecc wrapper or a single EllipseControl.
                    Dim ol As Object = Nothing
                    If Not IsNothing(ecc) Then
                        ol = ecc
                    ElseIf TypeOf DataContext Is EllipseControl Then
                        ol = DataContext
                    End If
                    ' Removing a group takes it off this selection and out of the project-wide
                    ' list, while an alternate name is only taken off the selection.
                    If lbAltNames.IsVisible = True Then
                        ol.Departments.Remove(itemBeingEdited)
                    Else
                        ol.Groups.Remove(itemBeingEdited)
                        GlobalFunctions.CurrentProjectData.GroupsList.Remove(itemBeingEdited)
                    End If
                End If
                ' Cleared only on the Remove path. After Edit the item must survive until
                ' strPrompt_Closed writes the new name and description into it.
                itemBeingEdited = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both prompt text boxes. Enter acts as OK and Esc as Cancel, passing Nothing because
    ''' neither handler reads its arguments.
    ''' </summary>
    Private Sub txtDesc_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtDesc.KeyUp, txtName.KeyUp
        If e.Key = Key.Enter Then
            btnOK_Click(Nothing, Nothing)
        ElseIf e.Key = Key.Escape Then
            btnCancel_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub lbNodes_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles lbNodes.PreviewMouseWheel
    End Sub

    ''' <summary>
    ''' Moving focus to the button first makes a focused text box lose focus, so a binding that
    ''' updates on lost focus commits its value. DoEvents lets that run before the window closes.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        btnClose.Focus()
        GlobalFunctions.DoEvents()
        Me.mainChildWindow.Close()
    End Sub

    ''' <summary>
    ''' Setting ecc, acc and nacc to Nothing unhooks their WithEvents handlers. Clearing DataContext
    ''' re-enters the DataContextChanged handler, which exits at once on Nothing.
    ''' </summary>
    Private Sub mainChildWindow_Closed(sender As Object, e As System.EventArgs) Handles mainChildWindow.Closed
        IsClosing = True
        GlobalDisplaySettings.IsNodePopupOpen = False
        ecc = Nothing
        acc = Nothing
        nacc = Nothing

        DataContext = Nothing
        gridAttr.DataContext = Nothing

        RaiseEvent Closed(sender, e)
    End Sub

    ''' <summary>
    ''' The global flag lets other code know the pop-up is open; mainChildWindow_Closed sets it back
    ''' to False.
    ''' </summary>
    Private Sub mainChildWindow_Opened(sender As Object, e As System.EventArgs) Handles mainChildWindow.Opened
        GlobalDisplaySettings.IsNodePopupOpen = True
        RaiseEvent Opened(sender, e)
    End Sub

    Private Sub ecc_DeleteRequested(ByVal sender As EllipseControlCollection) Handles ecc.DeleteRequested
        RaiseEvent EllipseControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub acc_DeleteRequested(ByVal sender As ArcControlCollection) Handles acc.DeleteRequested
        RaiseEvent ArcControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub nacc_DeleteRequested(ByVal sender As NodeArcCollection) Handles nacc.DeleteRequested
        RaiseEvent NodeArcCollection_DeleteRequested(sender)
    End Sub
    ''' <summary>
    ''' FocusedElement is set before Show so typing goes straight into the name box.
    ''' </summary>
    Private Sub ShowAddEditPrompt()
        AddEditPrompt.FocusedElement = txtName
        AddEditPrompt.Show()
    End Sub

    ''' <summary>
    ''' SelectionChanged bubbles up from list boxes inside the tabs, so the added item is checked
    ''' against tabAttr before focus moves to the name box.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
        If e.AddedItems.Count > 0 AndAlso e.AddedItems(0) Is tabAttr Then
            txtBoxName.Focus()
        End If
    End Sub

    Private Sub tabAttr_GotFocus(sender As Object, e As RoutedEventArgs) Handles tabAttr.GotFocus
    End Sub

    Private Sub NodeInfoPopUpControl_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Ctrl+Tab and Ctrl+Shift+Tab cycle tabs with wraparound. With 4 tabs, forward from index
        ' 3 goes to 0 and backward from 0 goes to 3. Items.Count includes collapsed tabs, which
        ' are skipped.
        If (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control AndAlso e.Key = Key.Tab Then
            ' Marking the key handled keeps the TabControl and focus navigation from also acting
            ' on Ctrl+Tab.
            e.Handled = True
            Dim idx As Integer = TabControl1.SelectedIndex
            ' The loop body runs at least once. It also stops when it comes back to the starting
            ' index, so it ends even if every other tab is collapsed.
            Do
                If (Keyboard.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift Then
                    'Move selected tab backwards
                    idx = IIf(idx = 0, TabControl1.Items.Count - 1, idx - 1)
                Else
                    'Move selected tab forwards
                    idx = IIf(idx = TabControl1.Items.Count - 1, 0, idx + 1)
                End If
            Loop While CType(TabControl1.Items(idx), UIElement).Visibility = Visibility.Collapsed AndAlso idx <> TabControl1.SelectedIndex
            ' If the loop stopped on a collapsed tab because no other tab was visible, that index
            ' is the current one, so the selection stays the same.
            TabControl1.SelectedIndex = idx
        End If
    End Sub
End Class
