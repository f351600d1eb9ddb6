' Turns floor and campus graph panels into XML fragments, builds a trimmed project document,
' uploads changed map images, and records or releases edit locks. FloorToXml and CampusToXml walk
' the panel's node and arc controls in child order and write one element for each. Each Lock
' method adds a ';'-separated entry to a string in My.Settings and saves it. Each Unlock method
' removes that entry. Both then report the lock state to the web service, whose Boolean result
' they return. Any exception makes the lock calls return False and the lock-status calls return
' Nothing.
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Xml
Imports System.Web
Imports Newtonsoft.Json
Imports System.IO
Imports System.Linq

Partial Public Class ProjectData
    Implements INotifyPropertyChanged
#Region "Uploading"
    ''' <summary>
    ''' Returns only the floor element's OuterXml, with no XML declaration, so the caller embeds it
    ''' in a larger document. DataBaseId is written only when asked for.
    ''' </summary>
    Public Function FloorToXml(ftbi As FloorToolBoxItem, Optional IncludeDataBaseId As Boolean = False) As String
        Dim myXmlDocument As New XmlDocument()
        Dim xmlBuilding As XmlElement = myXmlDocument.CreateElement("floor")
        If IncludeDataBaseId Then
            xmlBuilding.SetAttribute("DataBaseId", ftbi.DataBaseId)
        End If
        xmlBuilding.SetAttribute("id", ftbi.MapID)
        xmlBuilding.SetAttribute("name", ftbi.FloorName)
        xmlBuilding.SetAttribute("floorNum", ftbi.FloorNumber)
        'add image
        Dim xmlMap As XmlElement
        Dim MapPath As String
        ' A floor without an image path gets no map element at all. CampusToXml instead always
        ' writes one.
        If Not String.IsNullOrEmpty(ftbi.MyGraphPanel.MapImagePath) Then
            xmlMap = myXmlDocument.CreateElement("map")
            ' Only the file name is kept, with '+' and '#' replaced by '_'. For example,
            ' C:\maps\Floor+1#A.png becomes Floor_1_A.png.
            MapPath = IO.Path.GetFileName(ftbi.MyGraphPanel.MapImagePath)
            MapPath = MapPath.Replace("+", "_").Replace("#", "_")
            xmlMap.SetAttribute("path", MapPath)
            xmlBuilding.AppendChild(xmlMap)
        End If


        ''''''''''''''''''''''''''NODES'''''''''''''''''''''''''''''''
        Dim xmlNodes As XmlElement = myXmlDocument.CreateElement("nodes")
        ' Nodes are written in the NodesPanel's child order, and their IDs come from each
        ' control's own ID. Every child is cast to EllipseControl.
        For Each n As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
            Dim xmlNodeXml As XmlElement = myXmlDocument.CreateElement("node")
            xmlNodeXml.SetAttribute("x", n.Point.X.ToString)
            xmlNodeXml.SetAttribute("y", n.Point.Y.ToString)
            xmlNodeXml.SetAttribute("isWayPoint", n.IsWayPoint.ToString)
            xmlNodeXml.SetAttribute("isElevator", n.IsElevator.ToString)
            xmlNodeXml.SetAttribute("isStaircase", n.IsStaircase.ToString)
            xmlNodeXml.SetAttribute("Passable", n.IsPassable.ToString)
            xmlNodeXml.SetAttribute("Accessible", n.IsAccessible.ToString)
            xmlNodeXml.SetAttribute("roomNumber", n.DisplayName)
            ' The description is passed through GlobalFunctions.base64_encode before it is
            ' written. Free text therefore goes into the attribute in encoded form.
            xmlNodeXml.SetAttribute("roomDescription", GlobalFunctions.base64_encode(n.Description))
            ' Nodes are always written with isExtraNode as "False", while edges write their real
            ' IsExtraArc value.
            xmlNodeXml.SetAttribute("isExtraNode", "False")
            xmlNodeXml.SetAttribute("PoiCategoryName", n.PoiCategoryName)
            xmlNodeXml.SetAttribute("IsKiosk", n.IsKiosk)
            xmlNodeXml.SetAttribute("IsBuildingEntrance", n.IsBuildingEntrance)

            xmlNodeXml.SetAttribute("ID", n.ID)

            'Handle Departments
            If Not IsNothing(n.Departments) AndAlso n.Departments.Count > 0 Then
                ' The Department id is the position in this node's list, starting at 0, so it is
                ' unique only within one node.
                For i As Integer = 0 To n.Departments.Count - 1
                    Dim xmlNodeType As XmlElement = myXmlDocument.CreateElement("Department")
                    xmlNodeType.SetAttribute("id", i)
                    xmlNodeType.SetAttribute("name", n.Departments(i).Name)
                    xmlNodeXml.AppendChild(xmlNodeType)

                Next
            End If

            'Handle Groups
            If Not IsNothing(n.Groups) AndAlso n.Groups.Count > 0 Then
                ' Group ids follow the same rule as Department ids: a 0-based index within the
                ' node.
                For i As Integer = 0 To n.Groups.Count - 1
                    Dim xmlNodeType As XmlElement = myXmlDocument.CreateElement("Group")
                    xmlNodeType.SetAttribute("id", i)
                    xmlNodeType.SetAttribute("name", n.Groups(i).Name)
                    xmlNodeXml.AppendChild(xmlNodeType)

                Next
            End If

            xmlNodes.AppendChild(xmlNodeXml)
        Next

        xmlBuilding.AppendChild(xmlNodes)

        ''''''''''''''''''''''''''EDGES'''''''''''''''''''''''''''''''

        Dim EdgeID As Integer = 0
        Dim xmlEdges As XmlElement = myXmlDocument.CreateElement("edges")

        ' Edges are numbered 1, 2, 3 and so on in ArcsPanel child order, and the numbering
        ' restarts on every call. Reordering the children changes the IDs.
        For Each a As ArcControl In ftbi.MyGraphPanel.ArcsPanel.Children
            EdgeID += 1
            Dim xmlEdge As XmlElement = myXmlDocument.CreateElement("edge")
            xmlEdge.SetAttribute("x", a.Point1.X.ToString)
            xmlEdge.SetAttribute("y", a.Point1.Y.ToString)
            xmlEdge.SetAttribute("endx", a.Point2.X.ToString)
            xmlEdge.SetAttribute("endy", a.Point2.Y.ToString)

            xmlEdge.SetAttribute("Passable", a.IsPassable.ToString)
            xmlEdge.SetAttribute("Accessible", a.IsAccessible.ToString)
            ' The flag is inverted, so a two-way arc is written with oneway="False" and a one-way
            ' arc with oneway="True".
            xmlEdge.SetAttribute("oneway", (Not a.IsTwoWay).ToString)
            xmlEdge.SetAttribute("weight", a.Weight.ToString)
            xmlEdge.SetAttribute("Name", a.DisplayName)
            xmlEdge.SetAttribute("isExtraArc", a.IsExtraArc.ToString)
            xmlEdge.SetAttribute("ID", EdgeID.ToString)
            xmlEdges.AppendChild(xmlEdge)
        Next
        xmlBuilding.AppendChild(xmlEdges)


        Return xmlBuilding.OuterXml

    End Function

    ''' <summary>
    ''' Writes the same node and edge layout as FloorToXml, under a Campus root with no id, name or
    ''' floorNum attributes.
    ''' </summary>
    Public Function CampusToXml(cmtbi As CampusMapToolBoxItem, Optional IncludeDataBaseId As Boolean = False) As String
        Dim myXmlDocument As New XmlDocument()

        Dim xmlCampusMap As XmlElement = myXmlDocument.CreateElement("Campus")
        If IncludeDataBaseId Then
            xmlCampusMap.SetAttribute("DataBaseId", cmtbi.DataBaseId)
        End If
        Dim xmlMap As XmlElement = myXmlDocument.CreateElement("map")
        ' A campus with no image path is written with an empty path.
        Dim MapPath As String = If(IO.Path.GetFileName(cmtbi.MyGraphPanel.MapImagePath), "")
        MapPath = MapPath.Replace("+", "_").Replace("#", "_")
        xmlMap.SetAttribute("path", MapPath)

        xmlCampusMap.AppendChild(xmlMap)
        ''''''''''''''''''''''''''NODES'''''''''''''''''''''''''''''''
        Dim xmlNodes As XmlElement = myXmlDocument.CreateElement("nodes")
        For Each n As EllipseControl In cmtbi.MyGraphPanel.NodesPanel.Children
            Dim xmlNodeXml As XmlElement = myXmlDocument.CreateElement("node")
            xmlNodeXml.SetAttribute("x", n.Point.X.ToString)
            xmlNodeXml.SetAttribute("y", n.Point.Y.ToString)
            xmlNodeXml.SetAttribute("isWayPoint", n.IsWayPoint.ToString)
            xmlNodeXml.SetAttribute("isElevator", n.IsElevator.ToString)
            xmlNodeXml.SetAttribute("isStaircase", n.IsStaircase.ToString)
            xmlNodeXml.SetAttribute("Passable", n.IsPassable.ToString)
            xmlNodeXml.SetAttribute("Accessible", n.IsAccessible.ToString)
            xmlNodeXml.SetAttribute("roomNumber", n.DisplayName)
            xmlNodeXml.SetAttribute("roomDescription", GlobalFunctions.base64_encode(n.Description))
            xmlNodeXml.SetAttribute("isExtraNode", "False")
            xmlNodeXml.SetAttribute("PoiCategoryName", n.PoiCategoryName)
            xmlNodeXml.SetAttribute("IsKiosk", n.IsKiosk)
            xmlNodeXml.SetAttribute("IsBuildingEntrance", n.IsBuildingEntrance)

            xmlNodeXml.SetAttribute("ID", n.ID)

            'Handle Departments
            If Not IsNothing(n.Departments) AndAlso n.Departments.Count > 0 Then
                For i As Integer = 0 To n.Departments.Count - 1
                    Dim xmlNodeType As XmlElement = myXmlDocument.CreateElement("Department")
                    xmlNodeType.SetAttribute("id", i)
                    xmlNodeType.SetAttribute("name", n.Departments(i).Name)
                    xmlNodeXml.AppendChild(xmlNodeType)

                Next
            End If

            'Handle Groups
            If Not IsNothing(n.Groups) AndAlso n.Groups.Count > 0 Then
                For i As Integer = 0 To n.Groups.Count - 1
                    Dim xmlNodeType As XmlElement = myXmlDocument.CreateElement("Group")
                    xmlNodeType.SetAttribute("id", i)
                    xmlNodeType.SetAttribute("name", n.Groups(i).Name)
                    xmlNodeXml.AppendChild(xmlNodeType)

                Next
            End If

            xmlNodes.AppendChild(xmlNodeXml)
        Next

        xmlCampusMap.AppendChild(xmlNodes)

        ''''''''''''''''''''''''''EDGES'''''''''''''''''''''''''''''''

        Dim EdgeID As Integer = 0
        Dim xmlEdges As XmlElement = myXmlDocument.CreateElement("edges")

        For Each a As ArcControl In cmtbi.MyGraphPanel.ArcsPanel.Children
            EdgeID += 1
            Dim xmlEdge As XmlElement = myXmlDocument.CreateElement("edge")
            xmlEdge.SetAttribute("x", a.Point1.X.ToString)
            xmlEdge.SetAttribute("y", a.Point1.Y.ToString)
            xmlEdge.SetAttribute("endx", a.Point2.X.ToString)
            xmlEdge.SetAttribute("endy", a.Point2.Y.ToString)

            xmlEdge.SetAttribute("Passable", a.IsPassable.ToString)
            xmlEdge.SetAttribute("Accessible", a.IsAccessible.ToString)
            xmlEdge.SetAttribute("oneway", (Not a.IsTwoWay).ToString)
            xmlEdge.SetAttribute("weight", a.Weight.ToString)
            xmlEdge.SetAttribute("Name", a.DisplayName)
            xmlEdge.SetAttribute("isExtraArc", a.IsExtraArc.ToString)
            xmlEdge.SetAttribute("ID", EdgeID.ToString)
            xmlEdges.AppendChild(xmlEdge)
        Next
        xmlCampusMap.AppendChild(xmlEdges)

        Return xmlCampusMap.OuterXml

    End Function

    ''' <summary>
    ''' Output is a declaration followed by a RENTETOR root holding the CategoryList,
    ''' DisplaySettings and an always-empty buildings element.
    ''' </summary>
    Public Function TrimmedProjectToXml() As String
        'Exports empty buildings (no floors) and empty project config file.
        Dim myXmlDocument As New XmlDocument()
        'XmlDeclaration
        Dim xmldecl As XmlDeclaration
        ' The declaration is created before the root exists. InsertBefore with a Nothing
        ' DocumentElement adds it as the first child, and the root is then appended after it.
        xmldecl = myXmlDocument.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        'Append root element
        Dim XmlRoot As XmlElement = myXmlDocument.CreateElement("RENTETOR")
        myXmlDocument.InsertBefore(xmldecl, myXmlDocument.DocumentElement)
        myXmlDocument.AppendChild(XmlRoot)

        Dim xmlCategoryList As XmlElement = myXmlDocument.CreateElement("CategoryList")
        ' Only active POI categories are kept. Indexing a Visual Basic query with (0) maps to
        ' ElementAtOrDefault, so an empty result gives Nothing and the empty-value branch runs
        ' instead of throwing.
        Dim CurrentCategory = From category In GlobalFunctions.PoiLists Where category.IsActive = True
        If Not IsNothing(CurrentCategory(0)) Then
            xmlCategoryList.SetAttribute("value", CurrentCategory(0).Name)
        Else
            xmlCategoryList.SetAttribute("value", "")
        End If
        XmlRoot.AppendChild(xmlCategoryList)

        Try
            ' The frozen flag is True only while the settings are serialized, so the saved JSON
            ' carries IsNodeBorderThicknessFrozen=True. The live settings object is then returned
            ' to False.
            GlobalFunctions.GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True
            Dim GlobalDisplaySettingsJson As String = JsonConvert.SerializeObject(GlobalFunctions.GlobalDisplaySettings)
            GlobalFunctions.GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False
            Dim xmlDisplaySettings As XmlElement = myXmlDocument.CreateElement("DisplaySettings")
            ' The settings are stored as a JSON string inside an XML attribute. XmlElement escapes
            ' the quotes when the document is written.
            xmlDisplaySettings.SetAttribute("value", GlobalDisplaySettingsJson)
            XmlRoot.AppendChild(xmlDisplaySettings)
        Catch ex As Exception

        End Try


        ''''''''''''începe building
        Dim xmlBuildingList As XmlElement = myXmlDocument.CreateElement("buildings")
        ' The buildings element is left empty here, so no floor or building data appears in the
        ' output.
        XmlRoot.AppendChild(xmlBuildingList)

        Return myXmlDocument.OuterXml
    End Function

#Region "Delete this section"

    ''' <summary>
    ''' Uploads only when an image is loaded and it has changed or the floor is new. Any exception
    ''' is swallowed.
    ''' </summary>
    Public Sub UploadFloorMapImage(ftbi As FloorToolBoxItem)

        Try
            If Not IsNothing(ftbi.MyGraphPanel.MapImage) Then
                If ftbi.MyGraphPanel.MapImageUpdated OrElse ftbi.MyGraphPanel.IsNewFloor Then
                    Dim result As Boolean = ftbi.MyGraphPanel.UploadMapImage()
                    If result Then
                        ' The flags are cleared only after UploadMapImage reports success. A
                        ' failed upload therefore keeps MapImageUpdated or IsNewFloor set and is
                        ' tried again on the next call.
                        ftbi.MyGraphPanel.MapImageUpdated = False
                        ftbi.MyGraphPanel.IsNewFloor = False
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Follows the same rules as UploadFloorMapImage, applied to the campus panel's image and
    ''' flags.
    ''' </summary>
    Public Sub UploadCampusMapImage(cmtbi As CampusMapToolBoxItem)

        Try
            If Not IsNothing(cmtbi.MyGraphPanel.MapImage) Then
                If cmtbi.MyGraphPanel.MapImageUpdated OrElse cmtbi.MyGraphPanel.IsNewFloor Then
                    Dim result As Boolean = cmtbi.MyGraphPanel.UploadMapImage()
                    If result Then
                        cmtbi.MyGraphPanel.MapImageUpdated = False
                        cmtbi.MyGraphPanel.IsNewFloor = False
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region
#End Region

#Region "Locking"

#Region "Building"
    ''' <summary>
    ''' Records the lock locally, then asks the web service to set it. The service's answer is the
    ''' return value. Fake or temporary buildings return False before any timer, setting or service
    ''' call.
    ''' </summary>
    Public Function LockBuilding(btbi As BuildingToolBoxItem) As Boolean
        Try
            If btbi.IsFakeOrTempBuilding Then
                Return False
            End If
            ' The refresh timer starts before the lock is confirmed, so it keeps running even when
            ' the service returns False or an exception follows.
            btbi.Start_LockedUpdateTimer()

            ' Each entry in LockedBuildings is "userId,PID,buildingId", and entries are joined by
            ' ';'. For example, user 5 in project 2 on building 10 gives "5,2,10".
            Dim user As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & btbi.BuildingId
            If Not String.IsNullOrEmpty(My.Settings.LockedBuildings) Then
                Dim found As Boolean = False
                ' Entries are compared exactly, so the same building under a different project or
                ' user counts as a separate entry. Settings are saved only when an entry is added.
                For Each s As String In My.Settings.LockedBuildings.Split(";")

                    If s = user Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then

                    My.Settings.LockedBuildings &= ";" & user
                    My.Settings.Save()
                End If
            Else
                ' An empty list starts with this entry.
                My.Settings.LockedBuildings = user
                My.Settings.Save()

            End If

            ' CInt throws if BuildingId is not numeric, and the Catch then returns False after the
            ' local entry has already been saved.
            Return _RENTETORWebService.UpdateBuildingLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, CInt(btbi.BuildingId), True)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops the refresh timer, removes the matching entry from LockedBuildings, saves the
    ''' settings, and then asks the service to clear the lock.
    ''' </summary>
    Public Function UnlockBuilding(btbi As BuildingToolBoxItem) As Boolean
        Try
            If btbi.IsFakeOrTempBuilding Then
                Return False
            End If
            btbi.Stop_LockedUpdateTimer()

            Dim user As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & btbi.BuildingId
            If Not String.IsNullOrEmpty(My.Settings.LockedBuildings) AndAlso My.Settings.LockedBuildings.Contains(";") Then
                Dim found As Boolean = False
                Dim UserArray = My.Settings.LockedBuildings.Split(";")

                Dim newUserArray = New List(Of String)
                ' Every entry equal to user is dropped, duplicates included. For example,
                ' "5,2,10;5,2,11" with user "5,2,10" leaves "5,2,11".
                For Each s As String In UserArray
                    If Not s = user Then
                        newUserArray.Add(s)
                    End If
                Next

                ' The three branches rejoin the remaining entries with ';': zero entries give an
                ' empty string, one entry is kept as it is, and more are joined in their original
                ' order.
                If newUserArray.Count = 0 Then
                    My.Settings.LockedBuildings = String.Empty
                ElseIf newUserArray.Count = 1 Then
                    My.Settings.LockedBuildings = newUserArray(0)
                ElseIf newUserArray.Count > 1 Then
                    My.Settings.LockedBuildings = String.Empty
                    For i As Integer = 0 To newUserArray.Count - 1
                        If i > 0 Then

                            My.Settings.LockedBuildings &= ";"
                        End If
                        My.Settings.LockedBuildings &= newUserArray(i)
                    Next
                End If

            Else
                ' With no ';' the list holds at most one entry, which is cleared only when it
                ' equals user.
                If My.Settings.LockedBuildings = user Then My.Settings.LockedBuildings = String.Empty
            End If
            ' Settings are saved on every unlock, even when nothing was removed.
            My.Settings.Save()

            Return _RENTETORWebService.UpdateBuildingLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, CInt(btbi.BuildingId), False)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing on any exception, so callers must tell that apart from a real status.
    ''' </summary>
    Public Function GetBuildingLockStatus(bid As Integer) As RENTETORWebService.LockStatus
        Try
            Return _RENTETORWebService.GetBuildingLockStatus(GlobalFunctions.PID, bid)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Campus"
    ''' <summary>
    ''' The campus key is "userId,PID" with no map id, so at most one campus lock per user and
    ''' project is recorded.
    ''' </summary>
    Public Function LockCampus(cmtbi As CampusMapToolBoxItem) As Boolean
        Try

            cmtbi.Start_LockedUpdateTimer()

            Dim user As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID
            ' The lookup-and-append steps match LockBuilding, applied to LockedCampusMaps.
            If Not String.IsNullOrEmpty(My.Settings.LockedCampusMaps) Then
                Dim found As Boolean = False
                For Each s As String In My.Settings.LockedCampusMaps.Split(";")

                    If s = user Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then

                    My.Settings.LockedCampusMaps &= ";" & user
                    My.Settings.Save()
                End If
            Else
                My.Settings.LockedCampusMaps = user
                My.Settings.Save()

            End If

            ' The service result is returned even though the local entry was saved first, so a
            ' False reply leaves the entry in settings.
            Return _RENTETORWebService.UpdateCampusLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, True)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the "userId,PID" entry from LockedCampusMaps with the same rebuild rules as
    ''' UnlockBuilding, then tells the service to clear the lock.
    ''' </summary>
    Public Function UnlockCampus(cmtbi As CampusMapToolBoxItem) As Boolean
        Try

            cmtbi.Stop_LockedUpdateTimer()

            Dim user As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID
            If Not String.IsNullOrEmpty(My.Settings.LockedCampusMaps) AndAlso My.Settings.LockedCampusMaps.Contains(";") Then
                Dim found As Boolean = False
                Dim UserArray = My.Settings.LockedCampusMaps.Split(";")

                Dim newUserArray = New List(Of String)
                For Each s As String In UserArray
                    If Not s = user Then
                        newUserArray.Add(s)
                    End If
                Next

                ' For example, "5,2;7,2" with user "5,2" leaves one entry, which is stored as the
                ' plain string "7,2".
                If newUserArray.Count = 0 Then
                    My.Settings.LockedCampusMaps = String.Empty
                ElseIf newUserArray.Count = 1 Then
                    My.Settings.LockedCampusMaps = newUserArray(0)
                ElseIf newUserArray.Count > 1 Then
                    My.Settings.LockedCampusMaps = String.Empty
                    For i As Integer = 0 To newUserArray.Count - 1
                        If i > 0 Then
                            My.Settings.LockedCampusMaps &= ";"
                        End If
                        My.Settings.LockedCampusMaps &= newUserArray(i)
                    Next
                End If
            Else
                If My.Settings.LockedCampusMaps = user Then My.Settings.LockedCampusMaps = String.Empty
            End If
            My.Settings.Save()

            Return _RENTETORWebService.UpdateCampusLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, False)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' As with buildings, any exception returns Nothing instead of a LockStatus.
    ''' </summary>
    Public Function GetCampusLockStatus() As RENTETORWebService.LockStatus
        Try
            Return _RENTETORWebService.GetCampusLockStatus(GlobalFunctions.PID)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region


#Region "Floor"
    ''' <summary>
    ''' Unlike LockBuilding, there is no fake-building check here. The timer starts and the entry is
    ''' recorded before the service call.
    ''' </summary>
    Public Function LockFloor(ftbi As FloorToolBoxItem) As Boolean
        Try
            ftbi.Start_LockedUpdateTimer()

            ' The floor key adds the parent building id and MapID. For example, user 5, project 2,
            ' building 10 and map 3 give "5,2,10,3".
            Dim user As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & ftbi.ParentBuilding.BuildingId & "," & ftbi.MapID
            If Not String.IsNullOrEmpty(My.Settings.LockedFloors) Then
                Dim found As Boolean = False
                For Each s As String In My.Settings.LockedFloors.Split(";")

                    If s = user Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then

                    My.Settings.LockedFloors &= ";" & user
                    My.Settings.Save()
                End If
            Else
                My.Settings.LockedFloors = user
                My.Settings.Save()

            End If

            ' Only the building id goes through CInt. MapID is passed to the service as it is.
            Return _RENTETORWebService.UpdateFloorLock(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, CInt(ftbi.ParentBuilding.BuildingId), ftbi.MapID, True)

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region
#End Region

End Class
