Imports System.Windows.Media.Imaging

Public Class MapImage
    Property MapType As String = ""
    ''' <summary>
    ''' -1 is the default for an unset building or floor; being nullable, both may also hold
    ''' Nothing.
    ''' </summary>
    Public BuildingId As Integer? = -1
    Public FloorNumber As Integer? = -1
    Public Url As String = ""
    Public FloorName As String = ""

    ' for some reason, BitmapImage will have no height and width until parent forces a render pass
    ' setting image.Source directly from a LoadAsync call isn't good enough.
    ' need to set Height and width explicitely, grab RenderedGeometry.Bounds,
    ' or delay assigning Source until Image has DownloadCompleted event going off
    ' delayed approach is simplest
    Public WithEvents bitImg As BitmapImage = Nothing

    ''' <summary>
    ''' Being WithEvents, assigning a new BitmapImage to bitImg moves this handler to it.
    ''' </summary>
    Private Sub BitmapImage_DownloadCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles bitImg.DownloadCompleted
        ApiHelper.FixBitMap(Me)
    End Sub
End Class
