' Rebuilds a map graph and its background image from saved project data. AddNode reads one node
' element's attributes and its Department and Group children, registers names that are new to the
' project's shared department and group lists, and places an ellipse control on the campus map's
' node panel. The two AddArc overloads read an arc element and join two ellipse controls that are
' already on a panel, found by exact coordinates, so nodes must be loaded before the arcs that use
' them. Elements flagged as extra are parsed but produce no control. DownloadMap_OLD fetches a map
' image from the web service, copies it to 96 DPI when its size in device-independent units strays
' from its pixel size, saves the raw bytes to the map images folder and shows the image on the
' floor panel.
Imports System.IO
Imports System.Collections.Generic
Imports System.Web.HttpUtility
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Media


Imports Ionic.Zip


Partial Public Class ProjectData
    Implements INotifyPropertyChanged



    ''' <summary>
    ''' A node that lacks an attribute keeps the default set below; for example, it is passable and
    ''' accessible unless told otherwise. Attribute parsing is not inside the Try, so a malformed
    ''' value throws out of this method before any control is created.
    ''' </summary>
    Private Sub AddNode(ByRef cmtbi As CampusMapToolBoxItem, ByVal xNode As XmlNode)
        Dim AddNodeToList As Boolean
        Dim isWayPoint As Boolean
        Dim roomNumber As String
        Dim roomDescription As String
        Dim isElevator As Boolean
        Dim isStaircase As Boolean
        Dim AssocFloorNodeString As String
        Dim isExtraNode As Boolean
        Dim passable As Boolean
        Dim x As Single
        Dim y As Single
        Dim poiCategoryName As String
        Dim isKiosk As Boolean
        Dim isAccessible As Boolean
        Dim isBuildingEntrance As Boolean

        AddNodeToList = False
        x = 0
        y = 0
        isWayPoint = False
        roomNumber = ""
        roomDescription = ""
        isElevator = False
        isStaircase = False
        AssocFloorNodeString = ""
        isExtraNode = False
        passable = True
        poiCategoryName = ""
        isKiosk = False
        isAccessible = True
        isBuildingEntrance = False

        ' Each attribute is tested against every name, so unknown attributes are ignored and a
        ' repeated attribute overwrites the earlier value. Names are case-sensitive except the
        ' kiosk flag.
        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "x" Then
                    ' Commas become dots, so "12,5" and "12.5" are handled alike. Single.Parse
                    ' reads the result with the invariant culture.
                    x = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "y" Then
                    y = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "isWayPoint" Then
                    ' Boolean.Parse accepts "True" or "False" in any casing and throws on anything
                    ' else.
                    isWayPoint = System.Boolean.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "roomNumber" Then
                    roomNumber = .Item(i).Value
                End If
                If .Item(i).Name = "roomDescription" Then
                    roomDescription = .Item(i).Value
                    roomDescription = GlobalFunctions.base64_decode(roomDescription)
                End If
                If .Item(i).Name = "isElevator" Then
                    ' A string is assigned straight to a Boolean here and in the flags below,
                    ' which relies on Visual Basic's implicit conversion: "True"/"False" and
                    ' numeric text such as "0" or "1" convert, and other text throws
                    ' InvalidCastException.
                    isElevator = .Item(i).Value
                End If
                If .Item(i).Name = "isStaircase" Then
                    isStaircase = .Item(i).Value
                End If
                If .Item(i).Name = "AssocFloorNode" Then
                    ' Kept as text and copied to the node model only if it is non-empty.
                    AssocFloorNodeString = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraNode" Then
                    isExtraNode = .Item(i).Value
                End If
                If .Item(i).Name = "Passable" Then
                    passable = .Item(i).Value
                End If
                If .Item(i).Name = "PoiCategoryName" Then
                    poiCategoryName = .Item(i).Value
                End If
                ' Lower-casing the name lets "IsKiosk", "isKiosk" or any other casing match.
                If .Item(i).Name.ToLower = "iskiosk" Then
                    isKiosk = .Item(i).Value
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = .Item(i).Value
                End If
                If .Item(i).Name = "IsBuildingEntrance" Then
                    isBuildingEntrance = .Item(i).Value
                End If
            End With
        Next

        ' These hold the department and group objects for this node only; they are attached to the
        ' control and turned into string arrays on the model later.
        Dim dpList As New List(Of DepartmentGroup)
        Dim grList As New List(Of DepartmentGroup)

        ' Child elements other than Department and Group are ignored, as are those without a name
        ' attribute.
        For ic As Integer = 0 To xNode.ChildNodes.Count - 1
            If xNode.ChildNodes(ic).Name = "Department" Then
                If Not IsNothing(xNode.ChildNodes(ic).Attributes.Item("name")) Then
                    Dim deptName = xNode.ChildNodes(ic).Attributes.Item("name").Value
                    ' A name not yet known gets a new object with its decoded description, added
                    ' both to the project list and to this node. A known name reuses the first
                    ' object in DepartmentsList with that name, so nodes that share a department
                    ' share one object.
                    If Not GlobalFunctions.DepartmentsListContains(deptName) Then
                        Dim dpg As New DepartmentGroup(deptName)
                        If Not IsNothing(xNode.ChildNodes(ic).Attributes.Item("description")) Then
                            dpg.Description = xNode.ChildNodes(ic).Attributes.Item("description").Value
                            dpg.Description = GlobalFunctions.base64_decode(dpg.Description)
                        End If
                        Me.DepartmentsList.Add(dpg)
                        dpList.Add(dpg)
                    Else
                        dpList.Add(DepartmentsList.Where(Function(itm) itm.Name = deptName).ElementAtOrDefault(0))
                    End If
                End If
            ElseIf xNode.ChildNodes(ic).Name = "Group" Then
                If Not IsNothing(xNode.ChildNodes(ic).Attributes.Item("name")) Then
                    Dim groupName = xNode.ChildNodes(ic).Attributes.Item("name").Value
                    If Not GlobalFunctions.GroupsListContains(groupName) Then
                        Dim grp As New DepartmentGroup(groupName)
                        If Not IsNothing(xNode.ChildNodes(ic).Attributes.Item("description")) Then
                            grp.Description = xNode.ChildNodes(ic).Attributes.Item("description").Value
                            grp.Description = GlobalFunctions.base64_decode(grp.Description)
                        End If
                        Me.GroupsList.Add(grp)
                        grList.Add(grp)
                    Else
                        grList.Add(GroupsList.Where(Function(itm) itm.Name = groupName).ElementAtOrDefault(0))
                    End If
                End If
            End If
        Next


        ' Only non-extra nodes get a control, and AddArc only looks for endpoints among those
        ' controls.
        If Not isExtraNode Then
            Dim tempEC As EllipseControl = Nothing
            ' Any exception while creating or setting up the control is swallowed. The node is
            ' then missing from the panel, and arcs that end at its coordinates are skipped by
            ' AddArc.
            Try
                ' The control is added to NodesPanel, the collection AddArc scans to match arc
                ' endpoints by coordinates.
                tempEC = cmtbi.MyGraphPanel.AddNodeControl(cmtbi.MyGraphPanel.NodesPanel, New Node(x, y, 0), Colors.Black, False, False, True)
                tempEC.IsWayPoint = isWayPoint
                tempEC.DisplayName = roomNumber
                tempEC.Description = roomDescription
                tempEC.IsElevator = isElevator
                tempEC.IsStaircase = isStaircase
                tempEC.IsEscalator = False
                tempEC.IsPassable = passable
                tempEC.PoiCategoryName = poiCategoryName
                For Each dg In dpList
                    tempEC.Departments.Add(dg)
                Next
                For Each dg In grList
                    tempEC.Groups.Add(dg)
                Next
                tempEC.IsKiosk = isKiosk
                tempEC.IsBuildingEntrance = isBuildingEntrance
                tempEC.IsAccessible = isAccessible
                ' The same values are copied onto the Node model behind the control. Departments
                ' and groups are stored there as string arrays built from the lists rather than as
                ' objects.
                Dim nse As Node = tempEC.Node
                If Not IsNothing(nse) Then
                    nse.isWayPoint = isWayPoint
                    nse.roomNumber = roomNumber
                    nse.roomDescription = roomDescription
                    nse.isElevator = isElevator
                    nse.isStaircase = isStaircase
                    nse.Passable = passable
                    nse.PoiCategoryName = poiCategoryName
                    nse.Departments = GlobalFunctions.DepartmentGroupListToStringArray(dpList)
                    nse.Groups = GlobalFunctions.DepartmentGroupListToStringArray(grList)
                    nse.IsKiosk = isKiosk
                    nse.isAccessible = isAccessible
                    ' An empty value leaves the node's own AssocFloorNodeString untouched.
                    If AssocFloorNodeString.Length > 0 Then
                        nse.AssocFloorNodeString = AssocFloorNodeString
                    End If
                End If
            Catch ex As Exception

            End Try

        End If

    End Sub


    ''' <summary>
    ''' Connects two existing floor nodes with an arc. Endpoints are named by coordinates, not by
    ''' id. Arcs default to one-way with accessibility off, unlike nodes, which default to
    ''' accessible.
    ''' </summary>
    Private Sub AddArc(ByRef ftbi As FloorToolBoxItem, ByVal xNode As XmlNode)
        Dim x As Single = 0
        Dim y As Single = 0
        Dim endX As Single = 0
        Dim endY As Single = 0
        Dim isOneWay As Boolean = True
        Dim weight As Single = 0
        Dim Name As String = ""
        Dim isExtraArc As Boolean = False
        Dim Passable As Boolean = True
        Dim Accessible As Boolean = False

        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    ' Weight is parsed with the current culture and without the comma replacement
                    ' used for the coordinates.
                    weight = System.Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    isOneWay = GlobalFunctions.strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    x = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "y" Then
                    y = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endx" Then
                    endX = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endy" Then
                    endY = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "Name" Then
                    Name = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then
                    isExtraArc = .Item(i).Value
                End If
                If .Item(i).Name = "Passable" Then
                    Passable = .Item(i).Value
                End If
                If .Item(i).Name = "Accessible" Then
                    Accessible = .Item(i).Value
                End If
            End With
        Next

            ' Extra arcs are parsed but skipped, like extra nodes in AddNode.
            If Not isExtraArc Then
                Dim n As New Node(x, y, 0)
                Dim n2 As New Node(endX, endY, 0)
                Dim tempEC As EllipseControl = Nothing
                Dim tempEC2 As EllipseControl = Nothing

                'Find and set the ellipsecontroi objects before creating the arc control
                For Each nEC As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
                    ' Start and end are checked separately, so if the arc's start and end
                    ' coordinates are the same, one control fills both.
                    If nEC.Point.X = x Then
                        If nEC.Point.Y = y Then
                            tempEC = nEC
                        End If
                    End If
                    If nEC.Point.X = endX Then
                        If nEC.Point.Y = endY Then
                            tempEC2 = nEC
                        End If
                    End If
                Next

                ' If either endpoint has no control, the arc is dropped without notice.
                If Not IsNothing(tempEC) AndAlso Not IsNothing(tempEC2) Then
                    Dim pc As New PointCollection
                    pc.Add(tempEC.Point)
                    pc.Add(tempEC2.Point)
                    ' A one-way arc passes False as the fourth argument, and the two-way branch
                    ' passes True; the other arguments are the same.
                    If isOneWay Then
                        Dim ac As ArcControl = ftbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, False, tempEC, tempEC2, True, True)
                        If Not IsNothing(ac) Then
                            ' Both endpoint controls are told about the arc, and its properties
                            ' are set only after creation succeeds.
                            tempEC.AddArcControl(ac)
                            tempEC2.AddArcControl(ac)
                            ac.IsPassable = Passable
                            ac.IsAccessible = Accessible
                            ac.Weight = weight
                            ac.DisplayName = Name
                        End If
                    Else
                        Dim ac As ArcControl = ftbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, True, tempEC, tempEC2, True, True)
                        ' A two-way result is used only when its Arcs collection has at least one
                        ' entry.
                        If ac.Arcs.Count > 0 Then
                            tempEC.AddArcControl(ac)
                            tempEC2.AddArcControl(ac)
                            ac.IsPassable = Passable
                            ac.IsAccessible = Accessible
                            ac.Weight = weight
                            ac.DisplayName = Name
                        End If
                    End If
                End If
            End If

    End Sub

    ''' <summary>
    ''' Same parsing, defaults and coordinate matching as the floor overload, applied to the campus
    ''' map panel.
    ''' </summary>
    Private Sub AddArc(ByRef cmtbi As CampusMapToolBoxItem, ByVal xNode As XmlNode)
        Dim x As Single = 0
        Dim y As Single = 0
        Dim endX As Single = 0
        Dim endY As Single = 0
        Dim isOneWay As Boolean = True
        Dim weight As Single = 0
        Dim Name As String = ""
        Dim isExtraArc As Boolean = False
        Dim Passable As Boolean = True
        Dim Accessible As Boolean = False

        For i As Integer = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    weight = System.Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    isOneWay = GlobalFunctions.strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    x = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "y" Then
                    y = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endx" Then
                    endX = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "endy" Then
                    endY = System.Single.Parse(.Item(i).Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                End If
                If .Item(i).Name = "Name" Then
                    Name = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then
                    isExtraArc = .Item(i).Value
                End If
                If .Item(i).Name = "Passable" Then
                    Passable = .Item(i).Value
                End If
                If .Item(i).Name = "Accessible" Then
                    Accessible = .Item(i).Value
                End If
            End With
        Next

            If Not isExtraArc Then
                Dim n As New Node(x, y, 0)
                Dim n2 As New Node(endX, endY, 0)
                Dim tempEC As EllipseControl = Nothing
                Dim tempEC2 As EllipseControl = Nothing

                'Find and set the ellipsecontroi objects before creating the arc control
                For Each nEC As EllipseControl In cmtbi.MyGraphPanel.NodesPanel.Children
                    If nEC.Point.X = x Then
                        If nEC.Point.Y = y Then
                            tempEC = nEC
                        End If
                    End If
                    If nEC.Point.X = endX Then
                        If nEC.Point.Y = endY Then
                            tempEC2 = nEC
                        End If
                    End If
                Next

                If Not IsNothing(tempEC) AndAlso Not IsNothing(tempEC2) Then
                    Dim pc As New PointCollection
                    pc.Add(tempEC.Point)
                    pc.Add(tempEC2.Point)
                    If isOneWay Then
                        Dim ac As ArcControl = cmtbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, False, tempEC, tempEC2, True, True)

                        If Not IsNothing(ac) Then
                            tempEC.AddArcControl(ac)
                            tempEC2.AddArcControl(ac)
                            ac.IsPassable = Passable
                            ac.IsAccessible = Accessible
                            ac.Weight = weight
                            ac.DisplayName = Name
                        End If
                    Else
                        ' The two-way result here is registered and configured without the check
                        ' on Arcs used by the floor overload.
                        Dim ac As ArcControl = cmtbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, True, tempEC, tempEC2, True, True)
                        tempEC.AddArcControl(ac)
                        tempEC2.AddArcControl(ac)
                        ac.IsPassable = Passable
                        ac.IsAccessible = Accessible
                        ac.Weight = weight
                        ac.DisplayName = Name
                    End If
                End If
            End If

    End Sub

    ''' <summary>
    ''' Downloads a named map image for the current user and project, saves it under
    ''' DefaultMapImagesDir and shows it on the floor's graph panel.
    ''' </summary>
    Private Sub DownloadMap_OLD(ByRef ftbi As FloorToolBoxItem, ByVal ImageName As String)
        Dim retryCounter As Integer = 0

' A retry jumps back here. The declarations below run again, so each attempt starts with a fresh
' BitmapImage and no data.
retryLabel:

        Dim bi As BitmapImage = New BitmapImage
        Dim destImage As BitmapSource = Nothing
        Dim DataBytes As Byte() = Nothing

        Try
            DataBytes = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, ImageName)
        Catch ex As System.Exception
            ' Only this message text triggers a retry, at most twice, so three calls in all. Any
            ' other failure leaves DataBytes as Nothing and nothing is saved.
            If ex.ToString.Contains("Item has already been added") Then
                If retryCounter < 2 Then
                    retryCounter += 1
                    GoTo retryLabel
                End If
            End If
        End Try

        ' The bitmap is only initialised from the stream when bytes arrived; otherwise bi stays an
        ' empty, uninitialised object.
        If Not IsNothing(DataBytes) AndAlso DataBytes.Length > 0 Then
            Dim ms = New MemoryStream(DataBytes)
            bi.BeginInit()
            bi.StreamSource = ms
            bi.EndInit()
        End If

        If Not IsNothing(bi) AndAlso Not IsNothing(DataBytes) AndAlso DataBytes.Length > 0 Then
            ' Width and Height are in 96-DPI units. For example, a 1000 px image at 72 DPI has a
            ' Width of about 1333.3, more than 2 above PixelWidth, so it is copied; at 96 DPI the
            ' two are equal and bi is used as is.
            If bi.Height < bi.PixelHeight OrElse bi.Height - bi.PixelHeight > 2 _
                OrElse bi.Width < bi.PixelWidth OrElse bi.Width - bi.PixelWidth > 2 Then
                Try
                    If Not IsNothing(bi) Then
                        Dim dpiX As Double = 96.0
                        Dim dpiY As Double = 96.0
                        Dim w As Integer = bi.PixelWidth
                        Dim h As Integer = bi.PixelHeight

                        ' Example: at 32 bits per pixel, 1000 px wide gives a 4000 byte stride. A
                        ' 1000 x 800 image then needs a 3,200,000 byte buffer.
                        Dim stride As Integer = (w * bi.Format.BitsPerPixel + 7) \ 8 ' bytes per row for the source format
                        ' The upper bound is stride*h - 1, so the buffer holds exactly stride*h
                        ' bytes.
                        Dim pixels(stride * h - 1) As Byte
                        bi.CopyPixels(pixels, stride, 0)
                        ' Rebuilding at 96 DPI with the same pixels makes the size in units equal
                        ' the pixel size.
                        destImage = BitmapSource.Create(w, h, dpiX, dpiY, bi.Format, bi.Palette, pixels, stride)
                    End If
                Catch ex As Exception

                End Try
                ' This skips the plain assignment below. If the copy failed, destImage stays
                ' Nothing and the image is saved but not shown.
                GoTo saveLabel
            End If
        End If

        ' Reached for images whose unit size is already within 2 of the pixel size, and also when
        ' no bytes arrived.
        If Not IsNothing(bi) Then
            destImage = bi
        End If

saveLabel:
        Try
            If Not IsNothing(bi) AndAlso Not IsNothing(DataBytes) Then
                ' The raw downloaded bytes are written, not the 96-DPI copy, and FileMode.Create
                ' overwrites an existing file. The path is built by plain concatenation, so
                ' DefaultMapImagesDir must end with a separator.
                Using fs As FileStream = New FileStream(GlobalFunctions.DefaultMapImagesDir & ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    fs.Write(DataBytes, 0, DataBytes.Length)
                    fs.Close()
                End Using
            End If
        Catch ex As Exception

        End Try

        Try
            If Not IsNothing(destImage) Then
                ' The panel is updated only when the file exists on disk. Write errors above are
                ' swallowed, so a failed save can leave the map unchanged.
                If System.IO.File.Exists(GlobalFunctions.DefaultMapImagesDir & ImageName) Then
                    ftbi.TextBox1.Text = ImageName
                    ftbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir & ImageName
                    ftbi.MyGraphPanel.MapImage = destImage
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
