' A WPF user control that edits one floor's name, number and map image, and gives each floor its
' own MultiFloorGraphPanel. A mouse-up sets IsSelected, which highlights a border and raises
' Selected so the host can react. DeleteRequested is raised only after the user confirms with Yes.
' The constructor binds the name and number editors two-way to dependency properties, and Loaded
' binds the north caption to the list's current selection. Focusing TextBox1 opens an image
' picker, guarded by a shared flag, and writes the chosen image and path into the graph panel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports Xceed.Wpf.Toolkit
Imports WpfCustomFileDialog

Public Class MergedFloorsToolBoxItem
    Inherits UserControl

#Region "Properties/DPEnumeration"
    Public Event Selected(sender As MergedFloorsToolBoxItem)
    Public Event DeleteRequested(sender As MergedFloorsToolBoxItem)

    ''' <summary>
    ''' The setter raises Selected every time True is assigned, even when the item is already
    ''' selected. Setting False only clears the highlight, and deselecting other items is left to
    ''' whoever handles Selected.
    ''' </summary>
    Private _IsSelected As Boolean = False
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value

            If value = True Then
                Me.SelectedBorder.Background = New SolidColorBrush(Color.FromArgb(255, 208, 229, 255))
                Me.SelectedBorder.BorderBrush = New SolidColorBrush(Color.FromArgb(255, 125, 159, 216))

                RaiseEvent Selected(Me)
            Else
                Me.SelectedBorder.Background = Brushes.Transparent
                Me.SelectedBorder.BorderBrush = Brushes.Transparent
            End If

        End Set
    End Property

    ''' <summary>
    ''' Registered without a default, so the value stays Nothing until the constructor assigns a new
    ''' panel.
    ''' </summary>
    Public Shared MyGraphPanelProperty As DependencyProperty = DependencyProperty.Register("MyGraphPanel", _
        GetType(MultiFloorGraphPanel), GetType(MergedFloorsToolBoxItem))
    Public Property MyGraphPanel() As MultiFloorGraphPanel
        Get
            Return GetValue(MyGraphPanelProperty)
        End Get
        Set(value As MultiFloorGraphPanel)
            SetValue(MyGraphPanelProperty, value)
        End Set
    End Property

    Public Shared FloorNameProperty As DependencyProperty = DependencyProperty.Register("FloorName", _
        GetType(String), GetType(MergedFloorsToolBoxItem), New PropertyMetadata("Floor Name here *DepProp*"))
    Public Property FloorName() As String
        Get
            Return GetValue(FloorNameProperty)
        End Get
        Set(value As String)
            SetValue(FloorNameProperty, value)
        End Set
    End Property

    Public Shared FloorNumberProperty As DependencyProperty = DependencyProperty.Register("FloorNumber", _
        GetType(Integer), GetType(MergedFloorsToolBoxItem), New PropertyMetadata(5))
    Public Property FloorNumber() As Integer
        Get
            Return GetValue(FloorNumberProperty)
        End Get
        Set(value As Integer)
            SetValue(FloorNumberProperty, value)
        End Set
    End Property


#End Region

    Private Sub MergedFloorsToolBoxItem_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The caption follows the Content of whichever lbNorth item is selected, so picking a new
        ' item updates the text without any code.
        Dim bind As New Binding("SelectedItem.Content")
        bind.Source = Me.lbNorth
        Me.txtBlkDdbNorth.SetBinding(TextBlock.TextProperty, bind)
    End Sub

#Region "UI Click Handlers"
    Private Sub MergedFloorsToolBoxItem_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
        ' Any mouse-up that bubbles up to the control selects it, including one from a child
        ' element.
        Me.IsSelected = True
    End Sub

    Private Sub TextBox1_GotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs) Handles TextBox1.GotKeyboardFocus
        ' The shared flag stops a second dialog from opening if focus returns to the box while the
        ' modal dialog is still open.
        If IsOpenFileDialogOpen Then Exit Sub
        ' Closes the options menu so it does not stay open behind the dialog.
        Me.ctxMnuFloorOpts.IsOpen = False
        Dim OpenImageDialog As New OpenFileDialog(Of OpenImageWindow)
        OpenImageDialog.Filter = OpenFileDialogFilter_Images
        OpenImageDialog.Multiselect = False
        OpenImageDialog.Title = "Select A Map Image"
        OpenImageDialog.FileDlgStartLocation = AddonWindowLocation.Right
        OpenImageDialog.FileDlgDefaultViewMode = NativeMethods.FolderViewMode.Title
        OpenImageDialog.FileDlgOkCaption = "&Select"
        OpenImageDialog.FileDlgEnableOkBtn = False
        OpenImageDialog.InitialDirectory = DefaultMapImagesDir
        OpenImageDialog.RestoreDirectory = True
        OpenImageDialog.SetPlaces("c:\",
                                  Fix(SpecialFolders.MyComputer),
                                  Fix(SpecialFolders.Favorites),
                                  Fix(SpecialFolders.CommonDesktopDirectory),
                                  Fix(SpecialFolders.MyPictures))
        ' The flag is set just before the modal call and cleared after it returns, which covers
        ' the whole time the dialog is on screen.
        IsOpenFileDialogOpen = True
        Dim result As System.Nullable(Of Boolean) = OpenImageDialog.ShowDialog
        IsOpenFileDialogOpen = False


        ' A cancelled or closed dialog returns False or no value, so only an explicit True changes
        ' the panel.
        If result.HasValue AndAlso result.Value = True Then
            ' Only the file name is shown in the box, while the full path goes to MapImagePath and
            ' is used to load the bitmap.
            Me.TextBox1.Text = System.IO.Path.GetFileName(OpenImageDialog.FileName)
            Me.MyGraphPanel.MapImage = New System.Windows.Media.Imaging.BitmapImage(New System.Uri(OpenImageDialog.FileName))
            Me.MyGraphPanel.MapImagePath = OpenImageDialog.FileName

        End If
    End Sub

    Private Sub DeleteFloorToolStripMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DeleteFloorToolStripMenuItem.Click
        Dim mb_res = Xceed.Wpf.Toolkit.MessageBox.Show("This action cannot be undone.  Do you want to continue?", "Confirm Delete Floor", MessageBoxButtonEx.YesNo)

        If mb_res = MessageBoxResult.Yes Then
            ' The control does not remove itself; the host that handles this event must do that.
            RaiseEvent DeleteRequested(Me)
        End If
    End Sub

#End Region

#Region "Events"

    Private Sub nupFloorNumber_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles nupFloorNumber.ValueChanged
    End Sub

    Private Sub lbNorth_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lbNorth.SelectionChanged
        ' The check skips closing the drop-down when the selection changes before ddbNorth is
        ' loaded, such as during startup.
        If Me.ddbNorth.IsLoaded Then
            Me.ddbNorth.IsOpen = False
        End If
    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' XAML bindings that have no explicit source resolve against the Application object.
        MyBase.DataContext = Application.Current

        ' Each item gets its own panel, so floors never share map or graph state.
        Me.MyGraphPanel = New MultiFloorGraphPanel()

        ' The same binding object is used for both targets, so text edited in txtFloorName reaches
        ' the label through the FloorName property.
        Dim bind As New Binding("FloorName")
        bind.Source = Me
        bind.Mode = BindingMode.TwoWay
        lblFloorName.SetBinding(TextBlock.TextProperty, bind)
        txtFloorName.SetBinding(TextBox.TextProperty, bind)


        bind = New Binding("FloorNumber")
        bind.Source = Me
        bind.Mode = BindingMode.TwoWay
        nupFloorNumber.SetBinding(IntegerUpDown.ValueProperty, bind)

    End Sub

End Class
