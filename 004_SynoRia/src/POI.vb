' Models a point of interest as a bindable object with an image and its path, a category and
' subcategory, a visibility flag and an IsNull flag. Setters raise PropertyChanged so bound views
' refresh. The path and category setters also push the replaced non-empty value onto history
' lists. Three commands are created on first read and cached; they raise the edit, delete and
' new-list events with this instance as sender. Each command reports it cannot execute while
' IsNull is True.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media.Imaging

Public Class POI
    Implements INotifyPropertyChanged

    Public Event MenuItemEdit_Clicked(sender As POI)
    Public Event MenuItemDelete_Clicked(sender As POI)
    Public Event MenuItemNewList_Clicked(sender As POI)

    ''' <summary>
    ''' Marks a placeholder entry; all three command can-execute checks return False while this is
    ''' True, so the menu events never fire for it.
    ''' </summary>
    Public Property IsNull() As Boolean
        Get
            Return _IsNull
        End Get
        Set(value As Boolean)
            _IsNull = value
            OnPropertyChanged("IsNull")
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever bitmap is currently
    ''' assigned, moving automatically when Image is replaced.
    ''' </summary>
    Private WithEvents _image As BitmapImage = Nothing
    Private _ImageThumb As BitmapImage = Nothing
    Private _ImageBtnThumb As BitmapImage = Nothing

    Private _imgPath As String = ""
    ''' <summary>
    ''' History lists grow without bound; each holds earlier values in the order they were replaced,
    ''' and empty values are never added.
    ''' </summary>
    Private _prevImgPaths As List(Of String) = New List(Of String)
    Private _poiCategory As String = ""
    Private _poiSubCategory As String = ""
    Private _prevCategoryNames As List(Of String) = New List(Of String)
    Private _IsNull As Boolean = False


    Public Property Image() As BitmapImage
        Get
            Return _image
        End Get
        Set(value As BitmapImage)
            _image = value
            OnPropertyChanged("Image")
        End Set
    End Property

    Public Property ImageFilePath() As String
        Get
            Return _imgPath
        End Get
        Set(value As String)
            ' Example: with "a.png" stored, setting "b.png" appends "a.png" to PrevImgPaths; going
            ' from "" to "a.png" records nothing. A value of Nothing replacing a non-empty path
            ' would fail on ToLower below.
            If String.IsNullOrEmpty(_imgPath) = False AndAlso _imgPath <> value Then
                Me.PrevImgPaths.Add(_imgPath)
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

    Public Property PrevImgPaths() As List(Of String)
        Get
            Return _prevImgPaths
        End Get
        Set(value As List(Of String))
            _prevImgPaths = value
            OnPropertyChanged("PrevImgPaths")
        End Set
    End Property

    Public ReadOnly Property ImageFileName() As String
        Get
            Dim imgName As String = ""
            Try
                ' If GetFileName throws, the empty Catch leaves the result as an empty string.
                imgName = Path.GetFileName(_imgPath)

                If _imgPath.ToLower.Contains("http://") AndAlso _imgPath.Contains("%23") Then
                    imgName = imgName.Replace("%23", "#")
                End If
            Catch ex As Exception

            End Try
            Return imgName
        End Get
    End Property

    Public Property CategoryName() As String
        Get
            Return _poiCategory
        End Get
        Set(value As String)
            ' Same history rule as ImageFilePath: only a non-empty category that actually differs
            ' from the new value is recorded, and notification fires only on a real change.
            If String.IsNullOrEmpty(_poiCategory) = False AndAlso _poiCategory <> value Then
                Me.PrevCategoryNames.Add(_poiCategory)
            End If

            If _poiCategory <> value Then
                _poiCategory = value
                OnPropertyChanged("CategoryName")
            End If
        End Set
    End Property

    Public Property PrevCategoryNames() As List(Of String)
        Get
            Return _prevCategoryNames
        End Get
        Set(value As List(Of String))
            _prevCategoryNames = value
            OnPropertyChanged("PrevCategoryNames")
        End Set
    End Property

    Public Property SubCategoryName() As String
        Get
            Return _poiSubCategory
        End Get
        Set(value As String)
            ' No history and no equality check here; every assignment raises PropertyChanged, even
            ' with the same value.
            _poiSubCategory = value
            OnPropertyChanged("SubCategoryName")
        End Set
    End Property

    Public Sub New()
        IsVisible = True
    End Sub

    Public Sub New(ByVal img As BitmapImage, ByVal poiCategory As String, ByVal imgPath As String, Optional ByVal poiSubCategory As String = "")
        IsVisible = True
        Me.Image = img
        ' Fields start empty, so these first assignments add nothing to the history lists.
        Me.ImageFilePath = imgPath
        Me.CategoryName = poiCategory
        Me.SubCategoryName = poiSubCategory
    End Sub

    Public Sub New(ByVal poiCategory As String, ByVal imgPath As String, Optional ByVal poiSubCategory As String = "")
        IsVisible = True

        ImageFilePath = imgPath
        CategoryName = poiCategory
        SubCategoryName = poiSubCategory

    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


    Private _IsVisible As Boolean
    Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            _IsVisible = value
        End Set
    End Property

    Public ReadOnly Property OnMenuItemEditClick() As System.Windows.Input.ICommand
        Get
            ' Built once and cached in the backing field, so bindings always get the same command
            ' instance.
            If _OnMenuItemEditClick Is Nothing Then
                _OnMenuItemEditClick = New RelayCommand(Sub() OnMenuItemEditClickExecute(), Function() OnMenuItemEditClickCanExecute())
            End If
            Return _OnMenuItemEditClick
        End Get
    End Property
    Private _OnMenuItemEditClick As System.Windows.Input.ICommand

    Private Function OnMenuItemEditClickCanExecute() As Boolean
        If Me.IsNull Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub OnMenuItemEditClickExecute()
        RaiseEvent MenuItemEdit_Clicked(Me)
    End Sub


    Public ReadOnly Property OnMenuItemDeleteClick() As System.Windows.Input.ICommand
        Get
            If _OnMenuItemDeleteClick Is Nothing Then
                _OnMenuItemDeleteClick = New RelayCommand(Sub() OnMenuItemDeleteClickExecute(), Function() OnMenuItemDeleteClickCanExecute())
            End If
            Return _OnMenuItemDeleteClick
        End Get
    End Property
    Private _OnMenuItemDeleteClick As System.Windows.Input.ICommand

    Private Function OnMenuItemDeleteClickCanExecute() As Boolean
        If Me.IsNull Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub OnMenuItemDeleteClickExecute()
        RaiseEvent MenuItemDelete_Clicked(Me)
    End Sub

    Public ReadOnly Property OnMenuItemNewListClick() As System.Windows.Input.ICommand
        Get
            If _OnMenuItemNewListClick Is Nothing Then
                _OnMenuItemNewListClick = New RelayCommand(Sub() OnMenuItemNewListClickExecute(), Function() OnMenuItemNewListClickCanExecute())
            End If
            Return _OnMenuItemNewListClick
        End Get
    End Property
    Private _OnMenuItemNewListClick As System.Windows.Input.ICommand

    Private Function OnMenuItemNewListClickCanExecute() As Boolean
        If Me.IsNull Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub OnMenuItemNewListClickExecute()
        RaiseEvent MenuItemNewList_Clicked(Me)
    End Sub

    Private Sub _image_DecodeFailed(sender As Object, e As System.Windows.Media.ExceptionEventArgs) Handles _image.DecodeFailed

    End Sub

    Private Sub _image_DownloadFailed(sender As Object, e As System.Windows.Media.ExceptionEventArgs) Handles _image.DownloadFailed

    End Sub

End Class
