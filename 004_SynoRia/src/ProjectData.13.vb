' Reloads campus maps and floors that another client added or saved, and reports item-id,
' floor-number and deletion changes to the web service and to AltMsgService. Each load method
' shows a busy indicator and fetches layout XML by GlobalFunctions.PID. It then downloads the map
' and adds every node and edge to the toolbox item's graph panel, and hides the indicator at the
' end. GlobalFunctions.DoMonitorBuildingFloorChanges is switched off while XML is parsed and
' switched back on afterwards. The three small classes at the end hold lock, added-item and
' deleted-item data and turn their public fields into a flat JSON object through reflection.
Imports SynoRia.UIControls
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Linq
Imports System.Windows
Imports Odyssey
Imports System.IO
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.ServiceModel
Imports SynoRia.UserControls
Imports SynoRia.WpfExtensions
Imports Xceed.Wpf.Toolkit

Partial Public Class ProjectData
    Implements INotifyPropertyChanged

    Public Delegate Sub MergedFloorsProjectLoadedEventHandler()
    Public Delegate Sub ProjectLoadedEventHandler()
    Public Delegate Sub UiUpdateRequestedEventHandler()

#Region "Server Methods"

    ''' <summary>
    ''' Entire Campus Layout was added by another client
    ''' </summary>
    Public Sub LoadAddedCampus(ByVal cmtbi As CampusMapToolBoxItem, ByVal AddedByUserName As String)
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new 'Campus Map'.")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator("'Campus Map' is loading.")
        Dim addedCampusLayout As String = ""
        Try
            ' A failed call is reported and leaves the layout empty, so parsing is skipped. The
            ' campus is still marked saved and the busy indicator is still hidden below.
            addedCampusLayout = _RENTETORWebService.GetCampus(GlobalFunctions.PID)
        Catch ex As Exception
            HomeWindow2.Instance.InfoBarControl1.ShowError("The new 'Campus Map' could not be loaded: " & ex.Message)
        End Try
        ' An empty layout, from a failed call or an empty reply, skips parsing; the campus is
        ' still marked saved at the end.
        If Not String.IsNullOrEmpty(addedCampusLayout) Then
            GlobalFunctions.DoMonitorBuildingFloorChanges = False
            ' The Catch turns monitoring back on and hides the indicator before rethrowing, so a
            ' bad layout does not leave either state stuck.
            Try
            cmtbi.MyGraphPanel.IsNewFloor = False
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(addedCampusLayout)
            ' The XPath "//Campus" matches anywhere in the document and is case-sensitive. A
            ' layout with no Campus element gives Nothing here, and the attribute read below then
            ' throws into the Catch.
            Dim campusNode As XmlNode = xmlDoc.SelectSingleNode("//Campus")
            ' DataBaseId is optional. When it is missing, cmtbi keeps its current value, and a
            ' non-numeric value makes CInt throw.
            If Not IsNothing(campusNode.Attributes("DataBaseId")) Then
                cmtbi.DataBaseId = CInt(campusNode.Attributes("DataBaseId").Value)
            End If
            ' Child elements are handled in document order. Only "map", "nodes" and "edges" are
            ' used and any other name is ignored. Each node or edge element is passed unchanged to
            ' AddNode or AddArc.
            For Each campusMainNode As XmlNode In campusNode.ChildNodes
                If campusMainNode.Name = "map" Then
                    DownloadMap(cmtbi, campusMainNode.Attributes("path").Value)
                ElseIf campusMainNode.Name = "nodes" Then
                    For l As Integer = 0 To campusMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddNode(cmtbi, campusMainNode.ChildNodes.Item(l))
                    Next
                ElseIf campusMainNode.Name = "edges" Then
                    For l As Integer = 0 To campusMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddArc(cmtbi, campusMainNode.ChildNodes.Item(l))
                    Next
                End If
            Next
            Catch
                GlobalFunctions.DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try
            GlobalFunctions.DoMonitorBuildingFloorChanges = True
        End If
        cmtbi.IsCampusSaved = True
        Console.WriteLine("LoadAddedCampus() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
    End Sub

    Public Sub LoadUpdatedFloor(ByVal ftbi As FloorToolBoxItem)
        Dim floorName As String = ftbi.FloorName
        ' The check ignores case and only adds a prefix when the word is missing. For example, "2"
        ' becomes "floor '2'" while "Floor 3" becomes "'Floor 3'"; the building name is handled
        ' the same way.
        If Not floorName.ToLower.Contains("floor") Then
            floorName = "floor '" & floorName & "'"
        Else
            floorName = "'" & floorName & "'"
        End If
        Dim buildingname As String = ftbi.ParentBuilding.BuildingName
        If Not buildingname.ToLower.Contains("building") Then
            buildingname = "building '" & buildingname & "'"
        Else
            buildingname = "'" & buildingname & "'"
        End If
        ' Gives text such as "floor '2' from building 'North'", used in both the info bar and the
        ' busy indicator.
        floorName = floorName & " from " & buildingname
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(ftbi.LockStatus.LockedByName & " has saved changes to " & floorName & ".")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(floorName & " is reloading.")
        Dim addedFloorLayout As String = ""
        ' Records whether GetFloor threw, so a failed reload does not mark the floor saved at the
        ' end of the method.
        Dim fetched As Boolean = True
        Try
            addedFloorLayout = _RENTETORWebService.GetFloor(GlobalFunctions.PID, ftbi.MapID)
        Catch ex As Exception
            fetched = False
            HomeWindow2.Instance.InfoBarControl1.ShowError(floorName & " could not be reloaded: " & ex.Message)
        End Try
        If Not String.IsNullOrEmpty(addedFloorLayout) Then
            GlobalFunctions.DoMonitorBuildingFloorChanges = False
            ' ApplyNewGraphPanel runs before IsNewFloor is set and before any node is added, so
            ' everything below goes to MyGraphPanel as it stands after that call.
            ftbi.ApplyNewGraphPanel()
            ftbi.MyGraphPanel.IsNewFloor = False
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(addedFloorLayout)
            ' Unlike LoadAddedFloor, this reads no name, number or DataBaseId from the floor
            ' element; only the map, nodes and edges are loaded again.
            Dim floorNode As XmlNode = xmlDoc.SelectSingleNode("//floor")
            For Each floorMainNode As XmlNode In floorNode.ChildNodes
                If floorMainNode.Name = "map" Then
                    DownloadMap(ftbi, floorMainNode.Attributes("path").Value)
                ElseIf floorMainNode.Name = "nodes" Then
                    For l As Integer = 0 To floorMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddNode(ftbi, floorMainNode.ChildNodes.Item(l))
                    Next
                ElseIf floorMainNode.Name = "edges" Then
                    For l As Integer = 0 To floorMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddArc(ftbi, floorMainNode.ChildNodes.Item(l))
                    Next
                End If
            Next
            GlobalFunctions.DoMonitorBuildingFloorChanges = True
        End If
        ' These lines run even when the fetch failed or returned nothing, since the floor keeps
        ' its number either way.
        ftbi.LastGoodFloorNum = ftbi.FloorNumber
        ' Marks the floor's number as used in its building's AllowedFloorNumbers. An entry with
        ' that number must exist, because ElementAtOrDefault returns Nothing when none matches.
        If Not ftbi.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = ftbi.FloorNumber).ElementAtOrDefault(0).used Then
            ftbi.ParentBuilding.AllowedFloorNumbers.Where(Function(fni) fni.number = ftbi.FloorNumber).ElementAtOrDefault(0).used = True
        End If
        ' A reply that was fetched but empty still counts as saved; only an exception from
        ' GetFloor prevents this.
        If fetched Then ftbi.IsFloorSaved = True
        Console.WriteLine("LoadUpdatedFloor() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
        ' When this floor is the one recorded in ForceClosedFloor, the record is cleared. The
        ' floor is selected again only if GraphGrid shows nothing at that moment.
        If Not IsNothing(GlobalFunctions.ForceClosedFloor) AndAlso GlobalFunctions.ForceClosedFloor Is ftbi Then
            If HomeWindow2.Instance.GraphGrid.Children.Count = 0 Then
                GlobalFunctions.ForceClosedFloor = Nothing
                ftbi.IsSelected = True
            Else
                GlobalFunctions.ForceClosedFloor = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads a floor that another client added. Unlike a reload, it takes the floor's name, number
    ''' and optional DataBaseId from the XML attributes before adding the map, nodes and edges.
    ''' </summary>
    Public Sub LoadAddedFloor(ByVal ftbi As FloorToolBoxItem, ByVal AddedByUserName As String)
        Dim buildingname As String = ftbi.ParentBuilding.BuildingName
        If Not buildingname.ToLower.Contains("building") Then
            buildingname = "building '" & buildingname & "'"
        Else
            buildingname = "'" & buildingname & "'"
        End If
        HomeWindow2.Instance.InfoBarControl1.ShowInfo(AddedByUserName & " has added a new floor to " & buildingname & ".")
        HomeWindow2.Instance.ShowLoadingBuildingBusyIndicator(buildingname & "'s new floor is loading.")
        Dim addedFloorLayout As String = ""
        Try
            addedFloorLayout = _RENTETORWebService.GetFloor(GlobalFunctions.PID, ftbi.MapID)
        Catch ex As Exception
            HomeWindow2.Instance.InfoBarControl1.ShowError(buildingname & "'s new floor could not be loaded: " & ex.Message)
        End Try
        ' As with the campus, an empty or failed fetch skips parsing, but IsFloorSaved is still
        ' set below.
        If Not String.IsNullOrEmpty(addedFloorLayout) Then
            GlobalFunctions.DoMonitorBuildingFloorChanges = False
            Try
            ftbi.MyGraphPanel.IsNewFloor = False
            Dim xmlDoc As New XmlDocument
            xmlDoc.LoadXml(addedFloorLayout)
            Dim floorNode As XmlNode = xmlDoc.SelectSingleNode("//floor")
            If Not IsNothing(floorNode.Attributes("DataBaseId")) Then
                ftbi.DataBaseId = CInt(floorNode.Attributes("DataBaseId").Value)
            End If
            ' The "name" and "floorNum" attributes must be present; a missing one throws into the
            ' Catch, and a non-numeric floorNum makes CInt throw.
            ftbi.FloorName = floorNode.Attributes("name").Value
            ftbi.FloorNumber = CInt(floorNode.Attributes("floorNum").Value)
            For Each floorMainNode As XmlNode In floorNode.ChildNodes
                If floorMainNode.Name = "map" Then
                    DownloadMap(ftbi, floorMainNode.Attributes("path").Value)
                ElseIf floorMainNode.Name = "nodes" Then
                    For l As Integer = 0 To floorMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddNode(ftbi, floorMainNode.ChildNodes.Item(l))
                    Next
                ElseIf floorMainNode.Name = "edges" Then
                    For l As Integer = 0 To floorMainNode.ChildNodes.Count - 1
                        GlobalFunctions.DoEvents()
                        AddArc(ftbi, floorMainNode.ChildNodes.Item(l))
                    Next
                End If
            Next
            Catch
                GlobalFunctions.DoMonitorBuildingFloorChanges = True
                HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
                Throw
            End Try
            GlobalFunctions.DoMonitorBuildingFloorChanges = True
        End If
        ftbi.IsFloorSaved = True
        Console.WriteLine("LoadAddedCampus() Finished!")
        HomeWindow2.Instance.HideLoadingBuildingBusyIndicator()
    End Sub

    ''' <summary>
    ''' Starts the web-service update first without waiting, then records the id on AltMsgService:
    ''' updated when frozen, deleted when not. AltMsgService errors are swallowed, so they never
    ''' undo or block the web-service call.
    ''' </summary>
    Public Sub PushItemIdUsed(ByVal ItemType As LockedItemType, ByVal ParentID As Integer, ByVal ItemID As Integer, ByVal IsFrozen As Boolean)
        _RENTETORWebService.PushItemIdUsedAsync(GlobalFunctions.PID, ItemType, ParentID, ItemID, IsFrozen)
        Try
            If IsFrozen Then
                HomeWindow2.Instance.AltMsgService.UpdateFrozenId(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, ParentID, ItemID, ItemType)
            Else
                HomeWindow2.Instance.AltMsgService.DeleteFrozenId(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, ParentID, ItemID, ItemType)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reports a floor number to both services, then updates the local building entry if a
    ''' BuildingToolBoxItem with BuildingId equal to ParentID is on screen.
    ''' </summary>
    Public Sub PushFloorNumberUsed(ByVal ParentID As Integer, ByVal FloorNumber As Integer, ByVal IsFrozen As Boolean)
        _RENTETORWebService.PushFloorNumberUsedAsync(GlobalFunctions.PID, ParentID, FloorNumber, IsFrozen)
        Try
            HomeWindow2.Instance.AltMsgService.InsertUsedFloorNumber(GlobalFunctions.PID, ParentID, FloorNumber, GlobalFunctions.UserInfo.id, IsFrozen)
        Catch ex As Exception

        End Try
        ' Only direct BuildingToolBoxItem children of BuildingsStackPanel are searched; when none
        ' matches, btbi is Nothing and the local list stays as it is.
        Dim btbi = HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.BuildingsStackPanel.Children.OfType(Of BuildingToolBoxItem).Where(Function(_btbi As BuildingToolBoxItem) _btbi.BuildingId = ParentID).FirstOrDefault
        If Not IsNothing(btbi) Then
            ' Both frozen and used take the IsFrozen value. So IsFrozen = True marks the number
            ' frozen and used, and False clears both.
            btbi.AllowedFloorNumbers.Where(Function(fni) fni.number = FloorNumber).ElementAtOrDefault(0).frozen = IsFrozen
            btbi.AllowedFloorNumbers.Where(Function(fni) fni.number = FloorNumber).ElementAtOrDefault(0).used = IsFrozen
        End If
    End Sub
    ''' <summary>
    ''' The frozen-id request is started asynchronously and GetFrozenIds is called right away,
    ''' without waiting for that request to finish.
    ''' </summary>
    Public Sub RequestFrozenIds(ByVal ItemType As LockedItemType)
        _RENTETORWebService.RequestFrozenIdListAsync(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, ItemType)
        HomeWindow2.Instance.GetFrozenIds()
    End Sub

    ''' <summary>
    ''' Every floor of the building is deleted first, each with its own web call and deleted-item
    ''' record, and only then the building. Children that are not FloorToolBoxItem are skipped.
    ''' </summary>
    Public Sub DeleteBuilding(ByVal btbi As BuildingToolBoxItem)
        For Each child In btbi.FloorsStackPanel.Children
            If TypeOf child Is FloorToolBoxItem Then
                Dim ftbi As FloorToolBoxItem = child
                DeleteFloor(ftbi)
            End If
        Next
        _RENTETORWebService.DeleteBuildingAsync(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, CInt(btbi.BuildingId))
        Try
            ' Buildings are recorded with Nothing as parent and 1 as the type argument; floors
            ' pass their building id and 2, and the campus map passes -1 and 0.
            HomeWindow2.Instance.AltMsgService.InsertDeletedItem(GlobalFunctions.PID, Nothing, btbi.BuildingId, 1, btbi.BuildingName, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
        Catch ex As Exception
        End Try
        ' Marks the building id as neither frozen nor used in AllowedBuildingIds. An entry with
        ' that id must exist, or ElementAtOrDefault yields Nothing and the assignment throws.
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAtOrDefault(0).frozen = False
        HomeWindow2.Instance.XPanderPanel1.Campus_ToolBox1.BuildingsAndFloors_ToolBox1.AllowedBuildingIds.Where(Function(ii) ii.id = btbi.BuildingId).ElementAtOrDefault(0).used = False
    End Sub
    Public Sub DeleteFloor(ByVal ftbi As FloorToolBoxItem)
        _RENTETORWebService.DeleteFloorAsync(GlobalFunctions.UserInfo.id, GlobalFunctions.PID, CInt(ftbi.ParentBuilding.BuildingId), ftbi.MapID)
        Try
            HomeWindow2.Instance.AltMsgService.InsertDeletedItem(GlobalFunctions.PID, ftbi.ParentBuilding.BuildingId, ftbi.MapID, 2, ftbi.FloorName, GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The campus map has no id of its own, so the deleted-item record uses -1 as item id and the
    ''' fixed name "Campus Map".
    ''' </summary>
    Public Sub DeleteCampusMap()
        _RENTETORWebService.DeleteCampusMapAsync(GlobalFunctions.UserInfo.id, GlobalFunctions.PID)
        Try
            HomeWindow2.Instance.AltMsgService.InsertDeletedItem(GlobalFunctions.PID, Nothing, -1, 0, "Campus Map", GlobalFunctions.UserInfo.id, GlobalFunctions.UserInfo.firstname)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Holds the lock state of one item in public fields; ToJson writes out every one of them,
''' including ParentItemID and LasUpdated.
''' </summary>
Public Class PushLockStatus

    Public PID As Integer
    Public ParentItemID As Integer
    Public ItemID As Integer
    Public LockType As LockedItemType
    Public IsLocked As Boolean = False
    Public LockedById As Integer = 0
    ''' <summary>
    ''' Starts as "" so that an instance built with the empty constructor can still be passed to
    ''' ToJson.
    ''' </summary>
    Public LockedByName As String = ""
    Public LockedAsOf As DateTime
    Public LasUpdated As DateTime

    Sub New()

    End Sub
    ''' <summary>
    ''' This overload never sets ParentItemID, so it stays 0 and is written as "0" by ToJson.
    ''' </summary>
    Sub New(ByVal _PID As Integer, ByVal _ItemID As Integer, ByVal _LockedItemType As LockedItemType, ByVal _isLocked As Boolean, ByVal _LockedById As Integer, ByVal _LockedAsOf As DateTime, ByVal _LockedByName As String, ByVal _LasUpdated As DateTime)
        PID = _PID
        ItemID = _ItemID
        LockType = _LockedItemType
        IsLocked = _isLocked
        LockedById = _LockedById
        LockedByName = _LockedByName
        LockedAsOf = _LockedAsOf
        LasUpdated = _LasUpdated
    End Sub
    Sub New(ByVal _PID As Integer, ByVal _ParentItemID As Integer, ByVal _ItemID As Integer, ByVal _LockedItemType As LockedItemType, ByVal _isLocked As Boolean, ByVal _LockedById As Integer, ByVal _LockedAsOf As DateTime, ByVal _LockedByName As String, ByVal _LasUpdated As DateTime)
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
    ''' Builds a flat JSON object from the public fields read by reflection. Every value becomes a
    ''' string in quotes, so numbers come out as, for example, "ItemID":"5". A comma is added after
    ''' every field except the last, as in {"A":"1","B":"x"}.
    ''' </summary>
    Public Function ToJson() As String
        Dim rs As String = "{"
        Dim fis As FieldInfo() = Me.GetType().GetFields()
        Dim totalFields As Integer = fis.Length
        For i As Integer = 0 To fis.Length - 1
            Dim fi As FieldInfo = fis(i)
            ' Every field is read through a String variable, so a Nothing value makes Replace
            ' throw. Set all string fields before calling ToJson.
            Dim val As String = fi.GetValue(Me)
            ' Double quotes inside a value are turned into apostrophes so they cannot end the JSON
            ' string early; for example, a name written as 2"A is output as 2'A.
            val = val.Replace(ControlChars.Quote, "'")
            rs = rs & ControlChars.Quote & fi.Name & ControlChars.Quote & ":" & ControlChars.Quote & val & ControlChars.Quote
            If totalFields > 1 AndAlso i < fis.Length - 1 Then
                rs = rs & ","
            End If
        Next
        rs = rs & "}"
        Return rs
    End Function

End Class

Public Class AddedItem

    Public PID As Integer
    Public ParentID As Integer
    Public ItemID As Integer
    Public ItemType As LockedItemType
    Public ItemName As String
    Public UserId As Integer = 0
    Public UserName As String = ""

    Sub New()

    End Sub
    Sub New(ByVal _PID As Integer, ByVal _ParentID As Integer, ByVal _ItemID As Integer, ByVal _ItemType As LockedItemType, ByVal _ItemName As String, ByVal _UserID As Integer, ByVal _UserName As String)
        PID = _PID
        ParentID = _ParentID
        ItemID = _ItemID
        ItemType = _ItemType
        ItemName = _ItemName
        UserId = _UserID
        UserName = _UserName
    End Sub

    ''' <summary>
    ''' Works the same as PushLockStatus.ToJson, except that a Nothing value is allowed. It joins as
    ''' an empty string, so an unset ItemName is written as "ItemName":"".
    ''' </summary>
    Public Function ToJson() As String
        Dim rs As String = "{"
        Dim fis As FieldInfo() = Me.GetType().GetFields()
        Dim totalFields As Integer = fis.Length
        For i As Integer = 0 To fis.Length - 1
            Dim fi As FieldInfo = fis(i)
            Dim val As String = fi.GetValue(Me)
            If Not IsNothing(val) Then val = val.Replace(ControlChars.Quote, "'")
            rs = rs & ControlChars.Quote & fi.Name & ControlChars.Quote & ":" & ControlChars.Quote & val & ControlChars.Quote
            If totalFields > 1 AndAlso i < fis.Length - 1 Then
                rs = rs & ","
            End If
        Next
        rs = rs & "}"
        Return rs
    End Function

End Class

''' <summary>
''' Has the same fields and JSON form as AddedItem but is a separate type, so ToJson writes the same
''' field names for both.
''' </summary>
Public Class DeletedItem

    Public PID As Integer
    Public ParentID As Integer
    Public ItemID As Integer
    Public ItemType As LockedItemType
    Public ItemName As String
    Public UserId As Integer = 0
    Public UserName As String = ""

    Sub New()

    End Sub
    Sub New(ByVal _PID As Integer, ByVal _ParentID As Integer, ByVal _ItemID As Integer, ByVal _ItemType As LockedItemType, ByVal _ItemName As String, ByVal _UserID As Integer, ByVal _UserName As String)
        PID = _PID
        ParentID = _ParentID
        ItemID = _ItemID
        ItemType = _ItemType
        ItemName = _ItemName
        UserId = _UserID
        UserName = _UserName
    End Sub

    Public Function ToJson() As String
        Dim rs As String = "{"
        Dim fis As FieldInfo() = Me.GetType().GetFields()
        Dim totalFields As Integer = fis.Length
        For i As Integer = 0 To fis.Length - 1
            Dim fi As FieldInfo = fis(i)
            Dim val As String = fi.GetValue(Me)
            ' A Nothing ItemName skips the Replace and is written as an empty string, so a
            ' DeletedItem made with the empty constructor can still be serialized.
            If Not IsNothing(val) Then val = val.Replace(ControlChars.Quote, "'")
            rs = rs & ControlChars.Quote & fi.Name & ControlChars.Quote & ":" & ControlChars.Quote & val & ControlChars.Quote
            If totalFields > 1 AndAlso i < fis.Length - 1 Then
                rs = rs & ","
            End If
        Next
        rs = rs & "}"
        Return rs
    End Function

End Class
