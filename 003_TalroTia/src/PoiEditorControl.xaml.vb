' Provides an editor panel that changes a POI's category name and image in place, on the POI held
' as DataContext. When a POI is assigned, its name, image and image path are snapshotted. Cancel
' writes that snapshot back, while Save requires all three values to be set. Both buttons clear
' DataContext before raising their event. Browse picks an image file and loads it straight into
' the bound POI.
Imports Odyssey
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Effects
Imports System.ComponentModel
Imports System.Windows.Ink
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports Xceed.Wpf.AvalonDock.Layout
Imports Xceed.Wpf.AvalonDock.Layout.Serialization
Imports System.IO
Imports System.Windows.Input
Imports System.Windows.Controls
Public Class PoiEditorControl

    ''' <summary>
    ''' Only read to choose the error title: when set, validation failures show "Create New Category
    ''' Error".
    ''' </summary>
    Public NewPoi As POI = Nothing
    Private OriginalName As String = String.Empty
    Private OriginalImage As BitmapImage
    Private OriginalImagePath As String = String.Empty
    ''' <summary>
    ''' Becomes true after the first successful pick; from then on, a POI without a usable path gets
    ''' no InitialDirectory, so the dialog chooses its own start folder.
    ''' </summary>
    Private HasOpenFileDialogOpenedAtLeastOnce As Boolean = False

    Public Event btnSave_Clicked()
    Public Event btnCancel_Clicked()

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        Dim ValidationOK As Boolean = True

        ' Moving focus off the text box lets a binding that updates on lost focus push the typed
        ' name into CategoryName before it is read below.
        If txtName.IsKeyboardFocused Then
            txtName.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
        End If

        ' DataContext must be a POI here; a Nothing or other type makes the cast or member access
        ' throw.
        Dim NewName As String = DirectCast(DataContext, POI).CategoryName
        Dim NewImagePath As String = DirectCast(DataContext, POI).ImageFilePath
        Dim NewImage As BitmapImage = DirectCast(DataContext, POI).Image

        ' Check for null values
        If String.IsNullOrEmpty(NewName) Then
            ValidationOK = False
        End If

        If String.IsNullOrEmpty(NewImagePath) Then
            ValidationOK = False
        End If

        If IsNothing(NewImage) Then
            ValidationOK = False
        End If
        ' End Check for null values

        If ValidationOK = True Then
            ' Setting Nothing raises DataContextChanged, which ignores Nothing, so the snapshot
            ' stays until the next POI arrives.
            DataContext = Nothing
            RaiseEvent btnSave_Clicked()
        Else
            If Not IsNothing(NewPoi) Then
                MessageBox.Show("All information must be set before saving.", "Create New Category Error", MessageBoxButton.OK)
            Else
                MessageBox.Show("All information must be set before saving.", "Save Category Changes Error", MessageBoxButton.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the snapshot onto the same object, undoing name edits and any image chosen through
    ''' Browse.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Dim tmpPoi As POI = DirectCast(DataContext, POI)
        tmpPoi.CategoryName = OriginalName
        tmpPoi.Image = OriginalImage
        tmpPoi.ImageFilePath = OriginalImagePath
        DataContext = Nothing
        RaiseEvent btnCancel_Clicked()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnBrowse.Click
        GlobalFunctions.IsOpenFileDialogOpen = True
        Dim dlg As New WpfCustomFileDialog.OpenFileDialog(Of OpenImageWindow)
        dlg.Filter = GlobalFunctions.OpenFileDialogFilter_Images
        dlg.Multiselect = False
        dlg.Title = "Select An Image"
        dlg.FileDlgStartLocation = WpfCustomFileDialog.AddonWindowLocation.Right
        dlg.FileDlgDefaultViewMode = WpfCustomFileDialog.NativeMethods.FolderViewMode.Title
        dlg.FileDlgOkCaption = "&Select"
        dlg.FileDlgEnableOkBtn = False

        Dim tmpPoi As POI = DirectCast(DataContext, POI)

        ' Example: for a path like C:\Pics\a.png whose folder exists, the dialog opens in C:\Pics.
        ' Otherwise, before any successful pick, it opens in My Pictures.
        If Not String.IsNullOrEmpty(tmpPoi.ImageFilePath) AndAlso Directory.Exists(Path.GetDirectoryName(tmpPoi.ImageFilePath)) Then
            dlg.InitialDirectory = Path.GetDirectoryName(tmpPoi.ImageFilePath)
        Else
            If HasOpenFileDialogOpenedAtLeastOnce = False Then
                dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            End If
        End If

        dlg.RestoreDirectory = True
        dlg.SetPlaces("c:\", Fix(17), Fix(6), Fix(25), Fix(39))

        Dim result? As Boolean = dlg.ShowDialog()
        GlobalFunctions.IsOpenFileDialogOpen = False
        ' ShowDialog returns a nullable result; a cancelled or empty result leaves the POI
        ' unchanged.
        If result.HasValue = True AndAlso result.Value = True Then
            HasOpenFileDialogOpenedAtLeastOnce = True
            tmpPoi.ImageFilePath = dlg.FileName
            tmpPoi.Image = Imaging.ImagePathToBitmapImage(dlg.FileName)
        End If
    End Sub

    Private Sub PoiEditorControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' The type check skips the snapshot for Nothing or non-POI values, keeping the previous
        ' originals.
        If Not IsNothing(DataContext) AndAlso TypeOf DataContext Is POI Then
            Dim tmpPoi As POI = DirectCast(DataContext, POI)
            OriginalName = tmpPoi.CategoryName
            OriginalImage = tmpPoi.Image
            OriginalImagePath = tmpPoi.ImageFilePath
        End If
    End Sub


End Class
