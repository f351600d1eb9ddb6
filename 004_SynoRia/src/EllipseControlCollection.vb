' Presents several selected EllipseControl items as one editable object for data binding. Each
' tri-state flag reads True or False when all items agree and Nothing when they differ, and
' writing a flag pushes the value to every item. Groups and Departments are built once in the
' constructor, and later Add or Remove changes to either collection are copied onto each item. Poi
' reports a shared point of interest only when all items agree on it, and refreshes
' PoiCategoryName as a side effect. OnDelete raises DeleteRequested so the owner can act on the
' whole selection.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Input

Public Class EllipseControlCollection
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Raised by the OnDelete command with this collection as sender; what deletion means is left
    ''' to the handler.
    ''' </summary>
    Public Event DeleteRequested(sender As EllipseControlCollection)
    ''' <summary>
    ''' The selected items that every aggregate property reads from and writes to; it is the list
    ''' reference passed to the constructor.
    ''' </summary>
    Public Property MyList As List(Of EllipseControl)
    Public Property Departments As ObservableCollection(Of DepartmentGroup)
    ''' <summary>
    ''' Mirrors edits of Departments onto each item: an added department goes to items lacking it,
    ''' and a removed one leaves items holding it. Contains uses the item's own equality, not the
    ''' name-and-description match InitDepartments uses. Actions other than Add and Remove are not
    ''' forwarded.
    ''' </summary>
    Private Sub Departments_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Add Then
            For Each D As DepartmentGroup In e.NewItems
                For i As Integer = 0 To MyList.Count - 1
                    If Not MyList(i).Departments.Contains(D) Then
                        MyList(i).Departments.Add(D)
                    End If
                Next
            Next
        ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
            For Each D As DepartmentGroup In e.OldItems
                For i As Integer = 0 To MyList.Count - 1
                    If MyList(i).Departments.Contains(D) Then
                        MyList(i).Departments.Remove(D)
                    End If
                Next
            Next
        End If
    End Sub
    Public Property Groups As ObservableCollection(Of DepartmentGroup)
    ''' <summary>
    ''' Same forwarding as for Departments, applied to Groups: only Add and Remove reach the items.
    ''' </summary>
    Private Sub Groups_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Add Then
            For Each G As DepartmentGroup In e.NewItems
                For i As Integer = 0 To MyList.Count - 1
                    If Not MyList(i).Groups.Contains(G) Then
                        MyList(i).Groups.Add(G)
                    End If
                Next
            Next
        ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
            For Each G As DepartmentGroup In e.OldItems
                For i As Integer = 0 To MyList.Count - 1
                    If MyList(i).Groups.Contains(G) Then
                        MyList(i).Groups.Remove(G)
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' The two flags start True and each item clears one of them, so all-true gives True, all-false
    ''' gives False and any mix gives Nothing. For example, items True, False, True clear both flags
    ''' and return Nothing. An empty list clears neither and returns True.
    ''' </summary>
    Public Property IsKiosk As Boolean?
        Get
            Dim chk As Boolean? = Nothing
            Dim chk_true As Boolean = True
            Dim chk_false As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsKiosk Then
                    chk_false = False
                Else
                    chk_true = False
                End If
            Next
            If chk_true Then : chk = True
            ElseIf chk_false Then : chk = False
            End If
            Return chk
        End Get
        Set(value As Boolean?)
            ' Writes the same value to every item, then notifies with this property's name only.
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsKiosk = value
            Next
            OnPropertyChanged("IsKiosk")
        End Set
    End Property
    ''' <summary>
    ''' Same all-agree rule as IsKiosk, applied to the items' IsWayPoint flags.
    ''' </summary>
    Public Property IsWayPoint As Boolean?
        Get
            Dim chk As Boolean? = Nothing
            Dim chk_true As Boolean = True
            Dim chk_false As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsWayPoint Then
                    chk_false = False
                Else
                    chk_true = False
                End If
            Next
            If chk_true Then : chk = True
            ElseIf chk_false Then : chk = False
            End If
            Return chk
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsWayPoint = value
            Next
            OnPropertyChanged("IsWayPoint")
        End Set
    End Property
    ''' <summary>
    ''' Same all-agree rule as IsKiosk, applied to IsPassable.
    ''' </summary>
    Public Property IsPassable As Boolean?
        Get
            Dim chk As Boolean? = Nothing
            Dim chk_true As Boolean = True
            Dim chk_false As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsPassable Then
                    chk_false = False
                Else
                    chk_true = False
                End If
            Next
            If chk_true Then : chk = True
            ElseIf chk_false Then : chk = False
            End If
            Return chk
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsPassable = value
            Next
            OnPropertyChanged("IsPassable")
        End Set
    End Property
    ''' <summary>
    ''' Same all-agree rule as IsKiosk, applied to IsAccessible.
    ''' </summary>
    Public Property IsAccessible As Boolean?
        Get
            Dim chk As Boolean? = Nothing
            Dim chk_true As Boolean = True
            Dim chk_false As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsAccessible Then
                    chk_false = False
                Else
                    chk_true = False
                End If
            Next
            If chk_true Then : chk = True
            ElseIf chk_false Then : chk = False
            End If
            Return chk
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsAccessible = value
            Next
            OnPropertyChanged("IsAccessible")
        End Set
    End Property
    ''' <summary>
    ''' Same all-agree rule as IsKiosk, applied to IsBuildingEntrance.
    ''' </summary>
    Public Property IsBuildingEntrance As Boolean?
        Get
            Dim chk As Boolean? = Nothing
            Dim chk_true As Boolean = True
            Dim chk_false As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If MyList(i).IsBuildingEntrance Then
                    chk_false = False
                Else
                    chk_true = False
                End If
            Next
            If chk_true Then : chk = True
            ElseIf chk_false Then : chk = False
            End If
            Return chk
        End Get
        Set(value As Boolean?)
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).IsBuildingEntrance = value
            Next
            OnPropertyChanged("IsBuildingEntrance")
        End Set
    End Property
    ''' <summary>
    ''' Category of the shared Poi, refreshed by the Poi getter and setter; empty when the selection
    ''' has no single shared Poi.
    ''' </summary>
    Dim _PoiCategoryName As String = ""
    Public Property PoiCategoryName As String
        Get
            Return _PoiCategoryName
        End Get
        Set(value As String)
            ' Notifies only on a real change, so repeated Poi reads that recompute the same name
            ' raise nothing.
            If _PoiCategoryName <> value Then
                _PoiCategoryName = value
                OnPropertyChanged("PoiCategoryName")
            End If
        End Set
    End Property
    Public Property Poi As POI
        Get
            ' Compares each later item with the first: a mismatch in having a Poi, or two Poi
            ' values with different CategoryName, marks the selection as mixed. Matching is by
            ' category name only, so distinct Poi objects of one category still count as shared.
            ' For example, categories A, A, B stop at the third item, and the getter returns
            ' Nothing.
            Dim mult As Boolean = True
            If MyList.Count > 1 Then
                For i As Integer = 1 To MyList.Count - 1
                    If Not IsNothing(MyList(i).Poi) AndAlso IsNothing(MyList(0).Poi) Then
                        mult = False
                        Exit For
                    ElseIf IsNothing(MyList(i).Poi) AndAlso Not IsNothing(MyList(0).Poi) Then
                        mult = False
                        Exit For
                    ElseIf Not IsNothing(MyList(i).Poi) AndAlso Not IsNothing(MyList(0).Poi) AndAlso MyList(i).Poi.CategoryName <> MyList(0).Poi.CategoryName Then
                        mult = False
                        Exit For
                    End If
                Next
            End If
            ' Reading this property updates PoiCategoryName, which can raise that property's
            ' change notification during a binding read.
            If mult Then
                If Not IsNothing(MyList(0).Poi) Then
                    PoiCategoryName = MyList(0).Poi.CategoryName
                Else
                    PoiCategoryName = ""
                End If
                ' When all agree, the first item's Poi stands for the whole selection.
                Return MyList(0).Poi
            Else
                PoiCategoryName = ""
                Return Nothing
            End If

        End Get
        Set(value As POI)
            ' Assigns the same Poi to every item, then keeps PoiCategoryName in step with it.
            For i As Integer = 0 To MyList.Count - 1
                MyList(i).Poi = value
            Next
            OnPropertyChanged("Poi")
            If Not IsNothing(value) Then
                PoiCategoryName = value.CategoryName
            Else
                PoiCategoryName = ""
            End If
        End Set
    End Property
    Private _OnDelete As ICommand
    Public ReadOnly Property OnDelete As ICommand
        Get
            ' Created on first read and reused afterwards.
            If _OnDelete Is Nothing Then
                _OnDelete = New RelayCommand(AddressOf OnDeleteExecute, AddressOf OnDeleteCanExecute)
            End If
            Return _OnDelete
        End Get
    End Property
    ''' <summary>
    ''' Deletion is always allowed.
    ''' </summary>
    Private Function OnDeleteCanExecute() As Boolean
        Return True
    End Function
    Private Sub OnDeleteExecute()
        RaiseEvent DeleteRequested(Me)
    End Sub
    ''' <summary>
    ''' InitGroups and InitDepartments read MyList, so it must be assigned first.
    ''' </summary>
    Public Sub New(ByVal L As List(Of EllipseControl))
        MyList = L
        InitGroups()
        InitDepartments()
    End Sub
    ''' <summary>
    ''' Groups holds only those project groups found in every item, an intersection; with an empty
    ''' list every project group qualifies, because no item can fail the check.
    ''' </summary>
    Private Sub InitGroups()
        Groups = New ObservableCollection(Of DepartmentGroup)
        For Each group In CurrentProjectData.GroupsList
            Dim IsInEveryEllipse As Boolean = True
            For i As Integer = 0 To MyList.Count - 1
                If Not MyList(i).Groups.Contains(group) Then
                    IsInEveryEllipse = False
                    Exit For
                End If
            Next
            If IsInEveryEllipse Then
                Groups.Add(group)
            End If
        Next
        ' Attached after filling, so the initial Adds are not copied back onto the items.
        AddHandler Groups.CollectionChanged, AddressOf Groups_CollectionChanged
    End Sub
    ''' <summary>
    ''' Departments is a union of all items' departments, unlike Groups. Duplicates are dropped by
    ''' comparing Name and Description case-insensitively, and the first instance met is kept. For
    ''' example, two items each holding a department with the same name and description yield one
    ''' entry, taken from the earlier item.
    ''' </summary>
    Private Sub InitDepartments()
        Departments = New ObservableCollection(Of DepartmentGroup)
        Dim mycombineddepartments As New List(Of DepartmentGroup)
        For i As Integer = 0 To MyList.Count - 1
            For Each MyDepartment In MyList(i).Departments
                If mycombineddepartments.Count = 0 Then
                    mycombineddepartments.Add(MyDepartment)
                Else
                    Dim found As Boolean = False
                    For d As Integer = 0 To mycombineddepartments.Count - 1
                        If mycombineddepartments(d).Name.ToLower = MyDepartment.Name.ToLower AndAlso mycombineddepartments(d).Description.ToLower = MyDepartment.Description.ToLower Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        mycombineddepartments.Add(MyDepartment)
                    End If
                End If
            Next
        Next
        For Each MyDepartment In mycombineddepartments
            Departments.Add(MyDepartment)
        Next
        ' Attached last for the same reason as in InitGroups.
        AddHandler Departments.CollectionChanged, AddressOf Departments_CollectionChanged
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
