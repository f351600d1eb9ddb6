Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Keeps List as a filtered copy of OrigList, sorted by CategoryName. Text filters run on a
''' BackgroundWorker, and FilterApplied is raised once List is current.
''' </summary>
Public Class FilteredPoiList
    Implements INotifyPropertyChanged


#Region "Fields"
    Private _Filter As String = ""
    Private _SubCategoryFilter As String = ""
    Private _List As ObjectModel.ObservableCollection(Of POI)
    ''' <summary>
    ''' WithEvents, so edits to the source collection mark it changed for the next ApplyFilter.
    ''' </summary>
    Private WithEvents _OrigList As ObjectModel.ObservableCollection(Of POI)
    Private DidFilterChange As Boolean = False
    Private DidOrigListChange As Boolean = False

    'BackgroundWorker Object used when a filter is applied
    Private WithEvents bw As ComponentModel.BackgroundWorker

#End Region

#Region "Events"

    'Called when ever a filter has finishes getting applied
    Public Event FilterApplied()

    Public Property DoExcludeNullPoi() As Boolean = False
#End Region

#Region "Properties"
    Public Property OrigList() As ObjectModel.ObservableCollection(Of POI)
        Get
            Return _OrigList
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of POI))

            'only set and return if original list has changed
            If IsNothing(value) OrElse Not value.Equals(_OrigList) Then
                _OrigList = value
                DidFilterChange = True
                OnPropertyChanged("OrigList")
            End If
        End Set
    End Property

    Public Property List() As ObjectModel.ObservableCollection(Of POI)
        Get
            Return _List
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of POI))
            ' value must not be Nothing.
            If value.Equals(_List) Then Exit Property
            _List = value
            OnPropertyChanged("List")
        End Set
    End Property

    'The text used to filter POIs
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            If _Filter = value Then
                'do nothing if values are the same
                Return
            End If

            'set this flag to true anytime the filter changes.
            DidFilterChange = True
            _Filter = value
            OnPropertyChanged("Filter")
        End Set
    End Property

    'The SubCategory Name used to filter POIs
    Public Property SubCategoryFilter() As String
        Get
            Return _SubCategoryFilter
        End Get
        Set(ByVal value As String)
            If _SubCategoryFilter = value Then
                'do nothing if values are the same
                Return
            End If

            'set this flag to true anytime the filter changes.
            DidFilterChange = True
            _SubCategoryFilter = value
            OnPropertyChanged("SubCategoryFilter")
        End Set
    End Property
#End Region

#Region "Bindings"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region "Filter Methods"

    '-------------------------------------------------------------------------------
    '   Apply Filter
    '   Description: Applies the Filter String to the Latest Observer POI List.
    '                Only performs this action if the FilterString is different from
    '                the current FilterString.
    '-------------------------------------------------------------------------------
    Public Sub ApplyFilter()

        'do nothing if the filter didnt change and hte orig list didnt change
        If Not DidFilterChange AndAlso Not DidOrigListChange OrElse IsNothing(_OrigList) Then
            RaiseEvent FilterApplied()
            Return
        End If

        ' The flags are cleared before the work starts, so changes made during a background run
        ' mark the next pass.
        DidFilterChange = False
        DidOrigListChange = False

        'if filter is not null, apply the filter on a background thread
        'DO EXCLUDE NULL POI CHECK IS IN bw_Dowork AND the code below
        If Not String.IsNullOrEmpty(Filter) OrElse Not String.IsNullOrEmpty(_SubCategoryFilter) Then
            ' A new worker is created on each call. WithEvents moves the handlers to it, so a
            ' worker still running loses its RunWorkerCompleted handler and its result is never
            ' assigned.
            bw = New BackgroundWorker
            bw.RunWorkerAsync(New Object() {_OrigList.ToArray(), _Filter, _SubCategoryFilter, DoExcludeNullPoi})

            'end the function here
            Return
        End If

        ' With no filters, List is built at once: all POIs, minus IsNull ones when
        ' DoExcludeNullPoi is set.
        bw = Nothing
        List = GlobalFunctions.ToObservableCollection(From p In OrigList Where (DoExcludeNullPoi AndAlso p.IsNull) = False Order By p.CategoryName)
        RaiseEvent FilterApplied()
    End Sub




    '-------------------------------------------------------------------------------
    '   Begin the Filter Procedure
    '-------------------------------------------------------------------------------
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        Dim sw As New Stopwatch
        sw.Start()

        Dim args As DoWorkEventArgs = e
        Dim input As Object() = DirectCast(args.Argument, Object())
        Dim source As POI() = DirectCast(input(0), POI())
        Dim filterText As String = DirectCast(input(1), String)
        Dim subCategory As String = DirectCast(input(2), String)
        Dim excludeNull As Boolean = CBool(input(3))


        'proceed with the thing
        args.Result = GlobalFunctions.ToObservableCollection(From p In source Where ((excludeNull AndAlso p.IsNull) = False) AndAlso p.CategoryName.ToLower.Contains(filterText.ToLower) AndAlso (String.IsNullOrEmpty(subCategory) OrElse p.SubCategoryName.Equals(subCategory)) Order By p.CategoryName)
        sw.Stop()
    End Sub


    '-------------------------------------------------------------------------------
    '   Filter Complete
    '-------------------------------------------------------------------------------
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        ' Runs on the thread that started the worker, so List and its PropertyChanged are set
        ' there.
        If e.Error IsNot Nothing Then
            DidFilterChange = True
        Else
            List = e.Result
        End If
        RaiseEvent FilterApplied()
    End Sub


    Private Sub _OrigList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _OrigList.CollectionChanged
        ' Any add, remove, move, replace or reset marks the source as changed.
        DidOrigListChange = True
    End Sub
#End Region

End Class
