' Serializes a campus map graph to XML, builds a reduced project XML, uploads changed map images,
' and takes or releases edit locks on buildings, the campus and floors. Each lock call starts or
' stops the item's lock timer and edits a semicolon-separated list of identifiers kept in user
' settings, saving it. It then reports the new state through HomeWindow2's AltMsgService and
' pushes a LockStatus to the toolbox item. Lock and unlock methods catch every exception and
' report it as False, so callers see only success or failure. Image uploads likewise catch and
' discard exceptions.
Imports UIControls
Imports System.Xml.Serialization
Imports System.IO
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Windows.Controls

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Builds a standalone "Campus" element holding a map element, then one node element per child
    ''' of NodesPanel, then one edge element per child of ArcsPanel. Only the element's markup is
    ''' returned, not a full document.
    ''' </summary>
    Public Function CampusToXml(ByVal cmtbi As CampusMapToolBoxItem, Optional ByVal IncludeDataBaseId As Boolean = False) As String

        Dim xDoc As New Xml.XmlDocument
        Dim rootElement As Xml.XmlElement = xDoc.CreateElement("Campus")

        ' The DataBaseId attribute is written only on request, so the same method can produce XML
        ' with or without the stored id.
        If IncludeDataBaseId = True Then
            rootElement.SetAttribute("DataBaseId", cmtbi.DataBaseId)
        End If

        Dim mapElement As Xml.XmlElement = xDoc.CreateElement("map")
        ' GetFileName returns Nothing for a Nothing path, and the If fallback turns that into an
        ' empty string so the Replace calls cannot fail. Only the file name is kept; for example
        ' "C:\maps\A+B#1.png" becomes "A_B_1.png".
        Dim imageFileName As String = If(IO.Path.GetFileName(cmtbi.MyGraphPanel.MapImagePath), "")
        imageFileName = imageFileName.Replace("+", "_").Replace("#", "_")
        mapElement.SetAttribute("path", imageFileName)
        rootElement.AppendChild(mapElement)

        Dim nodesElement As Xml.XmlElement = xDoc.CreateElement("nodes")
        For Each node As EllipseControl In cmtbi.MyGraphPanel.NodesPanel.Children
            Dim nodeElement As Xml.XmlElement = xDoc.CreateElement("node")
            nodeElement.SetAttribute("x", node.Point.X.ToString)
            nodeElement.SetAttribute("y", node.Point.Y.ToString)
            nodeElement.SetAttribute("isWayPoint", node.IsWayPoint.ToString)
            nodeElement.SetAttribute("isElevator", node.IsElevator.ToString)
            nodeElement.SetAttribute("isStaircase", node.IsStaircase.ToString)
            nodeElement.SetAttribute("Passable", node.IsPassable.ToString)
            nodeElement.SetAttribute("Accessible", node.IsAccessible.ToString)
            nodeElement.SetAttribute("roomNumber", node.DisplayName)
            ' Descriptions are passed through GlobalFunctions.base64_encode, as are the department
            ' and group descriptions below. Names and display names are written as they are.
            nodeElement.SetAttribute("roomDescription", GlobalFunctions.base64_encode(node.Description))
            ' Campus nodes are always written with isExtraNode set to "False". Edges take their
            ' isExtraArc value from the arc itself.
            nodeElement.SetAttribute("isExtraNode", False.ToString)

            nodeElement.SetAttribute("PoiCategoryName", node.PoiCategoryName)
            ' IsKiosk and IsBuildingEntrance are passed without ToString and rely on implicit
            ' conversion to the attribute's string type.
            nodeElement.SetAttribute("IsKiosk", node.IsKiosk)
            nodeElement.SetAttribute("IsBuildingEntrance", node.IsBuildingEntrance)

            nodeElement.SetAttribute("ID", node.ID)
            ' Add Department Ids if any
            If Not IsNothing(node.Departments) AndAlso node.Departments.Count > 0 Then
                ' The department "id" written here is the department's position in
                ' node.Departments, not a value stored on the department. Three departments get
                ' ids 0, 1 and 2.
                For departmentId As Integer = 0 To node.Departments.Count - 1
                    Dim dept As Xml.XmlElement = xDoc.CreateElement("Department")
                    dept.SetAttribute("id", departmentId)
                    dept.SetAttribute("name", node.Departments(departmentId).Name)
                    dept.SetAttribute("description", GlobalFunctions.base64_encode(node.Departments(departmentId).Description))
                    nodeElement.AppendChild(dept)
                Next
            End If
            ' Add Group Ids if any
            If Not IsNothing(node.Groups) AndAlso node.Groups.Count > 0 Then
                ' Groups follow the same pattern: "id" is the loop index, so the first group of
                ' every node is 0.
                For level As Integer = 0 To node.Groups.Count - 1
                    Dim group As Xml.XmlElement = xDoc.CreateElement("Group")
                    group.SetAttribute("id", level)
                    group.SetAttribute("name", node.Groups(level).Name)
                    group.SetAttribute("description", GlobalFunctions.base64_encode(node.Groups(level).Description))
                    nodeElement.AppendChild(group)
                Next
            End If

            nodesElement.AppendChild(nodeElement)
        Next
        rootElement.AppendChild(nodesElement)

        ' Edge IDs are numbered by enumeration order. The counter starts at 0 and is incremented
        ' before use, so N arcs get IDs 1 to N. Reordering ArcsPanel.Children renumbers them.
        Dim EdgeId As Integer = 0

        Dim edgesElement As Xml.XmlElement = xDoc.CreateElement("edges")
        For Each arc As ArcControl In cmtbi.MyGraphPanel.ArcsPanel.Children

            EdgeId += 1

            Dim arcElement As Xml.XmlElement = xDoc.CreateElement("edge")
            arcElement.SetAttribute("x", arc.Point1.X.ToString)
            arcElement.SetAttribute("y", arc.Point1.Y.ToString)
            arcElement.SetAttribute("endx", arc.Point2.X.ToString)
            arcElement.SetAttribute("endy", arc.Point2.Y.ToString)
            arcElement.SetAttribute("Passable", arc.IsPassable.ToString)
            arcElement.SetAttribute("Accessible", arc.IsAccessible.ToString)
            ' "oneway" is the negation of IsTwoWay, so a two-way arc writes "False" and a one-way
            ' arc writes "True".
            arcElement.SetAttribute("oneway", (Not arc.IsTwoWay).ToString)

            arcElement.SetAttribute("weight", arc.Weight.ToString)
            arcElement.SetAttribute("Name", arc.DisplayName)
            arcElement.SetAttribute("isExtraArc", arc.IsExtraArc.ToString)

            'ADD NEW UNIQUE ID FOR ARC
            arcElement.SetAttribute("ID", EdgeId.ToString)

            edgesElement.AppendChild(arcElement)
        Next
        rootElement.AppendChild(edgesElement)

        ' rootElement was never appended to xDoc, so OuterXml yields just this element with no XML
        ' declaration. This suits embedding it in a larger document.
        Return rootElement.OuterXml
    End Function

    ''' <summary>
    ''' Creates an XML document from Project including a CategoryList. This will only include the CategoryList and DisplaySettings.
    ''' </summary>
    ''' <returns>String representation of XML document</returns>
    Public Function TrimmedProjectToXml() As String

        Dim xDoc As New Xml.XmlDocument
        ' The declaration is inserted before DocumentElement while that is still Nothing.
        ' InsertBefore with a Nothing reference node adds it at the end, which at this point makes
        ' it the first child, ahead of the root appended next.
        Dim declaration As Xml.XmlDeclaration = xDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        Dim rootElement As Xml.XmlElement = xDoc.CreateElement("RENTETOR")

        xDoc.InsertBefore(declaration, xDoc.DocumentElement)
        xDoc.AppendChild(rootElement)

        Dim xCategoryListElement As Xml.XmlElement = xDoc.CreateElement("CategoryList")
        ' The query is deferred. Indexing a VB query result uses ElementAtOrDefault, so
        ' activePoiLists(0) is the first active list, or Nothing when no list is active.
        Dim activePoiLists As IEnumerable(Of PoiList) = From pl As PoiList In GlobalFunctions.PoiLists
                                                        Where pl.IsActive

        If Not IsNothing(activePoiLists(0)) Then
            ' Only the first active list's name is recorded. When none is active, the Else branch
            ' writes an empty value.
            xCategoryListElement.SetAttribute("value", activePoiLists(0).Name)
        Else
            xCategoryListElement.SetAttribute("value", "")
        End If

        rootElement.AppendChild(xCategoryListElement)

        Try
            ' IsNodeBorderThicknessFrozen is True only while the global settings are serialized
            ' and is set back to False right after.
            GlobalFunctions.GlobalDisplaySettings.IsNodeBorderThicknessFrozen = True

            Dim json As String = JsonConvert.SerializeObject(GlobalFunctions.GlobalDisplaySettings)

            GlobalFunctions.GlobalDisplaySettings.IsNodeBorderThicknessFrozen = False

            Dim xDisplaySettingsElement As Xml.XmlElement = xDoc.CreateElement("DisplaySettings")
            ' The whole JSON text is stored as an attribute value. XmlDocument escapes its quotes
            ' when the document is written out.
            xDisplaySettingsElement.SetAttribute("value", json)
            rootElement.AppendChild(xDisplaySettingsElement)
        Catch ex As Exception

        End Try

        ' An empty "buildings" element is always appended, whether or not the DisplaySettings step
        ' succeeded. If serialization throws, the DisplaySettings element is simply left out.
        Dim buildingsElement As Xml.XmlElement = xDoc.CreateElement("buildings")
        rootElement.AppendChild(buildingsElement)

        Return xDoc.OuterXml
    End Function

    ''' <summary>
    ''' Uploads only when a map image is present and it was either changed or belongs to a new
    ''' floor. Both flags are cleared only when UploadMapImage returns True, so a failed upload is
    ''' tried again on the next call.
    ''' </summary>
    Public Sub UploadFloorMapImage(ByVal ftbi As FloorToolBoxItem)

        Try

            If Not IsNothing(ftbi.MyGraphPanel.MapImage) AndAlso (ftbi.MyGraphPanel.MapImageUpdated OrElse ftbi.MyGraphPanel.IsNewFloor) Then
                If ftbi.MyGraphPanel.UploadMapImage Then
                    ftbi.MyGraphPanel.MapImageUpdated = False
                    ftbi.MyGraphPanel.IsNewFloor = False
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Applies the same upload-and-clear rule as UploadFloorMapImage to the campus map's graph
    ''' panel.
    ''' </summary>
    Public Sub UploadCampusMapImage(ByVal cmtbi As CampusMapToolBoxItem)

        Try

            If Not IsNothing(cmtbi.MyGraphPanel.MapImage) AndAlso (cmtbi.MyGraphPanel.MapImageUpdated OrElse cmtbi.MyGraphPanel.IsNewFloor) Then
                If cmtbi.MyGraphPanel.UploadMapImage Then
                    cmtbi.MyGraphPanel.MapImageUpdated = False
                    cmtbi.MyGraphPanel.IsNewFloor = False
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

#Region "Locking"

    ''' <summary>
    ''' Returns True only when the local settings entry is stored and the service calls succeed. A
    ''' fake or temporary building returns False before the timer or settings are touched.
    ''' </summary>
    Public Function LockBuilding(btbi As BuildingToolBoxItem) As Boolean
        Try
            If btbi.IsFakeOrTempBuilding = True Then
                Return False
            End If
            ' The lock timer is started before the settings and service steps, so it is already
            ' running if those steps later fail.
            btbi.Start_LockedUpdateTimer()

            ' The building lock key has three parts, "userId,projectId,buildingId". Campus keys
            ' have two parts and floor keys four, each in its own setting.
            Dim lockItemIdentifier As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & btbi.BuildingId

            ' Any stored list, one entry included, is parsed and this identifier appended when
            ' missing. Only an empty setting goes to the Else branch. Example stored value:
            ' "5,12,3;5,12,7".
            If Not String.IsNullOrEmpty(My.Settings.LockedBuildings) Then
                Dim isLocked As Boolean = False
                'split
                For Each lockedItemIdentifierInSettings In My.Settings.LockedBuildings.Split(";")
                    If lockedItemIdentifierInSettings = lockItemIdentifier Then
                        'already exists, once locked now
                        isLocked = True
                        Exit For
                    End If
                Next
                'Not found so Add like normally, we have to add ourself to the list
                If isLocked = False Then
                    ' Appending with a leading ";" is correct here because this branch runs only
                    ' when the setting already holds at least one entry.
                    My.Settings.LockedBuildings += ";" & lockItemIdentifier
                    My.Settings.Save()
                End If
            Else
                'simple case, not initialized yet
                My.Settings.LockedBuildings = lockItemIdentifier
                My.Settings.Save()
            End If
            ' update lock status
            Try
                ' The service is told the building is now locked by this user. The building id
                ' goes in the third argument with Nothing in the second, and InsertLockedItem's
                ' result is not inspected.
                Dim t = HomeWindow2.Instance.AltMsgService.InsertLockedItem(GlobalFunctions.PID, Nothing, btbi.BuildingId, LockedItemType.Building, True, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
                ' The status shown on the item is built locally from the current user and Now.
                ' Only LastUpdated comes from the service.
                Dim lockstatus As New RENTETORWebService.LockStatus
                lockstatus.IsLocked = True
                lockstatus.LockedById = GlobalFunctions.UserInfo.id
                lockstatus.LockedByName = GlobalFunctions.UserInfo.firstname
                lockstatus.LockedAsOf = Now
                lockstatus.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(GlobalFunctions.PID, Nothing, btbi.BuildingId, LockedItemType.Building)
                btbi.RefreshLockedStatus(lockstatus)
            Catch ex As Exception
                ' A service failure returns False even though the settings entry was already saved
                ' above.
                Return False
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reverses LockBuilding: stops the timer, removes this user's key from LockedBuildings, saves,
    ''' and reports the unlock to the service. Fake or temporary buildings return False without
    ''' changes.
    ''' </summary>
    Public Function UnlockBuilding(btbi As BuildingToolBoxItem) As Boolean
        Try
            If btbi.IsFakeOrTempBuilding = True Then
                Return False
            End If
            btbi.Stop_LockedUpdateTimer()

            Dim lockItemIdentifier As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & btbi.BuildingId
            ' The list is split and rebuilt only when it contains a separator. A single entry is
            ' handled by the direct comparison in the Else branch.
            If Not String.IsNullOrEmpty(My.Settings.LockedBuildings) AndAlso My.Settings.LockedBuildings.Contains(";") Then
                Dim arr() As String = My.Settings.LockedBuildings.Split(";")
                Dim newList As New List(Of String)

                For Each lockedItemIdentifierInSettings In arr
                    If lockedItemIdentifierInSettings <> lockItemIdentifier Then
                        'Since we are no longer locked simply add to new list and ignore our entry
                        newList.Add(lockedItemIdentifierInSettings)
                    End If
                Next
                ' Rebuilds the setting from the kept entries. For example, removing "5,12,3" from
                ' "5,12,3;5,12,7" leaves one entry, so the setting becomes "5,12,7". Every
                ' matching copy of the key is dropped.
                If newList.Count = 0 Then
                    My.Settings.LockedBuildings = String.Empty
                ElseIf newList.Count = 1 Then
                    My.Settings.LockedBuildings = newList.Item(0)
                ElseIf newList.Count > 1 Then
                    ' Joins two or more kept entries with ";" between them and none at the ends,
                    ' matching the format LockBuilding parses.
                    My.Settings.LockedBuildings = String.Empty
                    For i As Integer = 0 To newList.Count - 1
                        If i > 0 Then
                            My.Settings.LockedBuildings += ";"
                        End If
                        My.Settings.LockedBuildings += newList.Item(i)
                    Next
                End If
            Else
                ' Without a separator the setting holds at most one entry. It is cleared only
                ' when it is this identifier.
                If My.Settings.LockedBuildings = lockItemIdentifier Then My.Settings.LockedBuildings = String.Empty
            End If
            ' Settings are saved on every path, including when nothing matched and the value is
            ' unchanged.
            My.Settings.Save()
            ' update lock status
            Try
                ' Same service call as in LockBuilding but with False, so the server records the
                ' building as unlocked.
                Dim t = HomeWindow2.Instance.AltMsgService.InsertLockedItem(GlobalFunctions.PID, Nothing, btbi.BuildingId, LockedItemType.Building, False, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
                Dim lockstatus As New RENTETORWebService.LockStatus
                lockstatus.IsLocked = False
                lockstatus.LockedById = GlobalFunctions.UserInfo.id
                lockstatus.LockedByName = GlobalFunctions.UserInfo.firstname
                lockstatus.LockedAsOf = Now
                lockstatus.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(GlobalFunctions.PID, Nothing, btbi.BuildingId, LockedItemType.Building)
                btbi.RefreshLockedStatus(lockstatus)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks HomeWindow2 to reload locked items, then returns a newly constructed LockStatus whose
    ''' fields are not filled from bid. Returns Nothing if the reload throws.
    ''' </summary>
    Public Function GetBuildingLockStatus(bid As Integer) As RENTETORWebService.LockStatus
        Try
            HomeWindow2.Instance.GetLockedItems()
            Return New RENTETORWebService.LockStatus

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The campus lock has no fake-item check. Its key is "userId,projectId", and the service
    ''' records it as a Project lock with both building and map arguments Nothing.
    ''' </summary>
    Public Function LockCampus(cmtbi As CampusMapToolBoxItem) As Boolean
        Try
            cmtbi.Start_LockedUpdateTimer()

            Dim lockItemIdentifier As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID

            If Not String.IsNullOrEmpty(My.Settings.LockedCampusMaps) Then
                Dim isLocked As Boolean = False
                'split
                For Each lockedItemIdentifierInSettings In My.Settings.LockedCampusMaps.Split(";")
                    If lockedItemIdentifierInSettings = lockItemIdentifier Then
                        'already exists, once locked now
                        isLocked = True
                        Exit For
                    End If
                Next
                'Not found so Add like normally, we have to add ourself to the list
                If isLocked = False Then
                    My.Settings.LockedCampusMaps += ";" & lockItemIdentifier
                    My.Settings.Save()
                End If
            Else
                'simple case, not initialized yet
                My.Settings.LockedCampusMaps = lockItemIdentifier
                My.Settings.Save()
            End If
            ' update lock status
            Try
                Dim t = HomeWindow2.Instance.AltMsgService.InsertLockedItem(GlobalFunctions.PID, Nothing, Nothing, LockedItemType.Project, True, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
                Dim lockstatus As New RENTETORWebService.LockStatus
                lockstatus.IsLocked = True
                lockstatus.LockedById = GlobalFunctions.UserInfo.id
                lockstatus.LockedByName = GlobalFunctions.UserInfo.firstname
                lockstatus.LockedAsOf = Now
                lockstatus.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(GlobalFunctions.PID, Nothing, Nothing, LockedItemType.Project)
                cmtbi.RefreshLockedStatus(lockstatus)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes this user's "userId,projectId" key from LockedCampusMaps using the same split,
    ''' filter and rejoin rules as UnlockBuilding, then reports a Project unlock.
    ''' </summary>
    Public Function UnlockCampus(cmtbi As CampusMapToolBoxItem) As Boolean
        Try

            cmtbi.Stop_LockedUpdateTimer()

            Dim lockItemIdentifier As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID
            If Not String.IsNullOrEmpty(My.Settings.LockedCampusMaps) AndAlso My.Settings.LockedCampusMaps.Contains(";") Then

                Dim arr() As String = My.Settings.LockedCampusMaps.Split(";")
                Dim newList As New List(Of String)

                For Each lockedItemIdentifierInSettings In arr
                    If lockedItemIdentifierInSettings <> lockItemIdentifier Then
                        'Since we are no longer locked simply add to new list and ignore our entry
                        newList.Add(lockedItemIdentifierInSettings)
                    End If
                Next
                If newList.Count = 0 Then
                    My.Settings.LockedCampusMaps = String.Empty
                ElseIf newList.Count = 1 Then
                    My.Settings.LockedCampusMaps = newList.Item(0)
                ElseIf newList.Count > 1 Then
                    My.Settings.LockedCampusMaps = String.Empty
                    For i As Integer = 0 To newList.Count - 1
                        If i > 0 Then
                            My.Settings.LockedCampusMaps += ";"
                        End If
                        My.Settings.LockedCampusMaps += newList.Item(i)
                    Next
                End If
            Else
                ' Without a separator the setting holds at most one entry, so it is cleared only
                ' when that entry is this key.
                If My.Settings.LockedCampusMaps = lockItemIdentifier Then My.Settings.LockedCampusMaps = String.Empty
            End If
            My.Settings.Save()
            ' update lock status
            Try
                Dim t = HomeWindow2.Instance.AltMsgService.InsertLockedItem(GlobalFunctions.PID, Nothing, Nothing, LockedItemType.Project, False, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
                Dim lockstatus As New RENTETORWebService.LockStatus
                lockstatus.IsLocked = False
                lockstatus.LockedById = GlobalFunctions.UserInfo.id
                lockstatus.LockedByName = GlobalFunctions.UserInfo.firstname
                lockstatus.LockedAsOf = Now
                lockstatus.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(GlobalFunctions.PID, Nothing, Nothing, LockedItemType.Project)
                cmtbi.RefreshLockedStatus(lockstatus)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Like GetBuildingLockStatus, this reloads locked items and returns a new LockStatus, or
    ''' Nothing on error.
    ''' </summary>
    Public Function GetCampusLockStatus() As RENTETORWebService.LockStatus
        Try
            HomeWindow2.Instance.GetLockedItems()
            Return New RENTETORWebService.LockStatus

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Floors are keyed by user, project, parent building and MapID. This requires
    ''' ftbi.ParentBuilding to be set; any exception ends in False.
    ''' </summary>
    Public Function LockFloor(ftbi As FloorToolBoxItem) As Boolean
        Try
            ftbi.Start_LockedUpdateTimer()

            Dim lockItemIdentifier As String = GlobalFunctions.UserInfo.id & "," & GlobalFunctions.PID & "," & ftbi.ParentBuilding.BuildingId & "," & ftbi.MapID

            If Not String.IsNullOrEmpty(My.Settings.LockedFloors) Then
                Dim isLocked As Boolean = False
                'split
                For Each lockedItemIdentifierInSettings In My.Settings.LockedFloors.Split(";")
                    If lockedItemIdentifierInSettings = lockItemIdentifier Then
                        'already exists, once locked now
                        isLocked = True
                        Exit For
                    End If
                Next
                'Not found so Add like normally, we have to add ourself to the list
                If isLocked = False Then
                    My.Settings.LockedFloors += ";" & lockItemIdentifier
                    My.Settings.Save()
                End If
            Else
                'simple case, not initialized yet
                My.Settings.LockedFloors = lockItemIdentifier
                My.Settings.Save()
            End If

            ' update lock status
            Try
                ' For floors the service receives the parent building id as the second argument
                ' and MapID as the third, unlike building locks, which pass Nothing second and the
                ' building id third.
                Dim t = HomeWindow2.Instance.AltMsgService.InsertLockedItem(GlobalFunctions.PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, LockedItemType.Floor, True, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
                Dim lockstatus As New RENTETORWebService.LockStatus
                lockstatus.IsLocked = True
                lockstatus.LockedById = GlobalFunctions.UserInfo.id
                lockstatus.LockedByName = GlobalFunctions.UserInfo.firstname
                lockstatus.LockedAsOf = Now
                lockstatus.LastUpdated = HomeWindow2.Instance.AltMsgService.GetItemLastSavedDate(GlobalFunctions.PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, LockedItemType.Floor)
                ftbi.RefreshLockedStatus(lockstatus)
            Catch ex As Exception
                Return False
            End Try

            ' True means the settings entry was saved and both service calls completed without
            ' throwing.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Class
