' Keeps a filtered, category-sorted copy of a POI collection for binding. Setting OrigList, Filter
' or SubCategoryFilter only marks the result dirty, and ApplyFilter must then be called to rebuild
' List. FilterApplied is raised each time ApplyFilter finishes, whether it rebuilt, skipped or
' failed. With both filters empty the result is built at once on the caller's thread. Otherwise a
' BackgroundWorker filters a snapshot, and its result lands in List when the worker completes.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq

Public Class FilteredPoiList
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Dirty flags, read and cleared by ApplyFilter. DidFilterChange is set again after a failed
    ''' background run, so the next call retries.
    ''' </summary>
    Dim DidFilterChange As Boolean = False
    Dim DidOrigListChange As Boolean = False

    Private WithEvents bw As BackgroundWorker


    Public Event FilterApplied()

    ''' <summary>
    ''' When true, POIs whose IsNull is True are dropped in both the immediate and the background
    ''' path.
    ''' </summary>
    Public Property DoExcludeNullPoi As Boolean = False
    Property OrigList As ObservableCollection(Of POI)
        Get
            Return _OrigList
        End Get
        Set(value As ObservableCollection(Of POI))
            ' A Nothing value is always stored, because IsNothing short-circuits before Equals.
            ' Assigning the WithEvents field also moves the CollectionChanged handler to the new
            ' collection.
            If IsNothing(value) OrElse Not (value.Equals(_OrigList)) Then
                _OrigList = value
                DidFilterChange = True
                OnPropertyChanged("OrigList")
            End If
        End Set
    End Property
    Property List As ObservableCollection(Of POI)
        Get
            Return _List
        End Get
        Set(value As ObservableCollection(Of POI))
            If Not value.Equals(_List) Then
                _List = value
                OnPropertyChanged("List")
            End If
        End Set
    End Property

    Private _Filter As String = ""
    Property Filter As String
        Get
            Return _Filter
        End Get
        Set(value As String)

            If (_Filter <> value) Then
                DidFilterChange = True
                _Filter = value
                OnPropertyChanged("Filter")
            End If

        End Set
    End Property

    Private _SubCategoryFilter As String = ""
    Public Overloads Property SubCategoryFilter As String
        Get
            Return _SubCategoryFilter
        End Get
        Set(value As String)
            If _SubCategoryFilter <> value Then
                DidFilterChange = True
                _SubCategoryFilter = value
                OnPropertyChanged("SubCategoryFilter")
            End If
        End Set
    End Property


#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

    ''' <summary>
    ''' WithEvents, so edits inside the source collection, not just replacing it, mark the result
    ''' dirty through _OrigList_CollectionChanged.
    ''' </summary>
    Private WithEvents _OrigList As ObservableCollection(Of POI)
    Private _List As ObservableCollection(Of POI)

    Public Sub ApplyFilter()

        ' When nothing changed or there is no source, listeners still get FilterApplied, so they
        ' do not wait for a result that never comes.
        If Not DidFilterChange AndAlso Not DidOrigListChange Then
            RaiseEvent FilterApplied()
            Return
        ElseIf IsNothing(_OrigList) Then
            RaiseEvent FilterApplied()
            Return
        End If
        ' The flags are cleared before the work starts, so a change made while the worker runs
        ' sets them again and is picked up by the next call.
        DidFilterChange = False
        DidOrigListChange = False


        ' With both filters empty, the result is every POI, minus null ones if excluded, ordered
        ' by CategoryName.
        If String.IsNullOrEmpty(Me.Filter) AndAlso String.IsNullOrEmpty(_SubCategoryFilter) Then : List = GlobalFunctions.ToObservableCollection(From p As POI In OrigList Where DoExcludeNullPoi = False OrElse p.IsNull = False Order By p.CategoryName Ascending Select p)
            bw = Nothing
            RaiseEvent FilterApplied()
        Else

            bw = New BackgroundWorker
            ' The worker gets a new array plus the current filter values, so it never reads the
            ' live collection or properties from its thread. bw_DoWork unpacks these by position.
            bw.RunWorkerAsync(New Object() {_OrigList.ToArray(), _Filter, _SubCategoryFilter, DoExcludeNullPoi})
        End If

    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs) Handles bw.DoWork
        Dim sw As New Stopwatch
        sw.Start()
        Dim args As Object() = CType(e.Argument, Object())
        Dim filterText As String = CStr(args(1)), subCategory As String = CStr(args(2)), excludeNull As Boolean = CBool(args(3))
        ' CategoryName must contain the filter text ignoring case, and SubCategoryName must equal
        ' the subcategory exactly unless that is empty. For example, filter "park" with no
        ' subcategory keeps a POI in category "City Park".
        e.Result = GlobalFunctions.ToObservableCollection(From p As POI In CType(args(0), POI()) Where (excludeNull = False OrElse p.IsNull = False) AndAlso (p.CategoryName.ToLower.Contains(filterText.ToLower)) AndAlso (String.IsNullOrEmpty(subCategory) OrElse p.SubCategoryName.Equals(subCategory)) Order By p.CategoryName Ascending Select p)
        sw.Stop()
    End Sub

    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        ' On error List keeps its previous contents and the filter is marked dirty for a retry.
        ' FilterApplied is raised in both cases.
        If IsNothing(e.Error) Then List = e.Result Else DidFilterChange = True
        RaiseEvent FilterApplied()
    End Sub

    Private Sub _OrigList_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _OrigList.CollectionChanged
        DidOrigListChange = True
    End Sub

End Class
