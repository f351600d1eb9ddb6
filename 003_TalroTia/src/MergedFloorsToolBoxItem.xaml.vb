' A WPF user control for one floor in a toolbox list. It shows and edits the floor's name and
' number, lets the user pick a map image for the floor's graph panel, and offers deletion. The
' constructor binds FloorName and FloorNumber two-way to the label, text box and up-down control,
' and it creates MyGraphPanel before any image can be loaded into it. A mouse-up selects the item,
' which restyles its border and raises Selected. Deletion only raises DeleteRequested after
' confirmation; removing the item is up to whoever handles that event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports Xceed.Wpf.Toolkit

Public Class MergedFloorsToolBoxItem
#Region "Dependency Properties"

    Public Shared MyGraphPanelProperty As DependencyProperty = DependencyProperty.Register("MyGraphPanel", GetType(MultiFloorGraphPanel), GetType(MergedFloorsToolBoxItem))
    Public Shared FloorNameProperty As DependencyProperty = DependencyProperty.Register("FloorName", GetType(String), GetType(MergedFloorsToolBoxItem), New PropertyMetadata("Floor Name here *DepProp*"))
    ''' <summary>
    ''' FloorNumber starts at 5 until a value is bound or set.
    ''' </summary>
    Public Shared FloorNumberProperty As DependencyProperty = DependencyProperty.Register("FloorNumber", GetType(Integer), GetType(MergedFloorsToolBoxItem), New PropertyMetadata(5))
#End Region

#Region "Event Definitions"
    ''' <summary>
    ''' Raised every time IsSelected is set to True, even if the item was already selected; nothing
    ''' is raised on deselection.
    ''' </summary>
    Public Event Selected(ByVal sender As MergedFloorsToolBoxItem)
    Public Event DeleteRequested(ByVal sender As MergedFloorsToolBoxItem)
#End Region

#Region "Property Wrappers for Dependency Properties"
    ''' <summary>
    ''' IsSelected uses a plain field rather than a dependency property, so the setter is the only
    ''' place that keeps the border look in step with the flag.
    ''' </summary>
    Private _IsSelected As Boolean = False

    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
            ' No comparison with the old value is made, so setting True again repaints the border
            ' and raises Selected again.
            If (value = True) Then
                'The control is being selected.
                Me.SelectedBorder.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 208, 229, 255))
                Me.SelectedBorder.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 125, 159, 216))

                'Fire the "Selected" event
                RaiseEvent Selected(Me)
            Else
                'The control is being deselected
                Me.SelectedBorder.Background = System.Windows.Media.Brushes.Transparent
                Me.SelectedBorder.BorderBrush = System.Windows.Media.Brushes.Transparent
            End If
        End Set
    End Property


    Public Property MyGraphPanel As MultiFloorGraphPanel
        Get
            Return DirectCast(Me.GetValue(MyGraphPanelProperty), MultiFloorGraphPanel)
        End Get
        Set(ByVal value As MultiFloorGraphPanel)
            Me.SetValue(MyGraphPanelProperty, value)
        End Set
    End Property

    Public Property FloorName As String
        Get
            Return DirectCast(Me.GetValue(FloorNameProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FloorNameProperty, value)
        End Set
    End Property

    Public Property FloorNumber As Integer
        Get
            Return DirectCast(Me.GetValue(FloorNumberProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetValue(FloorNumberProperty, value)
        End Set
    End Property

#End Region

    Private Sub MergedFloorsToolBoxItem_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The text block shows the Content of lbNorth's selected item and follows each selection
        ' change; it is empty while nothing is selected. Because this runs in Loaded, the binding
        ' is set again each time the control is reloaded.
        Dim myBinding As System.Windows.Data.Binding = New System.Windows.Data.Binding("SelectedItem.Content")
        myBinding.Source = lbNorth

        txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, myBinding)
    End Sub

    Private Sub MergedFloorsToolBoxItem_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseUp
        ' A release of any mouse button anywhere over the control selects it.
        Me.IsSelected = True
    End Sub

    Private Sub TextBox1_GotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus
        ' The text box acts as a picker rather than a typing field: gaining focus opens the image
        ' dialog, so the context menu is closed first.
        Me.ctxMnuFloorOpts.IsOpen = False
        ' Move focus off the box so that reactivating the window does not put it back here.
        Keyboard.ClearFocus()
        FocusManager.SetFocusedElement(FocusManager.GetFocusScope(Me.TextBox1), Nothing)

        'Prep the dialog
        Dim dlg = New WpfCustomFileDialog.OpenFileDialog(Of OpenImageWindow)()
        dlg.Filter = GlobalFunctions.OpenFileDialogFilter_Images
        dlg.Multiselect = False
        dlg.Title = "Select A Map Image"
        dlg.FileDlgStartLocation = WpfCustomFileDialog.AddonWindowLocation.Right
        dlg.FileDlgDefaultViewMode = WpfCustomFileDialog.NativeMethods.FolderViewMode.Tiles
        dlg.FileDlgOkCaption = "&Select"
        ' The OK button starts disabled.
        dlg.FileDlgEnableOkBtn = False
        dlg.InitialDirectory = GlobalFunctions.DefaultMapImagesDir
        dlg.RestoreDirectory = True
        dlg.SetPlaces("c:\", Fix(WpfCustomFileDialog.SpecialFolders.MyComputer), Fix(WpfCustomFileDialog.SpecialFolders.Favorites), Fix(WpfCustomFileDialog.SpecialFolders.CommonDesktopDirectory), Fix(WpfCustomFileDialog.SpecialFolders.MyPictures))

        'Show the dialog
        Dim showResult? As Boolean = dlg.ShowDialog()

        'Clear the IsOpenFileDialogOpen flag
        GlobalFunctions.IsOpenFileDialogOpen = False

        'Handle the results
        If showResult.HasValue AndAlso showResult.Value Then
            'Load the Floor Image
            Me.TextBox1.Text = IO.Path.GetFileName(dlg.FileName)
            ' The image is loaded from the chosen file's path, which relies on the constructor
            ' having created MyGraphPanel. The path is kept alongside it. A cancelled dialog
            ' (False or no value) leaves the text, image and path unchanged.
            Me.MyGraphPanel.MapImage = New System.Windows.Media.Imaging.BitmapImage(New Uri(dlg.FileName))
            Me.MyGraphPanel.MapImagePath = dlg.FileName

        End If

    End Sub

    Private Sub DeleteFloorToolStripMenuItem_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click
        'Get confirmation

        Dim MsgResult As MessageBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Floor", Xceed.Wpf.Toolkit.MessageBoxButtonEx.YesNoCancel)

        ' No, Cancel or closing the box all return here without raising the event.
        If MsgResult <> MessageBoxResult.Yes Then
            Return
        End If

        'Raise the DeleteRequested event
        RaiseEvent DeleteRequested(Me)
    End Sub

    Private Sub nupFloorNumber_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles nupFloorNumber.ValueChanged

    End Sub

    Private Sub lbNorth_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lbNorth.SelectionChanged
        ' The dropdown is closed only once it is loaded, so selection changes before then do
        ' nothing.
        If Me.ddbNorth.IsLoaded Then
            Me.ddbNorth.IsOpen = False
        End If
    End Sub

    Sub New()

        Me.InitializeComponent()

        ' Bindings in the markup without an explicit source resolve against the running
        ' application object.
        Me.DataContext = Application.Current

        ' Each item gets its own panel, which can later be replaced through the property.
        Me.MyGraphPanel = New MultiFloorGraphPanel()

        ' One Binding object serves both the label and the text box, so edits in txtFloorName
        ' write back to FloorName and the label follows.
        Dim myBinding As New System.Windows.Data.Binding("FloorName")
        myBinding.Source = Me
        myBinding.Mode = System.Windows.Data.BindingMode.TwoWay
        Me.lblFloorName.SetBinding(TextBlock.TextProperty, myBinding)
        Me.txtFloorName.SetBinding(TextBox.TextProperty, myBinding)


        myBinding = New System.Windows.Data.Binding("FloorNumber")
        myBinding.Source = Me
        myBinding.Mode = System.Windows.Data.BindingMode.TwoWay
        ' The up-down's Value is Integer? while FloorNumber is Integer, so this two-way binding
        ' converts between the nullable and plain types.
        Me.nupFloorNumber.SetBinding(Xceed.Wpf.Toolkit.Primitives.UpDownBase(Of Integer?).ValueProperty, myBinding)

    End Sub

End Class
