' Drives a popup editor for whatever map selection is placed in its DataContext: one waypoint, a
' list of waypoints, one path, a list of paths, or a NodeArcCollection of waypoints and paths.
' Each DataContext change rewrites the captions, shows or hides grid rows and tabs, and binds the
' node list, attribute grid and department selector either to the selected object itself or to a
' wrapper collection built around the list. A secondary AddEditPrompt dialog creates or edits
' DepartmentGroup items. These go into the selection's own Departments when the alternate-names
' list is on screen, and otherwise into the project-wide GroupsList plus the selection's Groups.
' Closing the main window drops the wrappers and DataContext and raises Closed, while delete
' requests from the wrappers are relayed outward as this control's own events.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.Threading
Imports System.Collections.ObjectModel
Imports System.Windows.Threading

Public Class NodeInfoPopUpControl

#Region "Member Variables"

#Region "Departments" 'For destination department groups
    ''' <summary>
    ''' Holds the DepartmentGroup chosen through an Edit or Remove button, and Nothing while the
    ''' prompt is adding a new item. strPrompt_Closed tests it to choose between creating and
    ''' updating, then resets it.
    ''' </summary>
    Private itemBeingEdited As DepartmentGroup = Nothing
    Private depts As New ObservableCollection(Of DepartmentGroup)
    Private depts2 As New ObservableCollection(Of DepartmentGroup)
#End Region

    ''' <summary>
    ''' Assigned only when the DataContext is a List(Of EllipseControl), and cleared when the window
    ''' closes. The department handlers check it before falling back to a single EllipseControl
    ''' DataContext.
    ''' </summary>
    Private WithEvents ecc As EllipseControlCollection
    ''' <summary>
    ''' Assigned only when the DataContext is a List(Of ArcControl). Declared WithEvents so its
    ''' DeleteRequested can be relayed.
    ''' </summary>
    Private WithEvents acc As ArcControlCollection
    ''' <summary>
    ''' Holds the NodeArcCollection DataContext itself rather than a wrapper. Declared WithEvents so
    ''' its DeleteRequested can be relayed.
    ''' </summary>
    Private WithEvents nacc As NodeArcCollection
    ''' <summary>
    ''' Used only to wait half a second off the UI thread before expanding the first expander in the
    ''' node list.
    ''' </summary>
    Private WithEvents bwSleep As BackgroundWorker

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised after the inner child window opens and the global popup-open flag has been set.
    ''' </summary>
    Public Event Opened(sender As Object, e As EventArgs)
    Public Event Closed(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Relays the wrapper's DeleteRequested so the owner can remove the selected items; this
    ''' control deletes nothing itself.
    ''' </summary>
    Public Event EllipseControlCollection_DeleteRequested(sender As EllipseControlCollection)
    Public Event ArcControlCollection_DeleteRequested(sender As ArcControlCollection)
    Public Event NodeArcCollection_DeleteRequested(sender As NodeArcCollection)

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Reads and writes the child window's caption directly, which DataContextChanged also
    ''' overwrites for some selection kinds.
    ''' </summary>
    Public Property Title As String
        Get
            Return mainChildWindow.Caption
        End Get
        Set(value As String)
            mainChildWindow.Caption = value
        End Set
    End Property

#Region "Methods"

    ''' <summary>
    ''' Set False by Show and True by the child window's Closed handler.
    ''' </summary>
    Private IsClosing As Boolean = False

    Public Sub Show()
        IsClosing = False
        mainChildWindow.Show()
    End Sub

    ''' <summary>
    ''' Closing goes through mainChildWindow_Closed, which clears the bindings and raises Closed.
    ''' </summary>
    Public Sub Close()
        mainChildWindow.Close()
    End Sub

#End Region

#End Region

#Region "Window Loaded / Unloaded and Resolution Setup"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub NodeInfoPopUpControl_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

        ' Outside design mode the whole layout is rebuilt; the single-item check at the bottom of
        ' the method runs either way.
        If Not DesignerProperties.GetIsInDesignMode(Me) Then

            ' A Nothing DataContext, such as the one the Closed handler sets, leaves before any
            ' binding is touched.
            If IsNothing(Me.DataContext) Then Exit Sub
            ' Each new selection starts on the first tab.
            TabControl1.SelectedIndex = 0

            ' This first chain only sets text. The second chain below sets layout and bindings.
            ' Only the two single-item branches change the name watermark, so the list branches
            ' keep whatever watermark was last set.
            If TypeOf Me.DataContext Is List(Of EllipseControl) Then
                Me.txtOverviewDescription.Text = "This list shows you all currently selected waypoints."
                Me.txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoints.  Changes will be applied to all selected waypoints."
                Me.mainChildWindow.Caption = "Selected Waypoints - Attributes & Directory Information Editor"
                Me.btnDeleteSelection.Content = "Delete Selected Waypoints"
            ElseIf TypeOf Me.DataContext Is EllipseControl Then
                Me.txtOverviewDescription.Text = "This list shows you the currently selected waypoint."
                Me.txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoint."
                Me.mainChildWindow.Caption = "Selected Waypoint - Attributes & Directory Information Editor"
                Me.btnDeleteSelection.Content = "Delete This Waypoint"
                Me.txtBoxName.Watermark = "Name of destination and/or a room number."
            ElseIf TypeOf Me.DataContext Is ArcControl Then
                Me.txtOverviewDescription.Text = "This list shows you the currently selected path / aisle."
                Me.txtAttrDescription.Text = "This tab allows you to manage the various options for the selected path / aisle."
                Me.mainChildWindow.Caption = "Selected Path / Aisle - Attributes Editor"
                Me.btnDeleteSelection.Content = "Delete This Path / Aisle"
                Me.txtBoxName.Watermark = "Name of path / aisle. i.e. 'Hwy 65'"
            ElseIf TypeOf Me.DataContext Is List(Of ArcControl) Then
                Me.txtOverviewDescription.Text = "This list shows you all currently selected paths / aisles."
                Me.txtAttrDescription.Text = "This tab allows you to manage the various options for the selected paths / aisles.  Changes will be applied to all selected paths / aisles."
                Me.mainChildWindow.Caption = "Selected Paths / Aisles - Attributes Editor"
                Me.btnDeleteSelection.Content = "Delete Selected Paths / Aisles"
            ElseIf TypeOf Me.DataContext Is NodeArcCollection Then
                Me.txtOverviewDescription.Text = "This list shows you all currently selected waypoints and paths / aisles."
                Me.txtAttrDescription.Text = "This tab allows you to manage the various options for the selected waypoints and paths / aisles.  Changes will be applied to all selected waypoints and paths / aisles."
                Me.mainChildWindow.Caption = "Selected Waypoints & Paths / Aisles - Attributes Editor"
                Me.btnDeleteSelection.Content = "Delete Selected Waypoints & Paths / Aisles"
            End If

            ' Every selection kind offers the project's GroupsList as the department choices;
            ' which of them are selected is bound separately in each branch through
            ' SelectedItemsOverride.
            Dim groupsBinding As New Binding("GroupsList")
            groupsBinding.Source = GlobalFunctions.CurrentProjectData
            lbDepts.SetBinding(ItemsControl.ItemsSourceProperty, groupsBinding)

            ' New GridLength() is an Auto height, which shows a row, while New GridLength(0) is
            ' zero pixels, which hides it. For several waypoints the name row is hidden, and the
            ' alternate-names list is swapped for a label.
            If TypeOf Me.DataContext Is List(Of EllipseControl) Then

                lbAltNamesContainer.Visibility = Windows.Visibility.Collapsed
                lblAltNamesHidden.Visibility = Windows.Visibility.Visible

                tabDepartments.Visibility = Windows.Visibility.Visible
                tabAlsoHere.Visibility = Windows.Visibility.Visible

                rowIsDestination.Height = New GridLength()

                rowIsPassable.Height = New GridLength()
                rowIsKiosk.Height = New GridLength()
                rowIsAccessible.Height = New GridLength()

                rowPoiCat.Height = New GridLength()

                rowName.Height = New GridLength(0)
                rowDescription.Height = New GridLength()

                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' The list is wrapped so that lbNodes binds to ecc.MyList, the attribute grid to
                ' ecc, and the selected departments to ecc.Groups.
                ecc = New EllipseControlCollection(Me.DataContext)
                Dim b1 As New Binding("MyList") With {.Source = ecc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, b1)

                gridAttr.DataContext = ecc
                Dim b2 As New Binding("Groups") With {.Source = ecc}
                lbDepts.SetBinding(Xceed.Wpf.Toolkit.Primitives.Selector.SelectedItemsOverrideProperty, b2)

                Me.Title = "Selected Waypoints - Attributes & Directory Information Editor"

            ElseIf TypeOf Me.DataContext Is EllipseControl Then

                ' Only a single waypoint shows the alternate-names list, bound to its own
                ' Departments. The add and remove handlers later test this list's visibility to
                ' choose between Departments and Groups.
                lbAltNamesContainer.Visibility = Windows.Visibility.Visible
                lblAltNamesHidden.Visibility = Windows.Visibility.Collapsed

                tabDepartments.Visibility = Windows.Visibility.Visible
                tabAlsoHere.Visibility = Windows.Visibility.Visible

                rowIsDestination.Height = New GridLength()

                rowIsPassable.Height = New GridLength()
                rowIsKiosk.Height = New GridLength()
                rowIsAccessible.Height = New GridLength()

                rowPoiCat.Height = New GridLength()

                rowName.Height = New GridLength()
                rowDescription.Height = New GridLength()

                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' The lone item goes into a one-element array so lbNodes still receives a list.
                ' This makes Items.Count 1, which triggers the delayed expand at the end.
                lbNodes.ItemsSource = {DirectCast(Me.DataContext, EllipseControl)}

                Dim b0 As New Binding("Departments") With {.Source = Me.DataContext}
                lbAltNames.SetBinding(ItemsControl.ItemsSourceProperty, b0)

                gridAttr.DataContext = Me.DataContext
                Dim b2 As New Binding("Groups") With {.Source = Me.DataContext}
                lbDepts.SetBinding(Xceed.Wpf.Toolkit.Primitives.Selector.SelectedItemsOverrideProperty, b2)

                Me.Title = "Selected Waypoint - Attributes & Directory Information Editor"

            ElseIf TypeOf Me.DataContext Is ArcControl Then

                ' Paths have no departments, so those tabs are collapsed. The waypoint-only rows
                ' are hidden and the weight and one/two-way rows are shown.
                tabDepartments.Visibility = Windows.Visibility.Collapsed
                tabAlsoHere.Visibility = Windows.Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)

                rowIsPassable.Height = New GridLength()
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength()

                rowPoiCat.Height = New GridLength(0)

                rowName.Height = New GridLength()
                rowDescription.Height = New GridLength(0)

                rowWeight.Height = New GridLength()
                rowOneTwoWay.Height = New GridLength()

                lbNodes.ItemsSource = {DirectCast(Me.DataContext, ArcControl)}

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = Me.DataContext
                ' A binding with no path and a Nothing source replaces any earlier Groups binding,
                ' so the selector stops tracking a previously selected waypoint's groups.
                Dim b2 As New Binding With {.Source = Nothing}
                lbDepts.SetBinding(Xceed.Wpf.Toolkit.Primitives.Selector.SelectedItemsOverrideProperty, b2)

            ElseIf TypeOf Me.DataContext Is List(Of ArcControl) Then

                tabDepartments.Visibility = Windows.Visibility.Collapsed
                tabAlsoHere.Visibility = Windows.Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)

                rowIsPassable.Height = New GridLength()
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength()

                rowPoiCat.Height = New GridLength(0)

                rowName.Height = New GridLength()
                rowDescription.Height = New GridLength(0)

                rowWeight.Height = New GridLength()
                rowOneTwoWay.Height = New GridLength()

                ' The arc list is wrapped the same way as waypoint lists, with its MyList feeding
                ' lbNodes and the wrapper itself feeding the attribute grid.
                acc = New ArcControlCollection(Me.DataContext)
                Dim b1 As New Binding("MyList") With {.Source = acc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, b1)

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = acc
                Dim b2 As New Binding With {.Source = Nothing}
                lbDepts.SetBinding(Xceed.Wpf.Toolkit.Primitives.Selector.SelectedItemsOverrideProperty, b2)

            ElseIf TypeOf Me.DataContext Is NodeArcCollection Then

                ' For a combined selection only the passable and accessible rows stay visible;
                ' name, description, weight and direction are all hidden.
                tabDepartments.Visibility = Windows.Visibility.Collapsed
                tabAlsoHere.Visibility = Windows.Visibility.Collapsed

                rowIsDestination.Height = New GridLength(0)

                rowIsPassable.Height = New GridLength()
                rowIsKiosk.Height = New GridLength(0)
                rowIsAccessible.Height = New GridLength()

                rowPoiCat.Height = New GridLength(0)

                rowName.Height = New GridLength(0)
                rowDescription.Height = New GridLength(0)

                rowWeight.Height = New GridLength(0)
                rowOneTwoWay.Height = New GridLength(0)

                ' Assigning through the WithEvents field hooks this collection's DeleteRequested
                ' to nacc_DeleteRequested.
                nacc = Me.DataContext
                Dim b1 As New Binding("MyList") With {.Source = nacc}
                lbNodes.SetBinding(ItemsControl.ItemsSourceProperty, b1)

                lbAltNames.DataContext = Nothing
                gridAttr.DataContext = nacc
                Dim b2 As New Binding With {.Source = Nothing}
                lbDepts.SetBinding(Xceed.Wpf.Toolkit.Primitives.Selector.SelectedItemsOverrideProperty, b2)

            End If

        End If

        ' Exactly one entry, either a single item or a one-element list, starts the delay. Two or
        ' more entries leave every expander as the template sets it.
        If lbNodes.Items.Count = 1 Then
            bwSleep = New BackgroundWorker
            bwSleep.RunWorkerAsync()
        End If

    End Sub

    Private Sub bwSleep_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwSleep.DoWork
        ' The sleep runs on a worker thread, so the UI stays responsive; the completed handler
        ' then runs back on the UI thread, where the visual tree can be touched.
        Thread.Sleep(500)
    End Sub

    Private Sub bwSleep_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwSleep.RunWorkerCompleted

        ' Takes the first Expander found under lbNodes; if the list has produced none, nothing is
        ' expanded.
        Dim expanderControl As Expander = VisualTreeHelperExtensions.FindDescendant(Of Expander)(lbNodes)
        If IsNothing(expanderControl) Then Exit Sub
        expanderControl.IsExpanded = True

    End Sub

#End Region

#Region "Departments Events"

    ''' <summary>
    ''' Both add buttons prepare the prompt identically. Where the new item lands is decided only
    ''' when the prompt closes, from lbAltNames visibility and the current selection.
    ''' </summary>
    Private Sub btnAddAltName_Click(sender As Object, e As RoutedEventArgs) Handles btnAddAltName.Click
        AddEditPrompt.Caption = "Add New Item"
        txtName.Text = ""
        txtDesc.Text = ""
        ShowAddEditPrompt()

        'Reset the window so OK is the default option.
        btnClose.IsCancel = False
        btnClose.IsDefault = False
    End Sub

    Private Sub btnAddDept_Click(sender As Object, e As RoutedEventArgs) Handles btnAddDept.Click
        AddEditPrompt.Caption = "Add New Item"
        txtName.Text = ""
        txtDesc.Text = ""
        ShowAddEditPrompt()

        'Reset the window so OK is the default option.
        btnClose.IsCancel = False
        btnClose.IsDefault = False
    End Sub

    ''' <summary>
    ''' Runs on every close of the prompt, whether by OK or Cancel, and first makes btnClose the
    ''' default and cancel button again.
    ''' </summary>
    Private Sub strPrompt_Closed(sender As Object, e As EventArgs) Handles AddEditPrompt.Closed

        btnClose.IsCancel = True
        btnClose.IsDefault = True

        ' DialogResult is True only after OK was pressed with a non-empty name.
        If AddEditPrompt.DialogResult Then

            If IsNothing(itemBeingEdited) Then

                Dim newDeptGroup As New DepartmentGroup(txtName.Text)
                newDeptGroup.Description = txtDesc.Text

                ' IsVisible is true only while the alternate-names list is actually displayed. It
                ' is only bound for a single waypoint, so that is the case where an alternate name
                ' is stored.
                If lbAltNames.IsVisible Then
                    If Not IsNothing(ecc) Then
                        ecc.Departments.Add(newDeptGroup)
                    ElseIf TypeOf Me.DataContext Is EllipseControl Then
                        DirectCast(Me.DataContext, EllipseControl).Departments.Add(newDeptGroup)
                    End If
                Else

                    ' The group joins the project list first, and that same object, now its last
                    ' entry, is added to the selection's Groups so it appears selected. For
                    ' example, if GroupsList held 3 items, index 3 is the new group.
                    GlobalFunctions.CurrentProjectData.GroupsList.Add(newDeptGroup)

                    If Not IsNothing(ecc) Then
                        ecc.Groups.Add(GlobalFunctions.CurrentProjectData.GroupsList(GlobalFunctions.CurrentProjectData.GroupsList.Count - 1))
                    ElseIf TypeOf Me.DataContext Is EllipseControl Then
                        DirectCast(Me.DataContext, EllipseControl).Groups.Add(GlobalFunctions.CurrentProjectData.GroupsList(GlobalFunctions.CurrentProjectData.GroupsList.Count - 1))
                    End If

                End If

            Else

                ' Edits change the shared object in place; both lists are refreshed so their item
                ' templates redraw the new name and description.
                itemBeingEdited.Name = txtName.Text
                itemBeingEdited.Description = txtDesc.Text

                lbDepts.Items.Refresh()
                lbAltNames.Items.Refresh()

            End If

        End If

        ' Cleared after every close, so the next prompt starts as an add unless an Edit button
        ' sets it again.
        itemBeingEdited = Nothing
        txtName.Text = ""
        txtDesc.Text = ""

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' An empty name yields False, so the Closed handler makes no change.
        If (Not String.IsNullOrEmpty(txtName.Text)) Then
            AddEditPrompt.DialogResult = True
        Else
            AddEditPrompt.DialogResult = False
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        AddEditPrompt.DialogResult = False
    End Sub

    ''' <summary>
    ''' Shared by the Edit and Remove buttons in the item templates, which are told apart by their
    ''' ToolTip text. The sender's DataContext is taken as the DepartmentGroup to act on.
    ''' </summary>
    Private Sub EditDeleteButton_Click(sender As Object, e As RoutedEventArgs)

        If TypeOf e.OriginalSource Is Button Then
            Dim btnColl As Button = CType(e.OriginalSource, Button)

            itemBeingEdited = sender.DataContext

            If btnColl.ToolTip = "Edit" Then

                txtName.Text = itemBeingEdited.Name
                txtDesc.Text = itemBeingEdited.Description
                AddEditPrompt.Caption = "Edit Item"
                ShowAddEditPrompt()

                'Reset the window so OK is the default option.
                btnClose.IsCancel = False
                btnClose.IsDefault = False

            ElseIf btnColl.ToolTip = "Remove" Then

                ' On a No answer nothing is removed, but itemBeingEdited is still cleared below.
                If System.Windows.MessageBox.Show("Are you sure?", "Remove Item", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                    ' department is late-bound as Object, so its Departments or Groups member is
                    ' resolved at run time on either the wrapper or the single EllipseControl.
                    Dim department As Object = Nothing
                    If Not IsNothing(ecc) Then
                        department = ecc
                    ElseIf TypeOf Me.DataContext Is EllipseControl Then
                        department = Me.DataContext
                    End If

                    If lbAltNames.IsVisible Then
                        If Not IsNothing(department) Then department.Departments.Remove(itemBeingEdited)
                    Else
                        ' A group is taken out of this selection's Groups and also out of the
                        ' project-wide GroupsList, so it no longer appears as a choice.
                        If Not IsNothing(department) Then department.Groups.Remove(itemBeingEdited)
                        GlobalFunctions.CurrentProjectData.GroupsList.Remove(itemBeingEdited)
                    End If

                End If

                ' Cleared only on the Remove path; Edit keeps the item until the prompt closes.
                itemBeingEdited = Nothing

            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter and Escape in either text box act as OK and Cancel. Those handlers ignore their
    ''' arguments, so passing Nothing works.
    ''' </summary>
    Private Sub txtDesc_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtDesc.KeyUp, txtName.KeyUp
        If e.Key = Windows.Input.Key.Enter Then
            btnOK_Click(Nothing, Nothing)
        ElseIf e.Key = Windows.Input.Key.Escape Then
            btnCancel_Click(Nothing, Nothing)
        End If
    End Sub


#End Region

    Private Sub lbNodes_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles lbNodes.PreviewMouseWheel

    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Moving focus to the button takes it off any text box, and DoEvents lets the resulting
    ''' focus-loss updates run before the window closes, so a value bound with the default LostFocus
    ''' trigger is written back first.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        btnClose.Focus()
        GlobalFunctions.DoEvents()
        mainChildWindow.Close()
    End Sub

    ''' <summary>
    ''' Setting DataContext to Nothing raises DataContextChanged, which exits at its Nothing check
    ''' without rebuilding anything.
    ''' </summary>
    Private Sub mainChildWindow_Closed(sender As Object, e As EventArgs) Handles mainChildWindow.Closed
        IsClosing = True
        GlobalDisplaySettings.IsNodePopupOpen = False
        Me.ecc = Nothing
        Me.acc = Nothing
        Me.nacc = Nothing

        Me.DataContext = Nothing
        gridAttr.DataContext = Nothing

        RaiseEvent Closed(sender, e)
    End Sub

    Private Sub mainChildWindow_Opened(sender As Object, e As EventArgs) Handles mainChildWindow.Opened
        GlobalDisplaySettings.IsNodePopupOpen = True
        RaiseEvent Opened(sender, e)
    End Sub

    ''' <summary>
    ''' Each of these three handlers only re-raises the wrapper's request under this control's
    ''' matching event.
    ''' </summary>
    Private Sub ecc_DeleteRequested(sender As EllipseControlCollection) Handles ecc.DeleteRequested
        RaiseEvent EllipseControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub acc_DeleteRequested(sender As ArcControlCollection) Handles acc.DeleteRequested
        RaiseEvent ArcControlCollection_DeleteRequested(sender)
    End Sub

    Private Sub nacc_DeleteRequested(sender As NodeArcCollection) Handles nacc.DeleteRequested
        RaiseEvent NodeArcCollection_DeleteRequested(sender)
    End Sub

#End Region

    ''' <summary>
    ''' FocusedElement puts the caret in the name box as soon as the prompt appears.
    ''' </summary>
    Private Sub ShowAddEditPrompt()
        'Allow the information to be edited.
        AddEditPrompt.FocusedElement = txtName
        AddEditPrompt.Show()
    End Sub

    Private Sub TabControl1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles TabControl1.SelectionChanged
        If e.AddedItems.Count > 0 Then
            ' Switching to the attributes tab sends keyboard focus straight to the name box.
            If e.AddedItems(0) Is tabAttr Then
                Me.txtBoxName.Focus()
            End If
        End If
    End Sub

    Private Sub tabAttr_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles tabAttr.GotFocus

    End Sub

    Private Sub NodeInfoPopUpControl_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Ctrl+Tab moves to the next tab and wraps from the last to the first. For example, with 4
        ' tabs, index 3 goes to 0. Collapsed tabs are skipped.
        If (Keyboard.Modifiers = ModifierKeys.Control OrElse Keyboard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Shift)) AndAlso e.Key = Key.Tab Then
            ' Marking the key handled stops the default Tab focus movement.
            e.Handled = True
            Dim idx As Integer = TabControl1.SelectedIndex
            Do
                ' Holding Shift as well reverses the direction, wrapping from index 0 to the last
                ' tab.
                If (Keyboard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Shift)) Then
                    idx = IIf(idx = 0, TabControl1.Items.Count - 1, idx - 1)
                Else
                    idx = IIf(idx = (TabControl1.Items.Count - 1), 0, idx + 1)
                End If
            Loop While CType(TabControl1.Items(idx), UIElement).Visibility = Windows.Visibility.Collapsed AndAlso idx <> TabControl1.SelectedIndex
            TabControl1.SelectedIndex = idx
        End If

    End Sub

End Class
