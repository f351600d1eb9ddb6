' Stand-in for WpfCustomFileDialog: the standard Microsoft.Win32.OpenFileDialog, with the add-on window (a WindowAddOnBase) shown beside it as a preview.
Namespace WpfCustomFileDialog

    Public Enum AddonWindowLocation
        Right = 1
        RightTop = 2
    End Enum

    ''' <summary>Shell special-folder ids (CSIDL) that SetPlaces takes.</summary>
    Public Enum SpecialFolders
        Favorites = 6
        MyComputer = 17
        CommonDesktopDirectory = 25
        MyPictures = 39
    End Enum

    Public Enum CSIDL
        CSIDL_FAVORITES = 6
        CSIDL_DRIVES = 17
        CSIDL_COMMON_DESKTOPDIRECTORY = 25
        CSIDL_MYPICTURES = 39
    End Enum

    Public NotInheritable Class NativeMethods
        ''' <summary>Shell folder-view modes; 28718 is the tiles view.</summary>
        Public Enum FolderViewMode
            Tiles = 28718
            Title = 28718
            FVM_TILE = 28718
        End Enum
    End Class

    Public Interface IFileDlgExt
        Property FileDlgEnableOkBtn As Boolean
        Event EventFileNameChanged(sender As IFileDlgExt, filePath As String)
        Event EventFolderNameChanged(sender As IFileDlgExt, filePath As String)
        Event EventFilterChanged(sender As IFileDlgExt, index As Integer)
    End Interface

    ''' <summary>Base of the add-on window; ParentDialog is set before it is shown.</summary>
    Public Class WindowAddOnBase
        Inherits Window

        Public Property ParentDialog As IFileDlgExt
    End Class

    ''' <summary>
    ''' The first Open on a file hands it to the add-on (EventFolderNameChanged, EventFilterChanged, EventFileNameChanged) and keeps the
    ''' dialog open so the preview shows; Open on the same file again closes the dialog, if the add-on left FileDlgEnableOkBtn set.
    ''' FileDlgDefaultViewMode and FileDlgOkCaption are kept; the standard dialog offers no way to apply them.
    ''' </summary>
    Public Class OpenFileDialog(Of T As {WindowAddOnBase, New})
        Implements IFileDlgExt

        Public Event EventFileNameChanged(sender As IFileDlgExt, filePath As String) Implements IFileDlgExt.EventFileNameChanged
        Public Event EventFolderNameChanged(sender As IFileDlgExt, filePath As String) Implements IFileDlgExt.EventFolderNameChanged
        Public Event EventFilterChanged(sender As IFileDlgExt, index As Integer) Implements IFileDlgExt.EventFilterChanged

        Public Property Filter As String
        Public Property Multiselect As Boolean
        Public Property Title As String
        Public Property InitialDirectory As String
        Public Property RestoreDirectory As Boolean
        Public Property FileName As String = ""
        Public Property FileDlgStartLocation As AddonWindowLocation = AddonWindowLocation.Right
        Public Property FileDlgDefaultViewMode As NativeMethods.FolderViewMode = NativeMethods.FolderViewMode.Tiles
        Public Property FileDlgOkCaption As String
        Public Property FileDlgEnableOkBtn As Boolean = True Implements IFileDlgExt.FileDlgEnableOkBtn
        Private ReadOnly _places As New List(Of Microsoft.Win32.FileDialogCustomPlace)

        ''' <summary>Folders shown in the dialog's side bar: paths, or CSIDL numbers.</summary>
        Public Sub SetPlaces(ParamArray places As Object())
            _places.Clear()
            For Each p In places
                If TypeOf p Is String Then
                    _places.Add(New Microsoft.Win32.FileDialogCustomPlace(CStr(p)))
                ElseIf CInt(p) = SpecialFolders.MyComputer Then
                    _places.Add(New Microsoft.Win32.FileDialogCustomPlace(New Guid("0AC0837C-BBF8-452A-850D-79D08E667CA7")))
                ElseIf Environment.GetFolderPath(CInt(p)) <> "" Then
                    _places.Add(New Microsoft.Win32.FileDialogCustomPlace(Environment.GetFolderPath(CInt(p))))
                End If
            Next
        End Sub

        Public Function ShowDialog() As Boolean?
            Dim dlg As New Microsoft.Win32.OpenFileDialog With {.Filter = Filter, .Multiselect = Multiselect, .Title = Title,
                .InitialDirectory = InitialDirectory, .RestoreDirectory = RestoreDirectory, .FileName = If(FileName, "")}
            _places.ForEach(Sub(p) dlg.CustomPlaces.Add(p))
            Dim addOn As New T With {.ParentDialog = Me, .ShowInTaskbar = False, .ShowActivated = False, .Topmost = True, .WindowStartupLocation = WindowStartupLocation.Manual}
            If Double.IsNaN(addOn.Width) Then addOn.Width = 320
            If Double.IsNaN(addOn.Height) Then addOn.Height = 420
            Dim area = SystemParameters.WorkArea
            addOn.Left = area.Right - addOn.Width
            addOn.Top = If(FileDlgStartLocation = AddonWindowLocation.RightTop, area.Top, area.Top + (area.Height - addOn.Height) / 2)
            Dim previewed As String = Nothing
            AddHandler dlg.FileOk, Sub(s, e)
                                       Dim isNew = dlg.FileName <> previewed
                                       If isNew Then
                                           previewed = dlg.FileName
                                           RaiseEvent EventFolderNameChanged(Me, IO.Path.GetDirectoryName(dlg.FileName))
                                           RaiseEvent EventFilterChanged(Me, dlg.FilterIndex)
                                           RaiseEvent EventFileNameChanged(Me, dlg.FileName)
                                       End If
                                       e.Cancel = isNew OrElse Not FileDlgEnableOkBtn
                                   End Sub
            addOn.Show()
            Try
                Dim result = dlg.ShowDialog()
                If result = True Then FileName = dlg.FileName
                Return result
            Finally
                addOn.Close()
            End Try
        End Function
    End Class

End Namespace
