Imports System.ComponentModel
Imports System.Xml
Imports System.Collections.ObjectModel

Imports Ookii.Dialogs.Wpf
Imports SynoRia.RENTETORWebService
Imports System.Web.HttpUtility
Imports System.IO
Imports System.Windows.Media.Animation
Imports Newtonsoft.Json

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Holds the most recently constructed instance, because the constructor assigns it as its last
    ''' step.
    ''' </summary>
    Public Shared Property Instance As ProjectData
    ''' <summary>
    ''' Service client built in InitApiServiceReference with a custom binding; the download worker
    ''' uses it to fetch project XML by UserID and PID.
    ''' </summary>
    Private WithEvents _RENTETORWebService As ManagerApiSoapClient

    Private WithEvents bw_Download As BackgroundWorker
    Private WithEvents bw_Upload As BackgroundWorker
    ''' <summary>
    ''' Project XML text, filled by the download worker, either from a local file or from the web
    ''' service.
    ''' </summary>
    Private _xmlDataStr As String = ""
    ''' <summary>
    ''' Toolbox handed in by LoadProject; IsProjectSaved walks its building and floor items.
    ''' </summary>
    Private BuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox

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
        Set(ByVal value As ObservableCollection(Of DepartmentGroup))
            _DepartmentsList = value
            OnPropertyChanged("DepartmentsList")
        End Set
    End Property

    Public Property GroupsList As ObservableCollection(Of DepartmentGroup)
        Get
            Return _GroupsList
        End Get
        Set(ByVal value As ObservableCollection(Of DepartmentGroup))
            _GroupsList = value
            OnPropertyChanged("GroupsList")
        End Set
    End Property
    ''' <summary>
    ''' Each change replaces the collection with a copy sorted by Name, assigned through the
    ''' property. Because the field is WithEvents, the handler moves to the new copy. For example,
    ''' adding "B" to [A, C] leaves [A, C, B] in the old object, while the property now holds [A, B,
    ''' C]. Code holding the old reference keeps the unsorted list.
    ''' </summary>
    Private Sub GroupsList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _GroupsList.CollectionChanged
        GroupsList = _GroupsList.OrderBy(Function(dg) dg.Name).ToObservableCollection()
    End Sub
    Private Sub DepartmentsList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _DepartmentsList.CollectionChanged
        DepartmentsList = _DepartmentsList.OrderBy(Function(dg) dg.Name).ToObservableCollection()
    End Sub

    Private _ProjectCategoryListName As String = ""

    Public Property ProjectCategoryListName As String
        Get
            Return _ProjectCategoryListName
        End Get
        Private Set(ByVal value As String)

            ' Marks the list whose Name matches as active, or the first list when the value is
            ' empty. Other lists are not deactivated, so the first active list in PoiLists order
            ' is the one loaded. If no name matches and no list was already active,
            ' ElementAtOrDefault passes Nothing to LoadPoiList.
            _ProjectCategoryListName = value
            Dim a As System.Action =
                Sub()

                    PoiListLoaded()
                End Sub
            If Not String.IsNullOrEmpty(value) Then
                For Each PoiList As PoiList In PoiLists
                    If PoiList.Name = _ProjectCategoryListName Then
                        PoiList.IsActive = True
                        Exit For
                    End If
                Next
            ElseIf PoiLists.Count > 0 Then
                PoiLists(0).IsActive = True
            End If

            If PoiLists.Count > 0 Then
                LoadPoiList(PoiLists.Where(Function(p) p.IsActive).ElementAtOrDefault(0), a)
            Else
                MsgBox("PoiLists.Count = " & PoiLists.Count)
            End If

        End Set
    End Property
    ''' <summary>
    ''' Callback given to LoadPoiList, so the global event fires only after the list has loaded.
    ''' </summary>
    Private Sub PoiListLoaded()

        GlobalEventThingy.Raise_ActivePoiListChanged_Event()
    End Sub

    Public Property OriginalSerializedDisplaySettings As String
    Public Property HasActiveCategoryListChanged As Boolean
    ''' <summary>
    ''' No project (PID below 1) or no toolbox counts as saved. An unsaved campus map counts as
    ''' unsaved. Otherwise the first unsaved building, or any unsaved floor inside a saved building,
    ''' returns False at once. Children of other types are skipped.
    ''' </summary>
    Public ReadOnly Property IsProjectSaved As Boolean
        Get
            Dim Saved As Boolean

            If PID < 1 Then
                Saved = True
            ElseIf IsNothing(BuildingsAndFloorsToolBox) Then
                Saved = True
            ElseIf Not (IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap)) AndAlso Not HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.IsCampusSaved Then
                Saved = False
            Else
                For Each child In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
                    If TypeOf child Is BuildingToolBoxItem Then
                        Dim b As BuildingToolBoxItem = child
                        If Not b.IsBuildingSaved Then
                            Return False
                        Else
                            For Each bchild In b.FloorsStackPanel.Children
                                If TypeOf bchild Is FloorToolBoxItem Then
                                    Dim f As FloorToolBoxItem = bchild
                                    If Not f.IsFloorSaved Then
                                        Return False
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' Even when every remaining item is saved, a changed category list or any pending
                ' deleted building, floor or campus still makes the project unsaved.
                If HasActiveCategoryListChanged Then
                    Saved = False
                ElseIf DeletedBuildings.Count > 0 Then
                    Saved = False
                ElseIf DeletedFloors.Count > 0 Then
                    Saved = False
                ElseIf Not IsNothing(DeletedCampus) Then
                    Saved = False
                Else
                    Saved = True
                End If
            End If

            Return Saved
        End Get
    End Property

    Public Property xmlDataStr As String
        Get
            Return _xmlDataStr
        End Get
        Private Set(ByVal value As String)
            _xmlDataStr = value
        End Set
    End Property

    ''' <summary>
    ''' The service client is created and tested first. If that throws, Instance is not replaced.
    ''' </summary>
    Public Sub New()
        InitApiServiceReference()

        ' Clear raises a Reset CollectionChanged, which runs the sorting handlers, so both
        ' properties end up holding fresh empty collections.
        DepartmentsList.Clear()
        GroupsList.Clear()
        Instance = Me

    End Sub

    Private Sub InitApiServiceReference()
        ' Send, receive and open timeouts are 5, 10 and 2 minutes. Message and buffer sizes are
        ' raised to Int32.MaxValue so large project XML can be received. A single string value is
        ' still capped at 6,000,000 characters.
        Dim webBinding As New ServiceModel.BasicHttpBinding
        webBinding.SendTimeout = New TimeSpan(0, 0, 5, 0)
        webBinding.ReceiveTimeout = New TimeSpan(0, 0, 10, 0)
        webBinding.OpenTimeout = New TimeSpan(0, 0, 2, 0)
        webBinding.MaxReceivedMessageSize = Int32.MaxValue
        webBinding.MaxBufferSize = Int32.MaxValue
        webBinding.ReaderQuotas.MaxStringContentLength = 6000000
        webBinding.ReaderQuotas.MaxDepth = 15
        webBinding.ReaderQuotas.MaxArrayLength = 16384
        webBinding.ReaderQuotas.MaxBytesPerRead = 4096
        webBinding.ReaderQuotas.MaxNameTableCharCount = 16384
        ' A temporary client built from the "ManagerApiSoap" configuration supplies only the
        ' endpoint address. The working client pairs that address with the binding above.
        Dim adr As ServiceModel.EndpointAddress = New ManagerApiSoapClient("ManagerApiSoap").Endpoint.Address
        _RENTETORWebService = New ManagerApiSoapClient(webBinding, adr)
        ' Runs on the constructing thread, so construction waits for this call to finish or fail.
        _RENTETORWebService.ConnectionTest()
    End Sub

    ''' <summary>
    ''' Records the user, project and toolbox, then starts the download in the background and
    ''' returns at once. The rest of loading continues in the worker's completion handler.
    ''' </summary>
    Public Sub LoadProject(ByRef _BuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox, ByVal _UserID As Integer, ByVal _pid As Integer, Optional ByVal xmlFilePath As String = "")
        DoMonitorBuildingFloorChanges = False
        BuildingsAndFloorsToolBox = _BuildingsAndFloorsToolBox

        UserID = _UserID
        PID = _pid

        Try
            ' A failure here is only shown in a message box, and loading still goes on.
            If Not Directory.Exists(DefaultMapImagesDir) Then
                Directory.CreateDirectory(DefaultMapImagesDir)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        ' A new worker is made on every call. Assigning it to the WithEvents field moves the
        ' DoWork and RunWorkerCompleted handlers onto it.
        bw_Download = New BackgroundWorker
        bw_Download.RunWorkerAsync(xmlFilePath)

    End Sub


    Private Sub bw_Download_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw_Download.DoWork
        ' The local file is read only when a path was given and the file exists. Otherwise the XML
        ' is fetched from the service.
        If Not String.IsNullOrEmpty(e.Argument) Then
            If File.Exists(e.Argument) Then
                Dim xDoc As New XmlDocument
                ' With no resolver, the document does not fetch external DTDs or entities while
                ' loading.
                xDoc.XmlResolver = Nothing
                xDoc.Load(e.Argument)
                xmlDataStr = xDoc.OuterXml
            Else
                xmlDataStr = _RENTETORWebService.GetProjectXml(UserID, PID)
            End If
        Else
            xmlDataStr = _RENTETORWebService.GetProjectXml(UserID, PID)
        End If

    End Sub

    Private Sub bw_Download_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw_Download.RunWorkerCompleted
        ' Any exception thrown in DoWork, from file parsing or the service call, arrives here. It
        ' is shown to the user, and the load stops before the project data is processed.
        If e.Error IsNot Nothing Then
            MsgBox(e.Error.ToString)
            Return
        End If
        ' Runs on the thread that started the worker, after xmlDataStr has been set.
        Handle_bw_Download_RunWorkerCompleted()
    End Sub


End Class
