' Turns the downloaded project XML in xmlDataStr into toolbox items once the background download
' finishes. It applies display settings, builds the campus map, and builds each building and floor
' with their maps, nodes and edges. It then sets the category list, loads elevator groups for
' multi-floor buildings and rebuilds the building entrances. Buildings and floors must exist
' before the elevator-group and entrance passes, because those passes look them up by id and floor
' number. The two offset functions stack a building's floor maps vertically, from the highest
' floor number down, and give each floor its pixel offset and bounds.
Imports System.IO
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Reflection
Imports System.Windows.Media.Imaging
Imports Newtonsoft.Json
Imports TalroTia.Export

Partial Public Class ProjectData
	Implements System.ComponentModel.INotifyPropertyChanged

	Public Shared Property Instance As ProjectData

	Private Sub bw_Download_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw_Download.RunWorkerCompleted
		' Defaults are applied before parsing, so a DisplaySettings element, if present,
		' overwrites them property by property.
		ApplyDisplaySettingsDefaults()
		Dim xmlDoc As New XmlDocument
		' With no resolver, LoadXml does not fetch external DTDs or entities referenced by the
		' document.
		xmlDoc.XmlResolver = Nothing
		xmlDoc.LoadXml(xmlDataStr)

		Try
			' The leading "//" makes each query search the whole document rather than below the
			' node it is called on. A missing element yields Nothing, and the resulting exception
			' is caught below.
			Dim rootBuildingNode As XmlNode = xmlDoc.SelectNodes("//building")(0)
			Dim rootFloorNode As XmlNode = rootBuildingNode.SelectNodes("//floor")(0)
			Dim nodesNode As XmlNode = rootFloorNode.SelectNodes("//nodes")(0)
			Dim mapNode As XmlNode = rootFloorNode.SelectNodes("//map")(0)
			Dim mapPath As String = ""
			If IsNothing(mapNode) = False Then
				If IsNothing(mapNode.Attributes("path")) = False Then
					mapPath = mapNode.Attributes("path").Value
				End If
			End If
			' The project counts as empty only when no map has a path and no nodes element has
			' children.
			IsEmptyProject = (String.IsNullOrEmpty(mapPath) And nodesNode.HasChildNodes = False) _
				AndAlso xmlDoc.SelectNodes("//map[@path != '']").Count = 0 _
				AndAlso xmlDoc.SelectNodes("//nodes[node()]").Count = 0
		Catch ex As Exception
			' Any failure while probing the structure, such as a missing building, floor or nodes
			' element, treats the project as empty.
			IsEmptyProject = True
		End Try

		' An empty project still gets a category list, and ProjectLoaded is raised before
		' IsProjectLoaded is set, the same order used at the end of a full load.
		If IsEmptyProject = True Then
			If String.IsNullOrEmpty(ProjectCategoryListName) Then
				' This fallback needs PoiLists to hold at least one entry, otherwise the index
				' throws.
				ProjectCategoryListName = PoiLists(0).Name
			End If
			RaiseEvent ProjectLoaded()
			IsProjectLoaded = True
			Return
		End If

		' Only the first building element met gets selected after load and becomes
		' CurrentlySelectedBuilding.
		Dim firstNext As Boolean = True

		Dim root As XmlElement = xmlDoc.DocumentElement
		For Each buildingNode As XmlNode In root.ChildNodes
			If buildingNode.Name = "DisplaySettings" Then
				If Not IsNothing(buildingNode.Attributes("value")) Then
					Try
						' The JSON is deserialized into a new object, and each readable and
						' writable property is then copied onto the existing
						' GlobalDisplaySettings, so that instance keeps its identity.
						' IsNodeBorderThicknessFrozen is set True for the duration of the copy.
						Dim ds As DisplaySettings = JsonConvert.DeserializeObject(Of DisplaySettings)(buildingNode.Attributes("value").Value)
						OriginalSerializedDisplaySettings = buildingNode.Attributes("value").Value
						GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True
						For Each pi As PropertyInfo In GetType(DisplaySettings).GetProperties()
							If pi.CanWrite = True And pi.CanRead = True Then
								Dim Value As Object = pi.GetValue(ds, Nothing)
								pi.SetValue(GlobalDisplaySettings, Value, Nothing)
								DoEvents()
							End If
						Next
						GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False
					Catch ex As Exception

					End Try
				End If
			ElseIf buildingNode.Name = "Campus" Then
				' The campus map gets MapID -1, and its map, nodes and edges children are handled
				' in the order they appear in the document.
				Dim campusMapToolBoxItem As CampusMapToolBoxItem = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.AddCampusMap()
				campusMapToolBoxItem.MyGraphPanel.IsNewFloor = False
				campusMapToolBoxItem.MapID = -1
				If IsNothing(buildingNode.Attributes("DataBaseId")) = False Then
					campusMapToolBoxItem.DataBaseId = buildingNode.Attributes("DataBaseId").Value
				End If
				For Each mapData As XmlNode In buildingNode.ChildNodes
					If mapData.Name = "map" Then
						DownloadMap(campusMapToolBoxItem, mapData.Attributes("path").Value)
					ElseIf mapData.Name = "nodes" Then
						For i As Integer = 0 To mapData.ChildNodes.Count - 1
							DoEvents()
							AddNode(campusMapToolBoxItem, mapData.ChildNodes(i))
						Next
					ElseIf mapData.Name = "edges" Then
						For i As Integer = 0 To mapData.ChildNodes.Count - 1
							DoEvents()
							AddArc(campusMapToolBoxItem, mapData.ChildNodes(i))
						Next
					End If
				Next
				' Called only after all of the campus children have been processed.
				campusMapToolBoxItem.GetInitialLockedStatus()
			ElseIf buildingNode.Name = "buildings" Then
				For Each buildingGroupXmlNode As XmlNode In buildingNode.ChildNodes
					If buildingGroupXmlNode.Name = "building" Then
						Dim bttbi As BuildingToolBoxItem = BuildingsAndFloorsToolBox.AddBuilding(False)
						If firstNext = True Then
							bttbi.DoSelectAfterLoad = True
							CurrentlySelectedBuilding = bttbi
						End If
						firstNext = False
						' The name attribute must be present, as it is read without a check.
						bttbi.BuildingName = buildingGroupXmlNode.Attributes("name").Value
						If IsNothing(buildingGroupXmlNode.Attributes("id")) = False Then
							bttbi.BuildingId = buildingGroupXmlNode.Attributes("id").Value
						Else
							' Without an id, the building takes the current building count as its
							' id.
							bttbi.BuildingId = BuildingsAndFloorsToolBox.BuildingCount
						End If
						If IsNothing(buildingGroupXmlNode.Attributes("DataBaseId")) = False Then
							bttbi.DataBaseId = buildingGroupXmlNode.Attributes("DataBaseId").Value
						End If
						For Each buildingXmlNode As XmlNode In buildingGroupXmlNode.ChildNodes
							If buildingXmlNode.Name = "floor" Then
								' Each floor is added with AddFloor(False) and marked as not new.
								' Its id comes from the attribute when present, otherwise
								' SetFloorID assigns one. The name and floorNum attributes are
								' required, as they are read without a check.
								Dim ftbi As FloorToolBoxItem = bttbi.AddFloor(False)
								ftbi.MyGraphPanel.IsNewFloor = False
								If IsNothing(buildingXmlNode.Attributes("id")) = False Then
									bttbi.SetFloorID(ftbi, buildingXmlNode.Attributes("id").Value)
								Else
									bttbi.SetFloorID(ftbi)
								End If
								ftbi.FloorName = buildingXmlNode.Attributes("name").Value
								ftbi.FloorNumber = buildingXmlNode.Attributes("floorNum").Value
								If Not IsNothing(buildingXmlNode.Attributes("DataBaseId")) Then
									ftbi.DataBaseId = buildingXmlNode.Attributes("DataBaseId").Value
								End If
								For Each mapData As XmlNode In buildingXmlNode.ChildNodes
									If mapData.Name = "map" Then
										DownloadMap(ftbi, mapData.Attributes("path").Value)
									ElseIf mapData.Name = "nodes" Then
										For i As Integer = 0 To mapData.ChildNodes.Count - 1
											DoEvents()
											AddNode(ftbi, mapData.ChildNodes(i))
										Next
									ElseIf mapData.Name = "edges" Then
										For i As Integer = 0 To mapData.ChildNodes.Count - 1
											DoEvents()
											AddArc(ftbi, mapData.ChildNodes(i))
										Next
									End If
								Next
							End If
						Next
					End If
				Next
			ElseIf buildingNode.Name = "CategoryList" Then
				' A CategoryList element overrides the name; if no such element is present, the
				' fallback below uses the first POI list.
				ProjectCategoryListName = buildingNode.Attributes("value").Value
			End If
		Next
		If String.IsNullOrEmpty(ProjectCategoryListName) Then
			ProjectCategoryListName = PoiLists(0).Name
		End If
		' Elevator groups are loaded only for buildings with more than one floor, using offsets
		' built from the floors' current map images.
		For Each obj As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
			If TypeOf obj Is BuildingToolBoxItem Then
				Dim tbi As BuildingToolBoxItem = obj
				If tbi.FloorCount > 1 Then
					Dim offsetsList As List(Of FloorOffset) = GetOffsetsList(tbi)
					LoadElevatorGroupsFromXmlDocument(xmlDoc, tbi.BuildingName, tbi.BuildingId, offsetsList)
				End If
			End If
		Next

		' Whatever the document order, the first item in the panel is flagged for selection, and
		' it becomes the selected building if none was chosen.
		If BuildingsAndFloorsToolBox.BuildingsStackPanel.Children.Count > 0 Then
			If TypeOf BuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0) Is BuildingToolBoxItem Then
				Dim tbi As BuildingToolBoxItem = BuildingsAndFloorsToolBox.BuildingsStackPanel.Children(0)
				If IsNothing(CurrentlySelectedBuilding) Then CurrentlySelectedBuilding = tbi
				tbi.DoSelectAfterLoad = True
			End If
		End If

		BuildingEntrances.Clear()

		' Entrance ids are forced to be strictly increasing. For example, ids 3, 3, 1 become 3, 4,
		' 5: the first 3 exceeds -1 and is kept, the second is at or below 3 and becomes 4, and
		' the 1 is at or below 4 and becomes 5.
		Dim currentEntranceID As Integer = -1
		Dim BuildingEntranceNodes = xmlDoc.SelectNodes("//BuildingEntrance")
		For Each bNode As XmlNode In BuildingEntranceNodes
			Dim be As New BuildingEntrance
			If IsNothing(bNode.Attributes("ID")) = False Then
				be.ID = bNode.Attributes("ID").Value
			End If
			If be.ID <= currentEntranceID Then
				be.ID = CInt(currentEntranceID + 1)
			End If
			currentEntranceID = be.ID
			If IsNothing(bNode.Attributes("Name")) = False Then
				be.Name = bNode.Attributes("Name").Value
			End If
			Dim CampusNodePointString As String = ""
			If IsNothing(bNode.Attributes("CampusNode")) = False Then
				CampusNodePointString = bNode.Attributes("CampusNode").Value
			End If
			If String.IsNullOrEmpty(CampusNodePointString) = False Then
				If IsNothing(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap) = False Then
					For Each ellipseControl As EllipseControl In HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.CampusMap.MyGraphPanel.NodesPanel.Children
						' CampusNode holds "x,y", parsed with Single.Parse under the current
						' culture. A waypoint matches only when Point.ToString produces exactly
						' the same text for both points.
						Dim sa() As String = CampusNodePointString.Split(",")
						Dim point As New System.Windows.Point(Single.Parse(sa(0)), Single.Parse(sa(1)))
						If ellipseControl.Point.ToString = point.ToString Then
							be.CampusWaypoint = ellipseControl
							Exit For
						End If
					Next
				End If
			End If
			' Without a BuildingId attribute the id stays 0, so the entrance attaches to a
			' building whose id is 0, if there is one.
			Dim BuildingID As Integer
			If IsNothing(bNode.Attributes("BuildingId")) = False Then
				BuildingID = bNode.Attributes("BuildingId").Value
			End If
			For Each buildingObj As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
				If TypeOf buildingObj Is BuildingToolBoxItem Then
					Dim bbtbi As BuildingToolBoxItem = buildingObj
					If bbtbi.BuildingId = BuildingID Then
						be.Building = bbtbi
						' A missing FloorNumber likewise defaults to 0.
						Dim floorNumber As Integer
						If IsNothing(bNode.Attributes("FloorNumber")) = False Then
							floorNumber = bNode.Attributes("FloorNumber").Value
						End If
						For Each obj As Object In bbtbi.FloorsStackPanel.Children
							If TypeOf obj Is FloorToolBoxItem Then
								Dim ftbi As FloorToolBoxItem = obj
								If ftbi.FloorNumber = floorNumber Then
									be.Floor = ftbi
									Dim BuildingNodeString As String = ""
									If IsNothing(bNode.Attributes("FloorNode")) = False Then
										BuildingNodeString = bNode.Attributes("FloorNode").Value
									End If
									If String.IsNullOrEmpty(BuildingNodeString) = False Then
										For Each ellipseControl As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
											' FloorNode is compared as raw text against
											' Point.ToString, without parsing, so it must be
											' stored in that exact format.
											If ellipseControl.Point.ToString = BuildingNodeString Then
												be.FloorWaypoint = ellipseControl
												Exit For
											End If
										Next
									End If
									Exit For
								End If
							End If
						Next
						Exit For
					End If
				End If
			Next
			' The entrance is added even when no building, floor or waypoint matched, leaving
			' those members unset.
			BuildingEntrances.Add(be)
		Next

		For Each obj As Object In BuildingsAndFloorsToolBox.BuildingsStackPanel.Children
			If TypeOf obj Is BuildingToolBoxItem Then
				Dim tbi As BuildingToolBoxItem = obj
				' Floors are sorted only after every floor and entrance has been attached.
				tbi.SortFloors()
			End If
		Next
		' The flag is set after the event is raised, so ProjectLoaded handlers run before
		' IsProjectLoaded becomes True.
		RaiseEvent ProjectLoaded()
		IsProjectLoaded = True
	End Sub

	''' <summary>
	''' Returns one FloorOffset per floor that has a map image, stacking floors from the highest
	''' floor number down. The building needs at least one floor, since the sort loop indexes
	''' element 0.
	''' </summary>
	Private Function GetOffsetsList(ByVal btbi As BuildingToolBoxItem) As List(Of FloorOffset)
		'need to get offsetsList
		Dim floorNumberListUnordered As New List(Of Integer)
		For Each obj As Object In btbi.FloorsStackPanel.Children
			If TypeOf obj Is FloorToolBoxItem Then
				Dim ftbi As FloorToolBoxItem = obj
				floorNumberListUnordered.Add(ftbi.FloorNumber)
			End If
		Next
		floorNumberListUnordered.Sort()

		Dim sortedFloors As New List(Of FloorToolBoxItem)
		' Each pass scans the panel for the first floor whose number equals the smallest remaining
		' number, adds it, and restarts the scan through GoTo. The result is the floors in
		' ascending number order.
		Do
			For Each obj As Object In btbi.FloorsStackPanel.Children
				If TypeOf obj Is FloorToolBoxItem Then
					Dim ftbi As FloorToolBoxItem = obj
					If ftbi.FloorNumber = floorNumberListUnordered(0) Then
						sortedFloors.Add(ftbi)
						floorNumberListUnordered.RemoveAt(0)
						GoTo MyNext
					End If
				End If
			Next
MyNext:
		Loop Until floorNumberListUnordered.Count = 0

		Dim offsetsList As New List(Of FloorOffset)
		Dim currentOffset As Integer = 0
		' Walking backwards puts the highest floor at offset 0. For example, floor 2 with a height
		' of 300 gets bounds (0,0,w,300), and floor 1 below it gets offset 300.
		For i As Integer = sortedFloors.Count - 1 To 0 Step -1
			Dim ftbi As FloorToolBoxItem = sortedFloors(i)
			If IsNothing(ftbi.MyGraphPanel) = False Then
				' Floors without an image are skipped and do not advance the offset.
				If IsNothing(ftbi.MyGraphPanel.MapImage) Then Continue For
				Dim foff As New FloorOffset
				foff.FloorNumber = ftbi.FloorNumber
				foff.offset = currentOffset
				foff.Bounds = New Rect(0, currentOffset, ftbi.MyGraphPanel.MapImage.PixelWidth, ftbi.MyGraphPanel.MapImage.PixelHeight)
				offsetsList.Add(foff)

				currentOffset += ftbi.MyGraphPanel.MapImage.PixelHeight
			End If
		Next
		Return offsetsList
	End Function

	''' <summary>
	''' Returns a two-element array: the offsets list and a parallel list of map images, with the
	''' same index for the same floor. Every floor must have a MapImage, because nothing is skipped
	''' here.
	''' </summary>
	Public Function GetOffsetsListAndImagesList(ByVal btbi As BuildingToolBoxItem) As Object()
		Dim floorNumberListUnordered As New List(Of Integer)
		For Each obj As Object In btbi.FloorsStackPanel.Children
			If TypeOf obj Is FloorToolBoxItem Then
				Dim ftbi As FloorToolBoxItem = obj
				floorNumberListUnordered.Add(ftbi.FloorNumber)
			End If
		Next
		floorNumberListUnordered.Sort()

		Dim sortedFloors As New List(Of FloorToolBoxItem)
		Do
			For Each obj As Object In btbi.FloorsStackPanel.Children
				If TypeOf obj Is FloorToolBoxItem Then
					Dim ftbi As FloorToolBoxItem = obj
					If ftbi.FloorNumber = floorNumberListUnordered(0) Then
						sortedFloors.Add(ftbi)
						floorNumberListUnordered.RemoveAt(0)
						GoTo MyNext
					End If
				End If
			Next
MyNext:
		Loop Until floorNumberListUnordered.Count = 0

		Dim offsetsList As New List(Of FloorOffset)
		Dim imagesList As New List(Of BitmapSource)
		Dim currentOffset As Integer = 0
		For i As Integer = sortedFloors.Count - 1 To 0 Step -1
			Dim ftbi As FloorToolBoxItem = sortedFloors(i)
			imagesList.Add(ftbi.MyGraphPanel.MapImage)
			Dim foff As New FloorOffset
			foff.FloorNumber = ftbi.FloorNumber
			foff.offset = currentOffset
			foff.Bounds = New Rect(0, currentOffset, ftbi.MyGraphPanel.MapImage.PixelWidth, ftbi.MyGraphPanel.MapImage.PixelHeight)
			offsetsList.Add(foff)

			currentOffset += ftbi.MyGraphPanel.MapImage.PixelHeight
		Next
		Return New Object() {offsetsList, imagesList}
	End Function

	''' <summary>
	''' Keeps the raw DisplaySettings JSON exactly as it was read from the loaded project.
	''' </summary>
	Public Property OriginalSerializedDisplaySettings As String
End Class
