' Builds temporary merged-floor graphs from a project XML string, and saves the editor's project,
' campus, buildings and floors to the remote web service. LoadMergedFloorsProject walks the XML's
' buildings, floors, nodes and edges, calling AddNode and then AddArc. AddArc finds node controls
' by their coordinates, so a floor's nodes must exist before its edges are added. SaveProject
' first applies the pending deletions held in DeletedBuildings, DeletedFloors and DeletedCampus.
' It then uploads whatever project, campus, building and floor data is new or unsaved, and finally
' unlocks the pre-existing items it saved. Each building also goes through
' SaveBuildingXmlToDataBase, which sends merged maps XML together with that building's floor
' offsets.
Imports System.Windows
Imports System.Windows.Media
Imports System.Xml
Imports System.ComponentModel
Imports TalroTia.Node

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "Save/Load Merged Project"
    'merged project can contain more than one building

    Public Sub LoadMergedFloorsProject(ByVal MergedFloorsBuildingsAndFloorsToolBox As BuildingsAndFloors_ToolBox, ByVal MergedFloorsDataStr As String, ByVal FloorOffsets As List(Of FloorOffset))
        MergedFloorsBuildingsAndFloorsToolBox.IsForElevatorEditor = True

        Dim Doc As New XmlDocument
        ' LoadXml throws on malformed text, so a bad string stops the load before anything is
        ' added to the toolbox.
        Doc.LoadXml(MergedFloorsDataStr)
        Dim xDataRoot As XmlElement = Doc.DocumentElement

        ' The expected layout is root, then buildings, then building (name), then floor (name,
        ' floorNum), then map, nodes or edges; elements with any other name are ignored at every
        ' level.
        For Each xDataNode As XmlNode In xDataRoot.ChildNodes
            If xDataNode.Name = "buildings" Then
                For Each xBuildingNode As XmlNode In xDataNode.ChildNodes
                    If xBuildingNode.Name = "building" Then
                        Dim btbi As BuildingToolBoxItem = MergedFloorsBuildingsAndFloorsToolBox.AddBuilding(False)
                        btbi.IsFakeOrTempBuilding = True 'buildings in merged floors projects are fake/temp buildings we just use temporarily to calcualte the edges inside a floor
                        ' A building element with no name attribute makes Attributes("name")
                        ' return Nothing, and reading .Value then throws.
                        btbi.BuildingName = xBuildingNode.Attributes("name").Value
                        For Each xFloorNode As XmlNode In xBuildingNode.ChildNodes
                            If xFloorNode.Name = "floor" Then
                                Dim mftbi As MergedFloorsToolBoxItem = btbi.AddMergedFloor
                                ' Every merged floor created in this load is given the
                                ' FloorOffsets argument supplied by the caller.
                                mftbi.MyGraphPanel.FloorOffsets = FloorOffsets
                                mftbi.FloorName = xFloorNode.Attributes("name").Value
                                ' The floorNum attribute text is assigned directly and relies on
                                ' VB implicit conversion to the property's type.
                                mftbi.FloorNumber = xFloorNode.Attributes("floorNum").Value
                                For Each xFloorChildNode As XmlNode In xFloorNode.ChildNodes
                                    ' Map elements are matched but nothing is loaded from them, so
                                    ' only the nodes and edges of each floor are rebuilt.
                                    If xFloorChildNode.Name = "map" Then

                                    ElseIf xFloorChildNode.Name = "nodes" Then
                                        ' Nodes are processed in document order. AddArc later
                                        ' finds its endpoints in NodesPanel by coordinates, so a
                                        ' floor's nodes element must come before its edges element
                                        ' for those edges to connect.
                                        For i As Integer = 0 To xFloorChildNode.ChildNodes.Count - 1
                                            DoEvents()
                                            Me.AddNode(mftbi, xFloorChildNode.ChildNodes(i))
                                        Next
                                    ElseIf xFloorChildNode.Name = "edges" Then
                                        For i As Integer = 0 To xFloorChildNode.ChildNodes.Count - 1
                                            DoEvents()
                                            Me.AddArc(mftbi, xFloorChildNode.ChildNodes(i))
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Only the first building is flagged. If no building element was found, nothing is
        ' selected, but the loaded event below still fires.
        If MergedFloorsBuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Count > 0 Then
            'selecting the first building on the stackpanel creates all the floors and their edges
            Dim btbi As BuildingToolBoxItem = MergedFloorsBuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0) 'these are building toolboxitems
            btbi.DoSelectAfterLoad = True
        End If

        RaiseEvent MergedFloorsProjectLoaded()
    End Sub

#End Region 'Save/Load A Merged Project

#Region "Create ArcControl from XmlNode"
    ''' <summary>
    ''' Reads one node element into local defaults, then creates an EllipseControl on the merged
    ''' floor's graph panel. An attribute that is absent keeps its default: position 0,0, passable
    ''' and accessible True, the other flags False, the strings empty, and FloorNumber Nothing.
    ''' </summary>
    Private Sub AddNode(ByRef mftbi As MergedFloorsToolBoxItem, ByVal xNode As XmlNode)
        Dim X As Single = 0
        Dim Y As Single = 0
        Dim isWayPoint As Boolean = False
        Dim RoomNumber As String = ""
        Dim RoomDescription As String = ""
        Dim FloorNumber As Integer?
        Dim IsElevator As Boolean = False
        Dim IsStaircase As Boolean = False
        Dim AssocFloorNodeString As String = ""
        Dim IsExtraNode As Boolean = False
        Dim Passable As Boolean = True
        Dim PoiCatgoryName As String = ""
        Dim isKiosk As Boolean = False
        Dim isAccessible As Boolean = True
        Dim ID As String = ""

        ' Attribute names are matched case-sensitively, except iskiosk, which is lower-cased
        ' first, so isKiosk, IsKiosk and ISKIOSK all count. A repeated attribute overwrites the
        ' earlier value.
        For idx As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(idx).Name = "x" Then
                    ' Single.Parse uses the current culture, so the decimal separator in the saved
                    ' text must match the machine's settings. Otherwise a FormatException escapes
                    ' AddNode and stops the whole load, because this parsing sits outside the Try
                    ' block below.
                    X = Single.Parse(.Item(idx).Value)
                End If
                If .Item(idx).Name = "y" Then
                    Y = Single.Parse(.Item(idx).Value)
                End If
                If .Item(idx).Name = "isWayPoint" Then
                    isWayPoint = Boolean.Parse(.Item(idx).Value)
                End If
                If .Item(idx).Name = "roomNumber" Then
                    RoomNumber = .Item(idx).Value
                End If
                If .Item(idx).Name = "roomDescription" Then
                    RoomDescription = .Item(idx).Value
                End If
                If .Item(idx).Name = "floorNumber" Then

                    ' Integer.Parse throws on empty or non-numeric text. When the attribute is
                    ' absent, FloorNumber stays Nothing and is passed on that way.
                    FloorNumber = Integer.Parse(.Item(idx).Value)

                End If
                If .Item(idx).Name = "isElevator" Then
                    ' These Boolean locals take the attribute string through VB implicit
                    ' conversion: text such as "True" or "false" converts, and text that is
                    ' neither a Boolean nor a number throws InvalidCastException.
                    IsElevator = .Item(idx).Value
                End If
                If .Item(idx).Name = "isStaircase" Then
                    IsStaircase = .Item(idx).Value
                End If
                If .Item(idx).Name = "AssocFloorNode" Then
                    AssocFloorNodeString = .Item(idx).Value
                End If
                If .Item(idx).Name = "isExtraNode" Then
                    IsExtraNode = .Item(idx).Value
                End If
                If .Item(idx).Name = "Passable" Then 'passable is obsolete
                    Passable = .Item(idx).Value
                End If
                If .Item(idx).Name = "PoiCategoryName" Then
                    PoiCatgoryName = .Item(idx).Value
                End If
                If .Item(idx).Name.ToLower = "iskiosk" Then
                    isKiosk = .Item(idx).Value
                End If
                If .Item(idx).Name = "Accessible" Then
                    isAccessible = .Item(idx).Value
                End If
                If .Item(idx).Name = "ID" Then
                    ID = .Item(idx).Value
                End If
            End With
        Next

        ' Each Department or Group child contributes its name attribute. Children without one are
        ' skipped, and duplicate names are kept.
        Dim Depts As New List(Of String)
        Dim Groups As New List(Of String)
        For idx As Integer = 0 To xNode.ChildNodes.Count - 1
            If xNode.ChildNodes(idx).Name = "Department" Then
                If Not IsNothing(xNode.ChildNodes(idx).Attributes("name")) Then
                    Depts.Add(xNode.ChildNodes(idx).Attributes("name").Value)
                End If
            ElseIf xNode.ChildNodes(idx).Name = "Group" Then
                If Not IsNothing(xNode.ChildNodes(idx).Attributes("name")) Then
                    Groups.Add(xNode.ChildNodes(idx).Attributes("name").Value)
                End If
            End If
        Next

        ' Nodes flagged isExtraNode are read but never added to the graph, so an edge pointing at
        ' their coordinates finds no endpoint.
        If Not IsExtraNode Then


            Try
                ' The control is created at X,Y with the nullable floor number and the ID. The
                ' remaining attributes are then copied onto the Node that the control holds.
                Dim ec As EllipseControl = mftbi.MyGraphPanel.AddNodeControl(mftbi.MyGraphPanel.NodesPanel, New Node(X, Y, 0), FloorNumber, ID)
                ec.TrueID = ID
                Dim n As Node = ec.Node
                ' If the control holds no Node, only TrueID is set and the other attributes are
                ' dropped.
                If Not IsNothing(n) Then
                    n.isWayPoint = isWayPoint
                    n.roomNumber = RoomNumber
                    n.roomDescription = RoomDescription
                    n.FloorNumber = FloorNumber
                    n.isElevator = IsElevator
                    n.isStaircase = IsStaircase
                    n.Passable = Passable
                    n.PoiCategoryName = PoiCatgoryName
                    n.Departments = Depts.ToArray
                    n.Groups = Groups.ToArray
                    n.IsKiosk = isKiosk
                    n.isAccessible = isAccessible

                    ' An empty AssocFloorNode leaves the Node's existing value in place instead of
                    ' writing an empty string.
                    If AssocFloorNodeString.Length > 0 Then
                        n.AssocFloorNodeString = AssocFloorNodeString
                    End If
                End If
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Reads one edge element and connects the two existing node controls whose positions equal its
    ''' start (x, y) and end (endx, endy). Defaults are oneway True, passable True, accessible
    ''' False, weight 0 and lift type None.
    ''' </summary>
    Private Sub AddArc(ByRef mftbi As MergedFloorsToolBoxItem, ByVal xNode As XmlNode)
        Dim Weight As Single = 0
        Dim Xoneway As Boolean = True
        Dim X As Single = 0
        Dim Y As Single = 0
        Dim EndX As Single = 0
        Dim EndY As Single = 0
        Dim StartNode As Node = Nothing
        Dim EndNode As Node = Nothing
        Dim DisplayName As String = ""
        Dim IsExtraArc As Boolean = False
        Dim IsPassable As Boolean = True
        Dim isAccessible As Boolean = False

        Dim isElevator As Boolean = False
        Dim liftType As VerticalLiftTypes = VerticalLiftTypes.None

        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    Weight = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    Xoneway = strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    X = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "y" Then
                    Y = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endx" Then
                    EndX = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endy" Then
                    EndY = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "Name" Then
                    DisplayName = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then
                    IsExtraArc = .Item(i).Value
                End If
                If .Item(i).Name = "Passable" Then
                    IsPassable = .Item(i).Value
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = .Item(i).Value
                End If
                If .Item(i).Name = "IsElevator" Then
                    isElevator = strToBool(.Item("IsElevator").Value)
                End If
                If .Item(i).Name = "LiftTypeAsInt" Then
                    Dim LiftTypeInt As String = .Item(i).Value
                    ' Non-numeric text yields 0. Numeric text is converted implicitly to
                    ' VerticalLiftTypes, so "2" becomes the member whose value is 2.
                    liftType = IIf(IsNumeric(LiftTypeInt), LiftTypeInt, 0)
                End If
            End With
        Next

        ' Edges flagged isExtraArc are read and then ignored.
        If Not IsExtraArc Then
            StartNode = New Node(X, Y, 0)
            EndNode = New Node(EndX, EndY, 0)

            Dim ecStart As EllipseControl = Nothing
            Dim ecEnd As EllipseControl = Nothing
            ' Endpoints are found by exact floating-point equality with each control's Point. When
            ' several controls share a position, the last one in NodesPanel wins. For example, an
            ' edge with x=10.5 and y=20 matches only a node saved at exactly 10.5,20.
            For Each ec As EllipseControl In mftbi.MyGraphPanel.NodesPanel.Children
                If ec.Point.X = X Then
                    If ec.Point.Y = Y Then
                        ecStart = ec
                    End If
                End If
                If ec.Point.X = EndX Then
                    If ec.Point.Y = EndY Then
                        ecEnd = ec
                    End If
                End If
            Next
            ' If the start node isn't found, nothing happens. If the start is found but the end
            ' isn't, the edge is dropped.
            If Not IsNothing(ecStart) Then
                If IsNothing(ecEnd) Then
                    Exit Sub
                End If
                Dim pts As New PointCollection
                pts.Add(ecStart.Point)
                pts.Add(ecEnd.Point)
                ' The two branches differ only in the fourth argument passed to AddArcControl:
                ' False when oneway is True, and True when oneway is False.
                If Xoneway Then
                    Dim ac As ArcControl
                    ac = mftbi.MyGraphPanel.AddArcControl(pts, Colors.Black, Colors.Black, False, ecStart, ecEnd, True)

                    ' AddArcControl can return Nothing, in which case the edge's saved attributes
                    ' are discarded.
                    If IsNothing(ac) Then
                        Exit Sub
                    End If

                    ac.IsElevator = isElevator
                    ac.LiftType = liftType

                    ' The lift type is copied to every Arc inside the control as well as to the
                    ' control itself.
                    For Each Arc As Arc In ac.Arcs
                        Arc.LiftType = liftType
                    Next

                    ac.IsPassable = IsPassable
                    ac.IsPassable_TrueValue = IsPassable
                    ac.IsAccessible = isAccessible

                    ' For the Elevator lift type, the saved weight is ignored and the weight
                    ' AddArcControl assigned is doubled, so 5 becomes 10. Any other type takes the
                    ' saved weight as it is.
                    If liftType = VerticalLiftTypes.Elevator Then
                        ac.Weight *= 2
                    Else
                        ac.Weight = Weight
                    End If
                    ac.DisplayName = DisplayName

                Else
                    Dim ac As ArcControl = mftbi.MyGraphPanel.AddArcControl(pts, Colors.Black, Colors.Black, True, ecStart, ecEnd, True)
                    If IsNothing(ac) Then
                        Exit Sub
                    End If

                    ac.IsElevator = isElevator
                    ac.LiftType = liftType

                    For Each Arc As Arc In ac.Arcs
                        Arc.LiftType = liftType
                    Next

                    ac.IsPassable = IsPassable
                    ac.IsPassable_TrueValue = IsPassable
                    ac.IsAccessible = isAccessible

                    If liftType = VerticalLiftTypes.Elevator Then
                        ac.Weight *= 2
                    Else
                        ac.Weight = Weight
                    End If
                    ac.DisplayName = DisplayName

                End If
            End If
        End If

    End Sub
#End Region 'Create Node(EllipseControl) From xNode

#Region "PropertyChanged"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Buildings queued for deletion. SaveProject deletes each one through DeleteBuilding and then
    ''' clears the list.
    ''' </summary>
    Private _DeletedBuildings As New List(Of BuildingToolBoxItem)
    Public Property DeletedBuildings As List(Of BuildingToolBoxItem)
        Get
            Return _DeletedBuildings
        End Get
        Set(ByVal value As List(Of BuildingToolBoxItem))
            _DeletedBuildings = value
        End Set
    End Property

    ''' <summary>
    ''' Floors queued for deletion. SaveProject deletes each one through DeleteFloor and then clears
    ''' the list.
    ''' </summary>
    Private _DeletedFloors As New List(Of FloorToolBoxItem)
    Public Property DeletedFloors As List(Of FloorToolBoxItem)
        Get
            Return _DeletedFloors
        End Get
        Set(ByVal value As List(Of FloorToolBoxItem))
            _DeletedFloors = value
        End Set
    End Property

    ''' <summary>
    ''' When not Nothing, the campus map is deleted on the next SaveProject, which then resets this
    ''' back to Nothing.
    ''' </summary>
    Private _DeletedCampus As CampusMapToolBoxItem
    Public Property DeletedCampus As CampusMapToolBoxItem
        Get
            Return _DeletedCampus
        End Get
        Set(ByVal value As CampusMapToolBoxItem)
            _DeletedCampus = value
        End Set
    End Property

    ''' <summary>
    ''' Returns what was attempted and whether it succeeded. String keys DeletedBuildings,
    ''' DeletedFloors, DeletedCampus and Project sit alongside the CampusMapToolBoxItem,
    ''' BuildingToolBoxItem and FloorToolBoxItem objects for individual uploads. A step that wasn't
    ''' attempted has no entry.
    ''' </summary>
    Public Function SaveProject() As Dictionary(Of Object, Boolean)
        ' Only items that already existed (IsNew False) are added here, and they are unlocked only
        ' after every upload has run.
        Dim LuiList As New List(Of Object) 'a list of data behind locked user interface that have been updated - LockedUserInterface

        Dim Result As New Dictionary(Of Object, Boolean)

        ' Deletions run before anything is serialized. The queues are cleared and reported True
        ' without any result of the delete calls being checked.
        If DeletedBuildings.Count > 0 Then
            For Each btbid As BuildingToolBoxItem In DeletedBuildings
                Me.DeleteBuilding(btbid)
            Next
            DeletedBuildings.Clear()
            Result.Add("DeletedBuildings", True)
        End If

        If DeletedFloors.Count > 0 Then
            For Each ftbi As FloorToolBoxItem In DeletedFloors
                Me.DeleteFloor(ftbi)
            Next
            DeletedFloors.Clear()
            Result.Add("DeletedFloors", True)
        End If

        If Not IsNothing(DeletedCampus) Then
            Me.DeleteCampusMap()
            DeletedCampus = Nothing 'only one campus in a project
            Result.Add("DeletedCampus", True)
        End If

        Dim ProjectIsDirty As Boolean = True

        If HasActiveCategoryListChanged Then ProjectIsDirty = False

        'check that the displaysettings have not changed 
        Dim NewSerializedDisplaySettings As String = ""
        ' The JSON is produced with IsNodeBorderThicknessFrozen set to True, which is restored to
        ' False afterwards. The comparison only happens when an original snapshot exists.
        If Not String.IsNullOrEmpty(OriginalSerializedDisplaySettings) Then
            GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True
            NewSerializedDisplaySettings = Newtonsoft.Json.JsonConvert.SerializeObject(GlobalDisplaySettings) 'string format for database
            GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False
            If OriginalSerializedDisplaySettings <> NewSerializedDisplaySettings Then
                ProjectIsDirty = False
            End If
        End If

        ProjectIsDirty = False

        ' ProjectIsDirty is False at this point in every case, so the trimmed project XML is
        ' produced and sent on each save.
        If Not ProjectIsDirty Then
            Dim SerializedXmlString As String = TrimmedProjectToXml()
            If Not String.IsNullOrEmpty(SerializedXmlString) Then
                ' The XML is URL-encoded for the web service call, with spaces sent as '+'.
                SerializedXmlString = Web.HttpUtility.UrlEncode(SerializedXmlString).Replace("%20", "+") 'fix the url encoded space character (+ instead of %20)

                Dim UserID As Integer = TalroTia.GlobalFunctions.UserID
                Dim PojectUpdatedResult As Boolean = _RENTETORWebService.UpdateProject(GlobalFunctions.UserInfo.id, TalroTia.GlobalFunctions.PID, SerializedXmlString)
                Result.Add("Project", PojectUpdatedResult)

                ' On success, the display-settings snapshot and the category flag are reset, so
                ' the next save compares against what was just stored.
                If PojectUpdatedResult Then
                    OriginalSerializedDisplaySettings = NewSerializedDisplaySettings
                    HasActiveCategoryListChanged = False
                End If

            Else
                'the empty project xml string should not be sent to the database. in this case projectstoolboxitem.SaveProject() should be called instead
                If HasActiveCategoryListChanged = True Then 'already adding categories doesnt change a campus/floors xml content so it no need to be saved
                    'a project should be empty if there are no changes.
                Else
                    Result.Add("Project", False)
                End If

            End If

        End If

        Dim NewCampusToDatabase As Boolean = False 'only one campus is allowed in a project
        ' The campus is uploaded only when it is new to the database (DataBaseId -1) or unsaved.
        ' It must also have no lock status, be unlocked, or be locked by the current user.
        If Not IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) Then
            Dim CampusToolBoxItem As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap
            If CampusToolBoxItem.DataBaseId = -1 OrElse CampusToolBoxItem.IsCampusSaved = False Then
                If IsNothing(CampusToolBoxItem.LockStatus) OrElse (Not CampusToolBoxItem.LockStatus.IsLocked OrElse CampusToolBoxItem.LockStatus.LockedById = UserInfo.id) Then
                    Me.UploadCampusMapImage(CampusToolBoxItem) 'save the map image . the database data will always be set on the home window before the map is uploaded
                    Dim SerializedXmlString As String = Me.CampusToXml(CampusToolBoxItem, False)
                    SerializedXmlString = Web.HttpUtility.UrlEncode(SerializedXmlString).Replace("%20", "+") 'fix the url encoded space character (+ instead of %20)

                    ' The campus goes through UpdateFloor with -1 for the building and map ids,
                    ' the name "Campus Map", floor number 0, and True where floor uploads pass
                    ' False.
                    Dim r As Boolean = _RENTETORWebService.UpdateFloor(UserInfo.id, GlobalFunctions.PID, -1, -1, "Campus Map", 0, True, SerializedXmlString)
                    Result.Add(CampusToolBoxItem, r)
                    If r Then
                        NewCampusToDatabase = True
                        CampusToolBoxItem.IsCampusSaved = True
                        If Not CampusToolBoxItem.IsNew Then
                            LuiList.Add(CampusToolBoxItem) 'campusmap is part of the campusmaptoolboxitem. push the campusmaptoolboxitem because it will unlock the campus map.
                        End If
                        CampusToolBoxItem.IsNew = False
                    End If
                End If

            End If
        End If
        ' The loop walks backwards so RemoveAt doesn't shift entries not yet visited; with three
        ' entries, removing index 2 leaves 0 and 1 untouched. An entrance is dropped when its
        ' building or floor is no longer in the stack panels, or when either of its waypoints is
        ' deleted.
        For idx As Integer = BuildingEntrances.Count - 1 To 0 Step -1
            If Not BuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Contains(BuildingEntrances(idx).Building) OrElse Not BuildingEntrances(idx).Building.FloorsStackPanel.Children.Contains(BuildingEntrances(idx).Floor) Then
                BuildingEntrances.RemoveAt(idx)
            Else
                If BuildingEntrances(idx).CampusWaypoint.IsDeleted OrElse BuildingEntrances(idx).FloorWaypoint.IsDeleted Then
                    'this happens when you drag floors in a building to another building
                    BuildingEntrances.RemoveAt(idx)
                End If
            End If
        Next

        ' A newly saved campus marks every editable building that has an entrance as unsaved, so
        ' the building loop below uploads it again.
        If NewCampusToDatabase Then
            For Each be As BuildingEntrance In BuildingEntrances
                If be.Building.CanCurrentUserEdit Then
                    be.Building.IsBuildingSaved = False
                End If
            Next
        End If

        'save all buildings
        For Each cntrl As Object In Me.BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf cntrl Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = cntrl
                ' Buildings the user can't edit are not uploaded, but their floors are still
                ' examined and SaveBuildingXmlToDataBase still runs for them.
                If btbi.CanCurrentUserEdit Then
                    If btbi.DataBaseId = -1 OrElse btbi.IsBuildingSaved = False Then
                        Dim SerializedXmlString As String = Me.BuildingToXml(btbi, False)
                        SerializedXmlString = Web.HttpUtility.UrlEncode(SerializedXmlString).Replace("%20", "+") 'fix the url encoded space character (+ instead of %20)

                        Dim r As Boolean = _RENTETORWebService.UpdateBuilding(UserInfo.id, GlobalFunctions.PID, btbi.BuildingId, btbi.BuildingName, SerializedXmlString)
                        Result.Add(btbi, r)
                        If r Then
                            btbi.IsBuildingSaved = True
                            If Not btbi.IsNew Then
                                LuiList.Add(btbi) 'building is part of the buildingtoolboxitem. push the buildingtoolboxitem because it will unlock the buildings and floors
                            End If
                            If btbi.IsNew Then
                                ' New buildings are not unlocked afterwards; their id is
                                ' registered through PushItemIdUsed instead.
                                Me.PushItemIdUsed(LockedItemType.Building, -1, btbi.BuildingId, False)
                            End If
                            btbi.IsNew = False
                        End If
                    End If

                End If

                For Each cntrl1 As Object In btbi.FloorsStackPanel.Children
                    If TypeOf cntrl1 Is FloorToolBoxItem Then
                        Dim ftbi As FloorToolBoxItem = cntrl1
                        ' Floors follow the same lock rule as the campus: no lock status,
                        ' unlocked, or locked by the current user.
                        If IsNothing(ftbi.LockStatus) OrElse (Not ftbi.LockStatus.IsLocked OrElse ftbi.LockStatus.LockedById = UserInfo.id) Then
                            If ftbi.DataBaseId = -1 OrElse ftbi.IsFloorSaved = False Then
                                Me.UploadFloorMapImage(ftbi)
                                Dim SerializedXmlString As String = Me.FloorToXml(ftbi, False)
                                SerializedXmlString = Web.HttpUtility.UrlEncode(SerializedXmlString).Replace("%20", "+") 'fix the url encoded space character (+ instead of %20)

                                Dim r As Boolean = _RENTETORWebService.UpdateFloor(UserInfo.id, GlobalFunctions.PID, btbi.BuildingId, ftbi.MapID, ftbi.lblFloorName.Text, ftbi.FloorNumber, False, SerializedXmlString)
                                Result.Add(ftbi, r)

                                If r Then
                                    ftbi.IsFloorSaved = True
                                    ' After a successful upload, the current undo/redo position is
                                    ' recorded as the saved state.
                                    ftbi.MyGraphPanel.SetLastSavedUndoRedoIds()

                                    If Not ftbi.IsNew Then
                                        LuiList.Add(ftbi) 'floor is part of the buildnigtoolboxitem . push the bulidingtoolboxitem to unlock the building and all it floors
                                    End If
                                    If ftbi.IsNew Then
                                        Me.PushItemIdUsed(LockedItemType.Floor, btbi.BuildingId, ftbi.MapID, False)
                                    End If
                                    ' The floor's number is marked used in the building's
                                    ' AllowedFloorNumbers. If that entry is frozen, the use is
                                    ' also pushed through PushFloorNumberUsed.
                                    btbi.AllowedFloorNumbers.Where(Function(item) item.number = ftbi.FloorNumber).ElementAtOrDefault(0).used = True
                                    If btbi.AllowedFloorNumbers.Where(Function(item) item.number = ftbi.FloorNumber).ElementAtOrDefault(0).frozen Then
                                        CurrentProjectData.PushFloorNumberUsed(btbi.BuildingId, ftbi.FloorNumber, False)
                                    End If
                                    ftbi.IsNew = False


                                End If

                            End If

                        End If

                    End If

                Next

                ' This runs for every building in the panel after its floors are handled, whether
                ' or not anything was uploaded.
                Me.SaveBuildingXmlToDataBase(btbi)

            End If

        Next

        ' Unlocking happens last and only for pre-existing items that uploaded successfully. Each
        ' item's lock-update timer is stopped before its unlock call.
        For i As Integer = 0 To LuiList.Count - 1
            If TypeOf LuiList(i) Is CampusMapToolBoxItem Then
                Dim ctbi As CampusMapToolBoxItem = LuiList(i)
                ctbi.Stop_LockedUpdateTimer()
                Me.UnlockCampus(ctbi)
            ElseIf TypeOf LuiList(i) Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = LuiList(i)
                btbi.Stop_LockedUpdateTimer()
                Me.UnlockBuilding(btbi)
            ElseIf TypeOf LuiList(i) Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = LuiList(i)
                ftbi.Stop_LockedUpdateTimer()
                Me.UnlockFloor(ftbi)
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Takes the building's floor offsets from the first element of GetOffsetsListAndImagesList and
    ''' merges them with the whole project XML. It sends the result URL-encoded, together with the
    ''' offsets as JSON. Nothing returned by UpdateProjectXMLAsync is used, so SaveProject gets no
    ''' result for this step.
    ''' </summary>
    Private Sub SaveBuildingXmlToDataBase(ByVal btbi As BuildingToolBoxItem)
        Dim bo As Object() = Me.GetOffsetsListAndImagesList(btbi)
        Dim FloorOffsets As List(Of FloorOffset) = bo(0)
        ' The whole project is serialized on each call, so with N buildings the project is
        ' serialized N times per save.
        Dim XmlDoc As XmlDocument = Me.ProjectToXmlDoc()
        Dim ProjectXmlStr As String = XmlDoc.OuterXml

        Dim FinalXmlStr As String = Me.GetMergedMapsXml_Integers(ProjectXmlStr, FloorOffsets)
        FinalXmlStr = Web.HttpUtility.UrlEncode(FinalXmlStr).Replace("%20", "+") 'fix the url encoded space character (+ instead of %20)

        Dim FloorOffsetsJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(FloorOffsets)

        _RENTETORWebService.UpdateProjectXMLAsync(GlobalFunctions.PID, btbi.BuildingId, FinalXmlStr, FloorOffsetsJson)

    End Sub

    ''' <summary>
    ''' Performs the same per-building merged-XML upload that SaveProject ends each building with,
    ''' without uploading any campus, building or floor data.
    ''' </summary>
    Public Sub SaveProjectXmlToDataBase()
        'save all buildings and floors and their offsets to the database
        For Each cntrl As Object In Me.BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
            If TypeOf cntrl Is BuildingToolBoxItem Then
                Dim btbi As BuildingToolBoxItem = cntrl
                Me.SaveBuildingXmlToDataBase(btbi)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Asks the web service for the maximum map count of the current project, identified by PID.
    ''' </summary>
    Public Function GetMaxMaps() As Integer
        Return _RENTETORWebService.GetMaxMapsEx(GlobalFunctions.PID)
    End Function

    ''' <summary>
    ''' Returns -1 without contacting the web service.
    ''' </summary>
    Public Function GetMaxDests() As Integer
        Return -1
    End Function

#End Region

End Class
