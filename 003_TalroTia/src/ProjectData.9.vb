' Loads floors that another user saved or added by fetching each floor's XML from the web service
' and rebuilding its map, nodes and edges on a FloorToolBoxItem. It also sends item-id,
' floor-number, frozen-id and delete requests to the service without waiting for them. While a
' floor is parsed, DoMonitorBuildingFloorChanges is held false and then set back to true. The file
' also defines small payload classes that write their public fields into a flat JSON object by
' reflection. IdInfo and FloorNumberInfo hold the used and frozen flags that the delete and reload
' paths update.
Imports System.Collections.ObjectModel, System.Text, System.Xml, System.ServiceModel
Imports System.ComponentModel
Imports TalroTia.RENTETORWebService
Imports UIControls
Imports Newtonsoft.Json
Imports System.IO
Imports System.IO.Compression

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Parameterless handler signatures, so listeners receive no event data.
    ''' </summary>
    Public Delegate Sub MergedFloorsProjectLoadedEventHandler()
    Public Delegate Sub ProjectLoadedEventHandler()
    Public Delegate Sub UiUpdateRequestedEventHandler()

#Region "Constructors"


#End Region 'Constructors


#Region "Web Service Events"


    ''' <summary>
    ''' Reloads a floor that someone else saved and tells the user who saved it. It rebuilds the
    ''' floor's graph from the returned XML, marks the floor's number as used and reselects the
    ''' floor if it had been force-closed while nothing is shown. With FloorName "2" and
    ''' BuildingName "North", the message text is "floor '2' from building 'North'".
    ''' </summary>
    Public Sub LoadUpdatedFloor(ByVal ftbi As FloorToolBoxItem)
        Dim floorDisplayName, buildingDisplayName As String

        floorDisplayName = ftbi.FloorName
        ' The match ignores case because of ToLower. "Ground Floor" already contains "floor", so
        ' it is only quoted, giving "'Ground Floor'".
        If Not floorDisplayName.ToLower.Contains("floor") Then
            floorDisplayName = "floor '" & floorDisplayName & "'"
        Else
            floorDisplayName = "'" & floorDisplayName & "'"
        End If
        buildingDisplayName = ftbi.ParentBuilding.BuildingName
        If Not buildingDisplayName.ToLower.Contains("building") Then
            buildingDisplayName = "building '" & buildingDisplayName & "'"
        Else
            buildingDisplayName = "'" & buildingDisplayName & "'"
        End If
        floorDisplayName += " from " & buildingDisplayName

        HomeWindow2.Instance.InfoBarControl1.ShowInfo(ftbi.LockStatus.LockedByName & " has saved changes to " & floorDisplayName & ".")

        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(floorDisplayName & " is reloading.")

        ' fetched tracks only thrown exceptions. An empty reply without an error still counts as
        ' fetched, so the floor is marked saved without being rebuilt.
        Dim updatedFloor As String = ""
        Dim fetched As Boolean = True
        Try
            ' A service error is reported and leaves the string empty. Parsing is then skipped,
            ' the floor is not marked saved, and the indicator is hidden below.
            updatedFloor = _RENTETORWebService.GetFloor(PID, ftbi.MapID)
        Catch ex As Exception
            fetched = False
            HomeWindow2.Instance.InfoBarControl1.ShowError(floorDisplayName & " could not be reloaded: " & ex.Message)
        End Try

        If Not String.IsNullOrEmpty(updatedFloor) Then
            ' Stays false for the whole rebuild and is set back to true only after every child
            ' element has been processed.
            DoMonitorBuildingFloorChanges = False

            ' Gives the floor a fresh graph panel before any node or edge is added, and IsNewFloor
            ' is then cleared on that new panel.
            ftbi.ApplyNewGraphPanel()
            ftbi.MyGraphPanel.IsNewFloor = False

            Dim xml = updatedFloor
            Dim doc = New XmlDocument()
            ' With no resolver, DTDs and external entities named in the service's XML are not
            ' fetched.
            doc.XmlResolver = Nothing

            doc.LoadXml(xml)

            ' Takes the first floor element anywhere in the document. If there is none, floorNode
            ' is Nothing and reading ChildNodes throws.
            Dim floorNode As XmlNode = doc.SelectSingleNode("//floor")

            Dim childNode As XmlNode
            ' Children are handled in document order by element name. Elements other than map,
            ' nodes and edges are ignored.
            For Each childNode In floorNode.ChildNodes
                If childNode.Name = "map" Then

                    '<map path="CampusMaps/CampusMap_1369337162080.jpg" />
                    DownloadMap(ftbi, childNode.Attributes("path").Value)

                ElseIf childNode.Name = "nodes" Then

                    Dim index As Integer
                    For index = 0 To childNode.ChildNodes.Count - 1
                        ' Called before every single node and edge, so a large floor calls it once
                        ' per element.
                        GlobalFunctions.DoEvents()

                        AddNode(ftbi, childNode.ChildNodes(index))
                    Next

                ElseIf childNode.Name = "edges" Then

                    Dim index As Integer
                    For index = 0 To childNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()

                        AddArc(ftbi, childNode.ChildNodes(index))
                    Next
                End If
            Next

            DoMonitorBuildingFloorChanges = True
        End If

        ' Records the current number as the last good one, whether or not the fetch succeeded.
        ftbi.LastGoodFloorNum = ftbi.FloorNumber
        ' The floor number must appear in the parent's AllowedFloorNumbers. With no match
        ' ElementAtOrDefault returns Nothing and reading used throws. This step also runs when the
        ' fetch returned nothing, since the floor keeps its number either way.
        If Enumerable.ElementAtOrDefault(ftbi.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = ftbi.FloorNumber), 0).used = False Then
            Enumerable.ElementAtOrDefault(ftbi.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = ftbi.FloorNumber), 0).used = True
        End If

        ' Only an exception from GetFloor keeps the floor unsaved.
        If fetched Then ftbi.IsFloorSaved = True

        Console.WriteLine("LoadUpdatedFloor() Finished!")

        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()

        ' The floor is reselected only when it was the one force-closed and the graph grid holds
        ' no children. In every case where it was the force-closed floor, the marker is cleared.
        If Not IsNothing(ForceClosedFloor) AndAlso ForceClosedFloor Is ftbi AndAlso HomeWindow2.Instance.GraphGrid.Children.Count = 0 Then
            ForceClosedFloor = Nothing
            ftbi.IsSelected = True
        ElseIf ForceClosedFloor Is ftbi Then
            ForceClosedFloor = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Loads a floor that another user added. Unlike LoadUpdatedFloor, it reads DataBaseId, name
    ''' and floorNum from the floor element and does not replace the graph panel. If parsing fails,
    ''' monitoring is switched back on and the busy indicator is hidden before the exception is
    ''' rethrown.
    ''' </summary>
    Public Sub LoadAddedFloor(ByVal ftbi As FloorToolBoxItem, ByVal AddedByUserName As String)
        Dim buildingDisplayName As String

        buildingDisplayName = ftbi.ParentBuilding.BuildingName
        If Not buildingDisplayName.ToLower.Contains("building") Then
            buildingDisplayName = "building '" & buildingDisplayName & "'"
        Else
            buildingDisplayName = "'" & buildingDisplayName & "'"
        End If

        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new floor to " & buildingDisplayName & ".")

        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(buildingDisplayName & "'s new floor is loading.")

        Dim addedCampus As String = ""
        Try
            addedCampus = _RENTETORWebService.GetFloor(PID, ftbi.MapID)
        Catch ex As Exception
            HomeWindow2.Instance.InfoBarControl1.ShowError(buildingDisplayName & "'s new floor could not be loaded: " & ex.Message)
        End Try

        If Not String.IsNullOrEmpty(addedCampus) Then
            DoMonitorBuildingFloorChanges = False
            Try

            ftbi.MyGraphPanel.IsNewFloor = False
            Dim xml = addedCampus
            Dim doc = New XmlDocument()
            doc.XmlResolver = Nothing

            doc.LoadXml(xml)

            Dim floorNode As XmlNode = doc.SelectSingleNode("//floor")

            ' DataBaseId is optional. name and floorNum are required: a missing one throws, which
            ' goes to the Catch below. A floorNum of "3" becomes 3.
            If Not (IsNothing(floorNode.Attributes("DataBaseId"))) Then ftbi.DataBaseId = CInt(floorNode.Attributes("DataBaseId").Value)

            ftbi.FloorName = floorNode.Attributes("name").Value
            ftbi.FloorNumber = CInt(floorNode.Attributes("floorNum").Value)

            Dim childNode As XmlNode
            For Each childNode In floorNode.ChildNodes
                If childNode.Name = "map" Then

                    '<map path="CampusMaps/CampusMap_1369337162080.jpg" />
                    DownloadMap(ftbi, childNode.Attributes("path").Value)

                ElseIf childNode.Name = "nodes" Then

                    For index = 0 To childNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()

                        AddNode(ftbi, childNode.ChildNodes(index))

                    Next

                ElseIf childNode.Name = "edges" Then

                    For index = 0 To childNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()

                        AddArc(ftbi, childNode.ChildNodes(index))
                    Next
                End If
            Next

            Catch
                ' Puts the shared flag and the busy indicator back first so the UI is not left
                ' blocked. Throw with no argument then passes the original exception and its stack
                ' to the caller.
                DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try

            DoMonitorBuildingFloorChanges = True

        End If

        ' Set even when the fetch failed and nothing was loaded; the failure was reported above.
        ftbi.IsFloorSaved = True

        Console.WriteLine("LoadAddedCampus() Finished!")

        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
    End Sub

    ''' <summary>
    ''' The local LockedItemType is cast to the service's enum, so the two enums must share
    ''' underlying values. The call returns before the service has answered.
    ''' </summary>
    Public Sub PushItemIdUsed(ByVal ItemType As LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
        _RENTETORWebService.PushItemIdUsedAsync(PID, CType(ItemType, TalroTia.RENTETORWebService.LockedItemType), ParentID, ItemID, IsFrozen)
    End Sub

    ''' <summary>
    ''' Starts the request and returns without waiting for it to finish.
    ''' </summary>
    Public Sub PushFloorNumberUsed(ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
        _RENTETORWebService.PushFloorNumberUsedAsync(PID, ParentID, FloorNumber, IsFrozen)
    End Sub

    ''' <summary>
    ''' Identifies the requesting user by UserInfo.id; the reply comes back through the service's
    ''' async completion.
    ''' </summary>
    Public Sub RequestFrozenIds(ByVal ItemType As LockedItemType)
        Dim uid As Integer = UserInfo.id
        _RENTETORWebService.RequestFrozenIdListAsync(uid, PID, CType(ItemType, TalroTia.RENTETORWebService.LockedItemType))
    End Sub

    ''' <summary>
    ''' Sends one delete request per floor in the building's panel, then deletes the building
    ''' itself, then clears used and frozen on its entry in AllowedBuildingIds. If no entry has that
    ''' id, ElementAtOrDefault yields Nothing and setting frozen throws.
    ''' </summary>
    Public Sub DeleteBuilding(ByVal btbi As BuildingToolBoxItem)
        Dim obj As Object

        For Each obj In btbi.FloorsStackPanel.Children
            ' Children that are not floor items are skipped.
            If TypeOf (obj) Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = CType(obj, FloorToolBoxItem)
                DeleteFloor(ftbi)
            End If
        Next
        _RENTETORWebService.DeleteBuildingAsync(UserInfo.id, PID, CType(btbi.BuildingId, Integer))

        ' The lookup runs twice, once per flag, and each time it updates the first matching
        ' IdInfo.
        Enumerable.ElementAtOrDefault(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId), 0).frozen = False
        Enumerable.ElementAtOrDefault(HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId), 0).used = False
    End Sub

    Public Sub DeleteFloor(ByVal ftbi As FloorToolBoxItem)
        _RENTETORWebService.DeleteFloorAsync(UserInfo.id, PID, CType(ftbi.ParentBuilding.BuildingId, Integer), ftbi.MapID)
    End Sub

    ''' <summary>
    ''' Sends the delete request with the current user id and project id only.
    ''' </summary>
    Public Sub DeleteCampusMap()
        _RENTETORWebService.DeleteCampusMapAsync(UserInfo.id, PID)
    End Sub

#End Region

#Region "Event Handlers"


#End Region 'Event Handlers


End Class


#Region "Classes"

''' <summary>
''' Lock state of one item, written out by ToJson. The eight-argument constructor leaves
''' ParentItemID at 0.
''' </summary>
Public Class PushLockStatus
    Public PID As Integer
    Public ParentItemID As Integer
    Public ItemID As Integer
    Public LockType As LockedItemType
    Public IsLocked As Boolean = False
    Public LockedById As Integer = 0
    Public LockedByName As String = ""
    Public LockedAsOf As DateTime
    Public LasUpdated As DateTime

    Public Sub New()

    End Sub

    Public Sub New(ByVal _PID As Integer,
                   ByVal _ItemID As Integer,
                   ByVal _LockedItemType As LockedItemType,
                   ByVal _isLocked As Boolean,
                   ByVal _LockedById As Integer,
                   ByVal _LockedAsOf As Date,
                   ByVal _LockedByName As String,
                   ByVal _LasUpdated As Date)
        PID = _PID
        ItemID = _ItemID
        LockType = _LockedItemType
        IsLocked = _isLocked
        LockedById = _LockedById
        LockedByName = _LockedByName
        LockedAsOf = _LockedAsOf
        LasUpdated = _LasUpdated
    End Sub

    Public Sub New(ByVal _PID As Integer,
                   ByVal _ParentItemID As Integer,
                   ByVal _ItemID As Integer,
                   ByVal _LockedItemType As LockedItemType,
                   ByVal _isLocked As Boolean,
                   ByVal _LockedById As Integer,
                   ByVal _LockedAsOf As Date,
                   ByVal _LockedByName As String,
                   ByVal _LasUpdated As Date)
        PID = _PID
        ParentItemID = _ParentItemID
        ItemID = _ItemID
        LockType = _LockedItemType
        IsLocked = _isLocked
        LockedById = _LockedById
        LockedByName = _LockedByName
        LockedAsOf = _LockedAsOf
        LasUpdated = _LasUpdated
    End Sub

    ''' <summary>
    ''' Builds a JSON object from the public instance fields that reflection returns, and reflection
    ''' does not promise any order. Each value is written as a string, so the output looks like
    ''' {"PID":"5","ParentItemID":"0",...}.
    ''' </summary>
    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            ' Every field is written as a JSON string through an implicit conversion, so True
            ' becomes "True" and numbers are quoted. A field holding Nothing makes temp Nothing and
            ' Replace throws.
            Dim temp As String = fi.GetValue(Me)
            ' Double quotes inside a value become single quotes, so a name written as Bob "B" is
            ' output as Bob 'B'.
            temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            ' Adds a comma after every field except the last. With three fields, commas follow
            ' index 0 and index 1.
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function

End Class

''' <summary>
''' Same serialization rules as PushLockStatus, except that a field holding Nothing, such as
''' ItemName, which has no default, is written as an empty string.
''' </summary>
Public Class AddedItem
    Public PID As Integer
    Public ParentID As Integer
    Public ItemID As Integer
    Public ItemType As LockedItemType
    Public ItemName As String
    Public UserId As Integer = 0
    Public UserName As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal _PID As Integer,
               ByVal _ParentID As Integer,
               ByVal _ItemID As Integer,
               ByVal _ItemType As LockedItemType,
               ByVal _ItemName As String,
               ByVal _UserID As Integer,
               ByVal _UserName As String)
        PID = _PID
        ParentID = _ParentID
        ItemID = _ItemID
        ItemType = _ItemType
        ItemName = _ItemName
        UserId = _UserID
        UserName = _UserName
    End Sub

    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            Dim temp As String = fi.GetValue(Me)
            If Not IsNothing(temp) Then temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function

End Class

''' <summary>
''' Same fields and constructor as AddedItem, and the same Nothing handling for ItemName in ToJson.
''' </summary>
Public Class DeletedItem
    Public PID As Integer
    Public ParentID As Integer
    Public ItemID As Integer
    Public ItemType As LockedItemType
    Public ItemName As String
    Public UserId As Integer = 0
    Public UserName As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal _PID As Integer,
                   ByVal _ParentID As Integer,
                   ByVal _ItemID As Integer,
                   ByVal _ItemType As LockedItemType,
                   ByVal _ItemName As String,
                   ByVal _UserID As Integer,
                   ByVal _UserName As String)
        PID = _PID
        ParentID = _ParentID
        ItemID = _ItemID
        ItemType = _ItemType
        ItemName = _ItemName
        UserId = _UserID
        UserName = _UserName
    End Sub

    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            Dim temp As String = fi.GetValue(Me)
            If Not IsNothing(temp) Then temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function
End Class

''' <summary>
''' An id in use under a parent item, with its frozen flag. ToJson writes IsFrozen as "True" or
''' "False", and every field is quoted.
''' </summary>
Public Class UsedId
    Public PID As Integer
    Public ItemType As LockedItemType
    Public ParentID As Integer
    Public ItemID As Integer
    Public IsFrozen As Boolean

    Public Sub New()

    End Sub

    Public Sub New(ByVal _PID As Integer,
                   ByVal _ItemType As LockedItemType,
                   ByVal _ParentID As Integer,
                   ByVal _ItemID As Integer,
                   ByVal _IsFrozen As Boolean)
        PID = _PID
        ItemType = _ItemType
        ParentID = _ParentID
        ItemID = _ItemID
        IsFrozen = _IsFrozen
    End Sub

    ''' <summary>
    ''' Same output as PushLockStatus.ToJson. Every field here is a value type, so GetValue never
    ''' returns Nothing.
    ''' </summary>
    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            Dim temp As String = fi.GetValue(Me)
            temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function
End Class

''' <summary>
''' Fields match the arguments of PushFloorNumberUsed: project, parent building, floor number and
''' frozen flag.
''' </summary>
Public Class UsedFloorNumber
    Public PID As Integer
    Public ParentID As Integer
    Public FloorNumber As Integer
    Public IsFrozen As Boolean

    Public Sub New()

    End Sub

    Public Sub New(ByVal _PID As Integer,
                   ByVal _ParentID As Integer,
                   ByVal _FloorNumber As Integer,
                   ByVal _IsFrozen As Boolean)
        PID = _PID
        ParentID = _ParentID
        FloorNumber = _FloorNumber
        IsFrozen = _IsFrozen
    End Sub

    ''' <summary>
    ''' Same reflection-based output as the other payloads, with the integer values quoted.
    ''' </summary>
    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            Dim temp As String = fi.GetValue(Me)
            temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function
End Class

''' <summary>
''' Fields match the arguments that RequestFrozenIds passes: the user id, the project id and the
''' item type.
''' </summary>
Public Class FrozenIdListRequest
    Public UID As Integer
    Public PID As Integer
    Public ItemType As LockedItemType

    Public Sub New()

    End Sub

    Public Sub New(ByVal _UID As Integer,
                   ByVal _PID As Integer,
                   ByVal _ItemType As LockedItemType)
        UID = _UID
        PID = _PID
        ItemType = _ItemType
    End Sub

    ''' <summary>
    ''' Writes the three fields as quoted strings in the order reflection returns them.
    ''' </summary>
    Public Function ToJson() As String
        Dim json As String = "{"
        Dim fis() = Me.GetType.GetFields()
        Dim numFis As Integer = fis.Length

        For index = 0 To fis.Length - 1
            Dim fi = fis(index)
            Dim temp As String = fi.GetValue(Me)
            temp = temp.Replace("""", "'")
            json += """" & fi.Name & """" & ":" & """" & temp & """"
            If numFis > 1 AndAlso index < fis.Length - 1 Then
                json += ","
            End If
        Next

        Return json & "}"
    End Function
End Class

''' <summary>
''' One entry of a building's AllowedBuildingIds list. DeleteBuilding sets both flags back to False.
''' Both flags start False, and the parameterless constructor leaves id at 0.
''' </summary>
Public Class IdInfo
    Public id As Integer
    Public used As Boolean
    Public frozen As Boolean

    Public Sub New()

    End Sub

    Public Sub New(ByVal _id As Integer)
        id = _id
    End Sub
End Class

''' <summary>
''' One entry of a building's AllowedFloorNumbers list. LoadUpdatedFloor looks an entry up by number
''' and sets used to True.
''' </summary>
Public Class FloorNumberInfo
    Public number As Integer
    Public used As Boolean
    Public frozen As Boolean

    Public Sub New()

    End Sub

    Public Sub New(ByVal _number As Integer)
        number = _number
    End Sub

    ''' <summary>
    ''' Returns just the number, so an entry for floor 3 shows as "3".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return number.ToString
    End Function
End Class

#End Region 'Classes
