' Holds one point of interest for a WPF view: an image, its file path or URL, and a category and
' sub category, each reported through PropertyChanged so bound controls refresh. Changing the path
' or the category pushes the old non-empty value onto a history list. Three menu commands are
' created on first read and kept, and each one raises an event carrying this instance. While
' IsNull is True, the commands report that they cannot run. The constructors set their values
' through the properties, so notification and path encoding apply from the start.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Media

Public Class POI
    Implements INotifyPropertyChanged

#Region " Properties "
    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever BitmapImage is currently
    ''' assigned, so replacing the image moves the handlers to the new one.
    ''' </summary>
    Private WithEvents _image As BitmapImage = Nothing
    Private _ImageThumb As BitmapImage = Nothing
    Private _ImageBtnThumb As BitmapImage = Nothing
    Private _imgPath As String = ""
    Private _prevImgPaths As New List(Of String)
    Private _poiCategory As String = ""
    Private _poiSubCategory As String = ""
    Private _prevCategoryNames As New List(Of String)
    ''' <summary>
    ''' Marks a placeholder item; the three command can-execute checks read it.
    ''' </summary>
    Private _IsNull As Boolean = False

    'Fields
    Public Event MenuItemEdit_Clicked(sender As POI)
    ''' <summary>
    ''' These events pass the POI itself, so one listener subscribed to many items can tell which
    ''' item's menu was used.
    ''' </summary>
    Public Event MenuItemDelete_Clicked(sender As POI)
    Public Event MenuItemNewList_Clicked(sender As POI)
    Private _IsVisible As Boolean


    Public Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(ByVal value As Boolean)
            _IsVisible = value
        End Set
    End Property

    Public Property IsNull() As Boolean
        Get
            Return _IsNull
        End Get
        Set(ByVal value As Boolean)
            _IsNull = value
            OnPropertyChanged("IsNull")
        End Set
    End Property
    ''' <summary> POI Image </summary>
    Public Property Image() As BitmapImage
        Get
            Return _image
        End Get
        Set(ByVal value As BitmapImage)
            _image = value
            OnPropertyChanged("Image")
        End Set
    End Property
    ''' <summary> Path to POI Image </summary>
    Public Property ImageFilePath() As String
        Get
            Return _imgPath
        End Get
        Set(ByVal value As String)
            ' History gets the old path only when one existed and it differs from the new value:
            ' going from "a.jpg" to "b.jpg" adds "a.jpg", and the first assignment from "" adds
            ' nothing. The comparison is against the stored value, which may already hold %23 in
            ' place of #.
            If String.IsNullOrEmpty(_imgPath) = False AndAlso _imgPath <> value Then
                PrevImgPaths.Add(_imgPath)
            End If
            If _imgPath <> value Then
                _imgPath = value
                If _imgPath.ToLower.Contains("http://") AndAlso _imgPath.Contains("#") Then
                    _imgPath = _imgPath.Replace("#", "%23")
                End If
                OnPropertyChanged("ImageFilePath")
            End If
        End Set
    End Property
    ''' <summary> History of Image Paths </summary>
    Public Property PrevImgPaths() As List(Of String)
        Get
            Return _prevImgPaths
        End Get
        Set(ByVal value As List(Of String))
            _prevImgPaths = value
            OnPropertyChanged("PrevImgPaths")
        End Set
    End Property
    ''' <summary> POI Image File Name </summary>
    Public ReadOnly Property ImageFileName() As String
        Get
            Dim ret As String = ""
            Try
                ret = Path.GetFileName(_imgPath)
                If _imgPath.ToLower.Contains("http://") AndAlso _imgPath.Contains("%23") Then
                    ret = ret.Replace("%23", "#")
                End If
            Catch ex As Exception

            End Try
            Return ret
        End Get
    End Property
    ''' <summary> Currently Assigned Category </summary>
    Public Property CategoryName() As String
        Get
            Return _poiCategory
        End Get
        Set(ByVal value As String)
            ' Same history rule as ImageFilePath: a change from "Food" to "Parks" records "Food",
            ' and repeating "Parks" records nothing and raises no notification.
            If String.IsNullOrEmpty(_poiCategory) = False AndAlso _poiCategory <> value Then
                PrevCategoryNames.Add(_poiCategory)
            End If
            If _poiCategory <> value Then
                _poiCategory = value
                OnPropertyChanged("CategoryName")
            End If

        End Set
    End Property
    ''' <summary> History of Category List Names </summary>
    Public Property PrevCategoryNames() As List(Of String)
        Get
            Return _prevCategoryNames
        End Get
        Set(ByVal value As List(Of String))
            _prevCategoryNames = value
            OnPropertyChanged("PrevCategoryNames")
        End Set
    End Property
    ''' <summary> Currently Assigned Sub Category </summary>
    Public Property SubCategoryName() As String
        Get
            Return _poiSubCategory
        End Get
        Set(ByVal value As String)
            ' Unlike the category, this setter keeps no history and notifies even when the value
            ' is unchanged.
            _poiSubCategory = value
            OnPropertyChanged("SubCategoryName")
        End Set
    End Property


#End Region


#Region " Constructor "
    ''' <summary> New Photo of Interest </summary>
    Public Sub New()
        Me.IsVisible = True
    End Sub

    ''' <summary> New Photo of Interest </summary>
    Public Sub New(img As BitmapImage, poiCategory As String, imgPath As String, Optional poiSubCategory As String = "")
        Me.IsVisible = True
        ' Every field still holds "" here, so neither the path nor the category setter adds a
        ' history entry during construction.
        Me.Image = img
        Me.ImageFilePath = imgPath
        Me.CategoryName = poiCategory
        Me.SubCategoryName = poiSubCategory
    End Sub

    ''' <summary> New Photo of Interest </summary>
    Public Sub New(poiCategory As String, imgPath As String, Optional poiSubCategory As String = "")
        Me.IsVisible = True
        Me.ImageFilePath = imgPath
        Me.CategoryName = poiCategory
        Me.SubCategoryName = poiSubCategory
    End Sub

#End Region

#Region " Property Changed Handler "

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        ' The property name is a plain string and must match the property exactly, or bound
        ' controls will not refresh.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region " Menu Items "
    Private _OnMenuItemEditClick As RelayCommand
    Public ReadOnly Property OnMenuItemEditClick() As ICommand
        Get
            ' The command is built once and cached, so the binding always receives the same
            ' instance.
            If (_OnMenuItemEditClick Is Nothing) Then
                _OnMenuItemEditClick = New RelayCommand(Sub() OnMenuItemEditClickExecute(), Function() OnMenuItemEditClickCanExecute())
            End If
            Return _OnMenuItemEditClick
        End Get
    End Property
    Private Function OnMenuItemEditClickCanExecute() As Boolean
        ' Disables the command for placeholder items, which leaves the edit menu entry inactive.
        If IsNull Then Return False
        Return True
    End Function
    Private Sub OnMenuItemEditClickExecute()
        ' Only raises the event; the edit itself is done by whatever subscribed to
        ' MenuItemEdit_Clicked.
        RaiseEvent MenuItemEdit_Clicked(Me)
    End Sub

    Private _OnMenuItemDeleteClick As RelayCommand
    Public ReadOnly Property OnMenuItemDeleteClick() As ICommand
        Get
            If (_OnMenuItemDeleteClick Is Nothing) Then
                _OnMenuItemDeleteClick = New RelayCommand(Sub() OnMenuItemDeleteClickExecute(), Function() OnMenuItemDeleteClickCanExecute())
            End If
            Return _OnMenuItemDeleteClick
        End Get
    End Property
    Private Function OnMenuItemDeleteClickCanExecute() As Boolean
        ' Same IsNull rule as the edit command, applied to delete.
        If IsNull Then Return False
        Return True
    End Function
    Private Sub OnMenuItemDeleteClickExecute()
        RaiseEvent MenuItemDelete_Clicked(Me)
    End Sub

    Private _OnMenuItemNewListClick As RelayCommand
    Public ReadOnly Property OnMenuItemNewListClick() As ICommand
        Get
            If (_OnMenuItemNewListClick Is Nothing) Then
                _OnMenuItemNewListClick = New RelayCommand(Sub() OnMenuItemNewListClickExecute(), Function() OnMenuItemNewListClickCanExecute())
            End If
            Return _OnMenuItemNewListClick
        End Get
    End Property
    Private Function OnMenuItemNewListClickCanExecute() As Boolean
        ' Same IsNull rule, applied to the new-list entry.
        If IsNull Then Return False
        Return True
    End Function
    Private Sub OnMenuItemNewListClickExecute()
        RaiseEvent MenuItemNewList_Clicked(Me)
    End Sub


#End Region

#Region "private handlers"

    ''' <summary>
    ''' Decode failures from the current image arrive here and are handled without any action; the
    ''' Image property keeps its value.
    ''' </summary>
    Private Sub _image_DecodeFailed(sender As Object, e As System.Windows.Media.ExceptionEventArgs) Handles _image.DecodeFailed
    End Sub

    ''' <summary>
    ''' Download failures of an image loaded from a URL arrive here and are likewise handled without
    ''' any action.
    ''' </summary>
    Private Sub _image_DownloadFailed(sender As Object, e As System.Windows.Media.ExceptionEventArgs) Handles _image.DownloadFailed
    End Sub
#End Region
End Class
