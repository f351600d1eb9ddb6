''' <summary>
''' An observable collection of POIs that also carries a name and flags for saved, new, uploaded,
''' loaded, read-only and active states. Setting IsActive to True switches off every other list in
''' PoiLists, and raises the active-list-changed event only when this list goes from inactive to
''' active while loaded. Setting IsNewList to True also marks the list unsaved, and NameChanged
''' fires only when the name really changes.
''' </summary>
Public Class PoiList
    Inherits ObjectModel.ObservableCollection(Of POI)


    Public Event NameChanged()

    Private _Name As String = ""
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If value = _Name Then Exit Property

            _Name = value

            RaiseEvent NameChanged()
        End Set
    End Property

    Public ReadOnly Property QuotedName() As String
        Get
            ' Wraps the name in double quote characters, so Name Main gives "Main" with the quotes
            ' included.
            Return Chr(34) & _Name & Chr(34)
        End Get
    End Property

    Public Property IsReadOnly() As Boolean = False

    Private _IsNewList As Boolean = False
    Public Property IsNewList() As Boolean
        Get
            Return _IsNewList
        End Get
        Set(ByVal value As Boolean)
            'If value the same as _isNewList, do nothing
            If _IsNewList = value Then
                _IsNewList = value
                Return
            End If

            ' Only a change to True clears IsListSaved; changing to False leaves the saved state
            ' alone.
            If value Then
                IsListSaved = False
            End If

            _IsNewList = value
        End Set
    End Property

    Public Property HasNewListBeenUploaded() As Boolean = False

    Private _IsListSaved As Boolean = True
    Public Property IsListSaved() As Boolean
        Get
            Return _IsListSaved
        End Get
        Set(ByVal value As Boolean)
            _IsListSaved = value
        End Set
    End Property

    Private _IsActive As Boolean = True
    'Only 1 PoiList can be active at any given time.
    Public Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            ' The old value is kept so the event below fires only on a change from inactive to
            ' active.
            Dim wasActive As Boolean = _IsActive
            _IsActive = value

            'Since we just set this list to active, deactivate the others
            If _IsActive Then
                For Each pl As PoiList In PoiLists
                    ' Each other list gets False through this same setter, which skips both the
                    ' loop and the event, so the cascade stops after one level.
                    If Not pl Is Me Then pl.IsActive = False
                Next
            End If

            'The active list just changed, update the global POI list with these POIs
            If _IsActive AndAlso Not _IsActive = wasActive AndAlso IsLoaded Then
                GlobalEventThingy.Raise_ActivePoiListChanged_Event()
            End If
        End Set
    End Property

    Private _IsLoaded As Boolean = True
    Public Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
        Set(ByVal value As Boolean)
            _IsLoaded = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal _Name As String)
        Name = _Name
    End Sub

    Public Function Contains(ByVal searchCategoryName As String, ByVal searchImageFilePath As String, ByVal searchSubCategoryName As String) As Boolean
        ' All three fields must match, each compared in lowercase; one matching POI is enough to
        ' return True.
        If Not (Me.Where(Function(p) p.CategoryName.ToLower.Equals(searchCategoryName.ToLower) AndAlso p.ImageFilePath.ToLower.Equals(searchImageFilePath.ToLower) AndAlso p.SubCategoryName.ToLower.Equals(searchSubCategoryName.ToLower)).Count > 0) Then
            Return False
        End If

        Return True
    End Function


    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
