' Holds the state of one open project: the user and project ids, department and group collections
' kept sorted by name, the active category list, and whether anything is unsaved. Loading starts
' in LoadProject, which stores the toolbox and ids, makes sure the map image folder exists and
' then starts a background worker. That worker's DoWork fills xmlDataStr, either from a local XML
' file or from the web service. IsProjectSaved reads the campus, building and floor toolbox items
' plus pending deletions to report unsaved work.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    Dim BuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox

    ''' <summary>
    ''' The client is built from the endpoint configuration named "RENTETORSoap", and WithEvents
    ''' lets this class handle its events.
    ''' </summary>
    Private WithEvents _RENTETORWebService As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")

    Private WithEvents bw_Download As BackgroundWorker
    Private WithEvents bw_Upload As BackgroundWorker
    ''' <summary>
    ''' Starts empty and is replaced by DoWork on the worker thread, so read it only after the
    ''' download has finished.
    ''' </summary>
    Private _xmlDataStr As String = ""

    Public Event ProjectLoaded As ProjectLoadedEventHandler
    Public Event MergedFloorsProjectLoaded As MergedFloorsProjectLoadedEventHandler
    Public Event UiUpdateRequested As UiUpdateRequestedEventHandler

    Public IsProjectLoaded As Boolean = False
    Public IsEmptyProject As Boolean = False

    Public MaxMaps As Integer = 0
    Public MaxDests As Integer = 0

    Public UsedFloorNumbers As New List(Of Integer)
    Public UsedFloorNames As New List(Of String)

    Public WithEvents _DepartmentsList As New ObservableCollection(Of DepartmentGroup)
    Public WithEvents _GroupsList As New ObservableCollection(Of DepartmentGroup)

    Public Property DepartmentsList As ObservableCollection(Of DepartmentGroup)
        Get
            Return _DepartmentsList
        End Get
        Set(value As ObservableCollection(Of DepartmentGroup))
            _DepartmentsList = value
            OnPropertyChanged("DepartmentsList")
        End Set
    End Property

    Public Property GroupsList As ObservableCollection(Of DepartmentGroup)
        Get
            Return _GroupsList
        End Get
        Set(value As ObservableCollection(Of DepartmentGroup))
            _GroupsList = value
            OnPropertyChanged("GroupsList")
        End Set
    End Property

    ''' <summary>
    ''' Replaces the collection with a new one ordered by Name, assigned through the property so
    ''' PropertyChanged fires for bindings. Because the field is WithEvents, the handler moves to
    ''' the new instance, and each later Add or Remove re-sorts. For example, adding "B" to ["C"]
    ''' yields a new ["B","C"].
    ''' </summary>
    Private Sub GroupsList_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _GroupsList.CollectionChanged
        GroupsList = _GroupsList.OrderBy(Function(grp) grp.Name).ToObservableCollection
    End Sub
    Private Sub DepartmentsList_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _DepartmentsList.CollectionChanged
        DepartmentsList = _DepartmentsList.OrderBy(Function(grp) grp.Name).ToObservableCollection
    End Sub

    Private _ProjectCategoryListName As String = ""
    Public Property ProjectCategoryListName As String
        Get
            Return _ProjectCategoryListName
        End Get
        Private Set(value As String)
            ' A non-empty value activates the first PoiList with that exact name, while an empty
            ' value activates the first list. The first active list is then loaded, and
            ' PoiListLoaded runs as its completion callback. With no lists at all, the message box
            ' shows a count of 0 and nothing is loaded.
            _ProjectCategoryListName = value
            Dim onLoaded As System.Action = Sub() PoiListLoaded()
            If Not String.IsNullOrEmpty(value) Then
                For Each pl As PoiList In PoiLists
                    If pl.Name = _ProjectCategoryListName Then
                        pl.IsActive = True
                        Exit For
                    End If
                Next
            ElseIf PoiLists.Count > 0 Then
                PoiLists(0).IsActive = True
            End If
            If PoiLists.Count > 0 Then
                LoadPoiList(PoiLists.Where(Function(pl) pl.IsActive).ElementAtOrDefault(0), onLoaded)
            Else
                MsgBox("PoiLists.Count = " & CStr(PoiLists.Count))
            End If
        End Set
    End Property

    Private Sub PoiListLoaded()
        GlobalEventThingy.Raise_ActivePoiListChanged_Event()
    End Sub

    Public Property HasActiveCategoryListChanged As Boolean

    Public ReadOnly Property IsProjectSaved As Boolean
        Get
            ' A project with PID below 1, or with no toolbox yet, counts as saved. After that the
            ' checks run in order: campus, then each building and its floors, then the category
            ' flag and pending deletions. The first unsaved item found returns False.
            If PID < 1 Then
                Return True
            End If
            If IsNothing(BuildingsAndFloorsToolBox) Then
                Return True
            End If
            If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) AndAlso Not HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.IsCampusSaved Then
                Return False
            End If
            For Each child As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                If TypeOf child Is BuildingToolBoxItem Then
                    Dim bld As BuildingToolBoxItem = DirectCast(child, BuildingToolBoxItem)
                    If Not bld.IsBuildingSaved Then
                        Return False
                    End If
                    For Each floorChild As Object In bld.FloorsStackPanel.Children
                        ' Children of the floor panel that are not FloorToolBoxItem are skipped.
                        If TypeOf floorChild Is FloorToolBoxItem AndAlso Not DirectCast(floorChild, FloorToolBoxItem).IsFloorSaved Then
                            Return False
                        End If
                    Next
                End If
            Next
            If HasActiveCategoryListChanged Then
                Return False
            End If
            If DeletedBuildings.Count > 0 Then
                Return False
            End If
            If DeletedFloors.Count > 0 Then
                Return False
            End If
            If Not IsNothing(DeletedCampus) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Property xmlDataStr As String
        Get
            Return _xmlDataStr
        End Get
        Private Set(value As String)
            _xmlDataStr = value
        End Set
    End Property

    Public Sub New()
        DepartmentsList.Clear()
        GroupsList.Clear()
        ' Registers this object as the shared Instance, so the most recently constructed
        ' ProjectData is the one other code reaches.
        Instance = Me
    End Sub

    Public Sub LoadProject(ByRef _BuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox, ByVal _UserID As Integer, ByVal _pid As Integer, Optional xmlFilePath As String = "")
        ' Turns off building and floor change monitoring before the load starts.
        GlobalFunctions.DoMonitorBuildingFloorChanges = False

        Me.BuildingsAndFloorsToolBox = _BuildingsAndFloorsToolBox
        UserID = _UserID
        PID = _pid

        Try
            If Not IO.Directory.Exists(DefaultMapImagesDir) Then
                IO.Directory.CreateDirectory(DefaultMapImagesDir)
            End If
        Catch ex As Exception
            ' A failure to create the folder is only shown to the user and does not stop the
            ' download.
            MsgBox(ex.ToString)
        End Try

        bw_Download = New BackgroundWorker
        ' The file path is passed as the worker argument, and the empty default means the web
        ' service is used.
        bw_Download.RunWorkerAsync(xmlFilePath)
    End Sub

    Private Sub bw_Download_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw_Download.DoWork
        ' An existing file at a non-empty path is parsed and its OuterXml is stored. Otherwise,
        ' including when the file is missing, the XML is fetched for the UserID and PID set in
        ' LoadProject.
        If Not String.IsNullOrEmpty(e.Argument) AndAlso IO.File.Exists(e.Argument) Then
            Dim xd As New XmlDocument
            xd.Load(e.Argument)
            xmlDataStr = xd.OuterXml
        Else
            xmlDataStr = _RENTETORWebService.GetProjectXml(UserID, PID)
        End If
    End Sub

End Class
