' Presents a multi-selection of EllipseControl objects as one editable object. Each tri-state flag
' reads True when all controls have it, False when none do and Nothing when they are mixed;
' writing it assigns the value to each control and raises a single PropertyChanged. The
' constructor builds Groups from the project groups every control already has and Departments from
' the merged departments of all controls. It then hooks CollectionChanged so items added to or
' removed from either list are pushed into each control. The OnDelete command performs no deletion
' itself; it only raises DeleteRequested for a subscriber.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Input

Public Class EllipseControlCollection
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised with this instance by OnDelete, and the handler is responsible for the actual
    ''' removal.
    ''' </summary>
    Public Event DeleteRequested(sender As EllipseControlCollection)


    Dim _MyList As List(Of EllipseControl)
    ''' <summary>
    ''' The wrapped controls. Other members index this list directly, so it must be set (the
    ''' constructor does so), and Poi additionally needs at least one entry. Swapping the list
    ''' afterwards does not rebuild Groups or Departments.
    ''' </summary>
    Public Property MyList As List(Of EllipseControl)
        Get
            Return _MyList
        End Get
        Set(ByVal value As List(Of EllipseControl))
            _MyList = value
        End Set
    End Property


    Dim _Departments As ObservableCollection(Of DepartmentGroup)
    ''' <summary>
    ''' Replacing the collection through this setter does not attach Departments_CollectionChanged
    ''' to the new one, so its edits are not pushed to the controls. Only the collection that
    ''' InitDepartments creates is hooked.
    ''' </summary>
    Public Property Departments As ObservableCollection(Of DepartmentGroup)
        Get
            Return _Departments
        End Get
        Set(ByVal value As ObservableCollection(Of DepartmentGroup))
            _Departments = value
        End Set
    End Property

    ''' <summary>
    ''' Only Add and Remove are propagated; Replace, Move and Reset leave the controls unchanged.
    ''' The Contains checks skip a control that already holds an added department or lacks a removed
    ''' one, so no duplicates are created.
    ''' </summary>
    Private Sub Departments_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add Then
            For Each item As DepartmentGroup In e.NewItems
                For i = 0 To MyList.Count - 1
                    If Not MyList(i).Departments.Contains(item) Then
                        MyList(i).Departments.Add(item)
                    End If
                Next
            Next
        ElseIf e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Remove Then
            For Each item As DepartmentGroup In e.OldItems
                For i = 0 To MyList.Count - 1
                    If MyList(i).Departments.Contains(item) Then
                        MyList(i).Departments.Remove(item)
                    End If
                Next
            Next
        End If
    End Sub


    Dim _Groups As ObservableCollection(Of DepartmentGroup)
    ''' <summary>
    ''' As with Departments, only the collection created in InitGroups has the sync handler
    ''' attached.
    ''' </summary>
    Public Property Groups As ObservableCollection(Of DepartmentGroup)
        Get
            Return _Groups
        End Get
        Set(ByVal value As ObservableCollection(Of DepartmentGroup))
            _Groups = value
        End Set
    End Property

    ''' <summary>
    ''' Same propagation as Departments_CollectionChanged, applied to each control's Groups.
    ''' </summary>
    Private Sub Groups_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add Then
            For Each item As DepartmentGroup In e.NewItems
                For i = 0 To MyList.Count - 1
                    If Not MyList(i).Groups.Contains(item) Then
                        MyList(i).Groups.Add(item)
                    End If
                Next
            Next
        ElseIf e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Remove Then
            For Each item As DepartmentGroup In e.OldItems
                For i = 0 To MyList.Count - 1
                    If MyList(i).Groups.Contains(item) Then
                        MyList(i).Groups.Remove(item)
                    End If
                Next
            Next
        End If
    End Sub

    Public Property IsKiosk As Boolean?
        Get
            Dim previous As Boolean?

            ' Both flags start True, and each control clears one of them. Example: True, False,
            ' True clears both, giving Nothing. With an empty list neither flag is cleared, and
            ' the getter returns True because allTrue is tested first.
            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                Dim thisOne = True
                If MyList(i).IsKiosk = thisOne Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next

            If allTrue Then
                previous = True
            ElseIf allFalse Then
                previous = False
            Else
                previous = Nothing
            End If
            Return previous
        End Get
        Set(ByVal value As Boolean?)
            ' Assigns the value, Nothing included, to each control, then raises PropertyChanged
            ' once for the aggregate rather than once per control.
            For i = 0 To MyList.Count - 1
                MyList(i).IsKiosk = value
            Next


            OnPropertyChanged("IsKiosk")
        End Set
    End Property

    ''' <summary>
    ''' Same all/none/mixed aggregation as IsKiosk, read from each control's IsWayPoint.
    ''' </summary>
    Public Property IsWayPoint As Boolean?
        Get
            Dim previous As Boolean?

            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                If MyList(i).IsWayPoint Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next

            If allTrue Then
                previous = True
            ElseIf allFalse Then
                previous = False
            Else
                previous = Nothing
            End If
            Return previous
        End Get
        Set(ByVal value As Boolean?)

            Dim i As Integer
            For i = 0 To MyList.Count - 1
                MyList(i).IsWayPoint = value
            Next
            OnPropertyChanged("IsWayPoint")
        End Set
    End Property
    Public Property IsPassable As Boolean?
        Get
            Dim previous As Boolean?

            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                If MyList(i).IsPassable Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next

            If allTrue Then
                previous = True
            ElseIf allFalse Then
                previous = False
            Else
                previous = Nothing
            End If
            Return previous
        End Get
        Set(ByVal value As Boolean?)
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                MyList(i).IsPassable = value
            Next
            OnPropertyChanged("IsPassable")
        End Set
    End Property
    Public Property IsAccessible As Boolean?
        Get
            Dim previous As Boolean?

            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                If MyList(i).IsAccessible Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next

            If allTrue Then
                previous = True
            ElseIf allFalse Then
                previous = False
            Else
                previous = Nothing
            End If
            Return previous
        End Get
        Set(ByVal value As Boolean?)
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                MyList(i).IsAccessible = value
            Next
            OnPropertyChanged("IsAccessible")
        End Set
    End Property

    Public Property IsBuildingEntrance As Boolean?
        Get
            Dim previous As Boolean?

            Dim allTrue As Boolean = True
            Dim allFalse As Boolean = True
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                If MyList(i).IsBuildingEntrance Then
                    allFalse = False
                Else
                    allTrue = False
                End If
            Next

            If allTrue Then
                previous = True
            ElseIf allFalse Then
                previous = False
            Else
                previous = Nothing
            End If
            Return previous
        End Get
        Set(ByVal value As Boolean?)
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                MyList(i).IsBuildingEntrance = value
            Next
            OnPropertyChanged("IsBuildingEntrance")
        End Set
    End Property

    Dim _PoiCategoryName As String = ""
    Public Property PoiCategoryName As String
        Get
            Return _PoiCategoryName
        End Get
        Set(ByVal value As String)
            ' Notifies only on change, so reads of Poi, which assign this on every call, raise
            ' nothing when the name is already current.
            If _PoiCategoryName <> value Then
                _PoiCategoryName = value
                OnPropertyChanged("PoiCategoryName")
            End If
        End Set
    End Property
    Public Property Poi As POI
        Get
            ' Compares every control's Poi with the first one by CategoryName, not by reference:
            ' two Nothings count as the same, while one Nothing and one set value count as
            ' different. Example: categories A, A and Nothing give Nothing and an empty
            ' PoiCategoryName.
            Dim allTheSame As Boolean = True

            If MyList.Count > 1 Then
                For i = 1 To MyList.Count - 1
                    If Not IsNothing(MyList(i).Poi) AndAlso IsNothing(MyList(0).Poi) Then
                        allTheSame = False
                        Exit For
                    ElseIf IsNothing(MyList(i).Poi) AndAlso Not IsNothing(MyList(0).Poi) Then
                        allTheSame = False
                        Exit For

                    ElseIf Not IsNothing(MyList(i).Poi) AndAlso Not IsNothing(MyList(0).Poi) Then
                        If Not MyList(i).Poi.CategoryName = MyList(0).Poi.CategoryName Then
                            allTheSame = False
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Reading Poi also refreshes PoiCategoryName as a side effect. When all controls
            ' agree, the first control's Poi is returned. MyList(0) is read even for a single
            ' control, so the list needs at least one entry.
            If allTheSame Then
                If Not IsNothing(MyList(0).Poi) Then
                    PoiCategoryName = MyList(0).Poi.CategoryName
                Else
                    PoiCategoryName = ""
                End If
                Return MyList(0).Poi
            Else
                PoiCategoryName = ""
                Return Nothing
            End If

        End Get
        Set(ByVal value As POI)
            Dim i As Integer
            For i = 0 To MyList.Count - 1
                MyList(i).Poi = value
            Next
            OnPropertyChanged("Poi")

            ' Keeps PoiCategoryName in step with the value just assigned, after Poi itself has
            ' been announced.
            If Not IsNothing(value) Then
                PoiCategoryName = value.CategoryName
            Else
                PoiCategoryName = ""
            End If
        End Set
    End Property
    Private _OnDelete As RelayCommand
    Public ReadOnly Property OnDelete As ICommand
        Get
            ' Created lazily on first read and then reused, so bindings always receive the same
            ' command instance, which can always execute.
            If _OnDelete Is Nothing Then _OnDelete = New RelayCommand(Sub(param) Me.OnDeleteExecute(), Function(param) Me.OnDeleteCanExecute())
            Return _OnDelete
        End Get
    End Property
    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function

    Private Sub OnDeleteExecute()
        RaiseEvent DeleteRequested(Me)
    End Sub

    Sub New(L As List(Of EllipseControl))
        ' Groups and Departments are built from this list, so it has to be stored before the two
        ' Init calls.
        MyList = L

        InitGroups()
        InitDepartments()
        Dim cct As String = ""
    End Sub

    Private Sub InitGroups()
        Groups = New ObservableCollection(Of DepartmentGroup)
        Dim allTheSame As Boolean = True

        ' Intersection: a project group from GlobalFunctions.CurrentProjectData.GroupsList is kept
        ' only if Contains finds it in every control's Groups, so groups held by only some
        ' controls are left out. With an empty list every project group qualifies.
        For Each item As DepartmentGroup In GlobalFunctions.CurrentProjectData.GroupsList
            allTheSame = True
            For i = 0 To MyList.Count - 1
                If Not MyList(i).Groups.Contains(item) Then
                    allTheSame = False
                    Exit For
                End If
            Next
            If allTheSame Then
                Groups.Add(item)
            End If
        Next

        ' The handler is attached after the initial fill, so building the list does not push those
        ' groups back into the controls.
        AddHandler Groups.CollectionChanged, AddressOf Groups_CollectionChanged
    End Sub
    Private Sub InitDepartments()
        Departments = New ObservableCollection(Of DepartmentGroup)
        Dim Deps As New List(Of DepartmentGroup)
        Dim i As Integer
        Dim j As Integer
        For i = 0 To MyList.Count - 1
            For Each Dept As DepartmentGroup In MyList(i).Departments
                If Deps.Count = 0 Then
                    Deps.Add(Dept)
                Else
                    Dim itemExists As Boolean = False
                    For j = 0 To Deps.Count - 1
                        ' Union with case-insensitive de-duplication: a department is skipped if
                        ' one already collected has the same Name and Description ignoring case.
                        ' For example, Sales/HQ and sales/hq collapse into the first instance met.
                        ' Name and Description are lowercased directly, so both need a value.
                        If Deps(j).Name.ToLower = Dept.Name.ToLower AndAlso Deps(j).Description.ToLower = Dept.Description.ToLower Then
                            itemExists = True
                            Exit For
                        End If
                    Next
                    If Not itemExists Then
                        Deps.Add(Dept)
                    End If
                End If
            Next
        Next
        For Each item As DepartmentGroup In Deps
            Dim allTrue As Boolean = True
            If allTrue Then
                Departments.Add(item)
            End If
        Next
        ' Attached only after the fill, for the same reason as in InitGroups.
        AddHandler Departments.CollectionChanged, AddressOf Departments_CollectionChanged
    End Sub

#Region "INOTIFY_J"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
