''' <summary>
''' Observable, named collection of POI objects with flags tracking whether the list is new, saved,
''' loaded and active. Activating one list switches every other list in GlobalFunctions.PoiLists
''' off. The global ActivePoiListChanged event fires only when a loaded list actually changes from
''' inactive to active.
''' </summary>
Public Class PoiList
    Inherits ObjectModel.ObservableCollection(Of POI)

    Public Event NameChanged()

    Private _Name As String = ""
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ' NameChanged fires only when the name really changes.
            If value <> _Name Then
                _Name = value
                RaiseEvent NameChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property QuotedName As String
        Get
            ' Wraps the name in double quotes, so Shops becomes "Shops".
            Return """" & _Name & """"
        End Get
    End Property

    Public Property IsReadOnly As Boolean = False

    Private _IsNewList As Boolean = False
    Public Property IsNewList As Boolean
        Get
            Return _IsNewList
        End Get
        Set(value As Boolean)
            ' Marking a list as new also marks it unsaved; clearing the flag leaves IsListSaved
            ' alone.
            If _IsNewList <> value Then
                If value = True Then
                    IsListSaved = False
                End If
            End If

            _IsNewList = value
        End Set
    End Property

    Public Property HasNewListBeenUploaded As Boolean = False

    Public Property IsListSaved As Boolean = True

    Private _IsActive As Boolean = True
    Public Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            Dim oldValue As Boolean = _IsActive
            _IsActive = value

            If _IsActive = True Then
                ' Setting other lists to False skips this loop in their setters, so the calls do
                ' not recurse.
                For Each PoiList As PoiList In GlobalFunctions.PoiLists
                    If Not PoiList Is Me Then
                        PoiList.IsActive = False
                    End If
                Next
            End If

            ' Setting True on an already active list, or on one not yet loaded, raises no global
            ' event.
            If _IsActive = True AndAlso _IsActive <> oldValue AndAlso IsLoaded = True Then
                GlobalFunctions.GlobalEventThingy.Raise_ActivePoiListChanged_Event()
            End If
        End Set
    End Property

    Public Property IsLoaded As Boolean = True

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal _Name As String)
        MyBase.New()
        Name = _Name
    End Sub

    Public Overloads Function Contains(ByVal searchCategoryName As String, ByVal searchImageFilePath As String, ByVal searchSubCategoryName As String) As Boolean
        ' True when any POI matches all three fields, ignoring case.
        Dim NumberOfIntances As Integer = Aggregate tmpPoi In Me
                Where tmpPoi.CategoryName.ToLower().Equals(searchCategoryName.ToLower()) _
                AndAlso tmpPoi.ImageFilePath.ToLower().Equals(searchImageFilePath.ToLower()) _
                AndAlso tmpPoi.SubCategoryName.ToLower().Equals(searchSubCategoryName.ToLower()) _
                Into Count()

        If NumberOfIntances > 0 Then Return True

        Return False
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
