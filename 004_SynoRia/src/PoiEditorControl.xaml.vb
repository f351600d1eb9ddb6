' Edits a POI supplied as the DataContext. When a POI is assigned, its name, image and image path
' are recorded; the user can then pick an image through a custom open-file dialog. Save checks
' that every field is set before raising its event, while Cancel writes the recorded values back
' first. Both clear DataContext, so the host must assign a POI again before the control is reused.
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO

Public Class PoiEditorControl
    Public Event btnSave_Clicked()
    Public Event btnCancel_Clicked()

    Public NewPoi As POI = Nothing
    Private OriginalName As String = String.Empty
    Private OriginalImage As System.Windows.Media.Imaging.BitmapImage
    Private OriginalImagePath As String = String.Empty
    ''' <summary>
    ''' Set after the first confirmed selection; from then on, a POI without a usable image folder
    ''' no longer starts the dialog in Pictures.
    ''' </summary>
    Private HasOpenFileDialogOpenedAtLeastOnce As Boolean = False

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        ' A missing category name, image path or loaded image blocks saving; here NewPoi only
        ' chooses the error caption.
        Dim Validated As Boolean = True
        ' Moving focus away lets a lost-focus binding on the name box commit the typed text before
        ' it is checked.
        If txtName.IsKeyboardFocused Then
            txtName.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
        End If

        Dim CurPOI As POI = CType(Me.DataContext, POI)

        If String.IsNullOrEmpty(CurPOI.CategoryName) Then
            Validated = False
        End If

        If String.IsNullOrEmpty(CurPOI.ImageFilePath) Then
            Validated = False
        End If

        If IsNothing(CurPOI.Image) Then
            Validated = False
        End If

        If Validated Then
            ' DataContextChanged ignores Nothing, so the recorded values are kept and not re-read.
            Me.DataContext = Nothing

            RaiseEvent btnSave_Clicked()
        Else
            If Not IsNothing(NewPoi) Then
                MessageBox.Show("All information must be set before saving.", "Create New Category Error", MessageBoxButton.OK)
            Else
                MessageBox.Show("All information must be set before saving.", "Save Category Changes Error", MessageBoxButton.OK)
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Dim CurPOI As POI = CType(Me.DataContext, POI)

        ' Edits go straight to the bound object, so they are undone here before the host is told.
        CurPOI.CategoryName = OriginalName
        CurPOI.Image = OriginalImage
        CurPOI.ImageFilePath = OriginalImagePath

        Me.DataContext = Nothing

        RaiseEvent btnCancel_Clicked()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnBrowse.Click
        ' Raised for the whole modal dialog and lowered once it returns, whatever the result.
        IsOpenFileDialogOpen = True

        Dim ofd As New WpfCustomFileDialog.OpenFileDialog(Of OpenImageWindow)
        ofd.Filter = OpenFileDialogFilter_Images
        ofd.Multiselect = False
        ofd.Title = "Select An Image"
        ofd.FileDlgStartLocation = WpfCustomFileDialog.AddonWindowLocation.Right
        ofd.FileDlgDefaultViewMode = WpfCustomFileDialog.NativeMethods.FolderViewMode.Title
        ofd.FileDlgOkCaption = "&Select"
        ofd.FileDlgEnableOkBtn = False

        Dim CurPOI As POI = CType(Me.DataContext, POI)

        ' The dialog opens in the current image's folder if it still exists.
        If Not String.IsNullOrEmpty(CurPOI.ImageFilePath) AndAlso Directory.Exists(Path.GetDirectoryName(CurPOI.ImageFilePath)) Then
            ofd.InitialDirectory = Path.GetDirectoryName(CurPOI.ImageFilePath)
        Else
            If Not HasOpenFileDialogOpenedAtLeastOnce Then
                ofd.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            End If
        End If
        ofd.RestoreDirectory = True
        ofd.SetPlaces(New Object() {"c:\", Fix(17), Fix(6), Fix(25), Fix(39)})

        Dim Result As Boolean? = ofd.ShowDialog()

        IsOpenFileDialogOpen = False

        ' A cancelled or closed dialog leaves the POI unchanged.
        If Result.HasValue AndAlso Result.Value Then
            HasOpenFileDialogOpenedAtLeastOnce = True

            CurPOI.ImageFilePath = ofd.FileName
            CurPOI.Image = Imaging.ImagePathToBitmapImage(ofd.FileName)
        End If
    End Sub

    Private Sub PoiEditorControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' A new snapshot is taken for each POI assigned; other values keep the previous one.
        If Not IsNothing(Me.DataContext) AndAlso TypeOf Me.DataContext Is POI Then
            Dim POI As POI = CType(Me.DataContext, POI)

            OriginalName = POI.CategoryName
            OriginalImage = POI.Image
            OriginalImagePath = POI.ImageFilePath
        End If
    End Sub
End Class
