' Builds the map graph from XML config elements and fetches map images from the RENTETOR web
' service. AddNode turns one node element into an EllipseControl on a campus map panel and shares
' DepartmentGroup objects through DepartmentsList and GroupsList. AddArc links two controls
' already on the panel, found by exact coordinates, so a panel's nodes must be loaded before its
' arcs. Each DownloadMap overload gets image bytes for GlobalFunctions.UserID and PID, rebuilds
' the bitmap at 96 DPI when needed, saves it under DefaultMapImagesDir and shows it on the panel.
' The BackgroundWorker pair does the floor case with the download off the UI thread, and
' IsWithinMapImagesDir guards each file path used.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Windows.Media
Imports System.Windows.Media.Imaging


Partial Public Class ProjectData
    Implements INotifyPropertyChanged

#Region "Create Map From XML Config"
    ''' <summary>
    ''' Reads each attribute of one node element into locals, then creates the control at (x, y).
    ''' Absent attributes keep their defaults: passable and accessible are true, the other flags
    ''' false, and the strings empty. Names match case-sensitively except iskiosk, which is compared
    ''' lower-cased, so isKiosk and IsKiosk both work. A value that Single.Parse, Boolean.Parse or
    ''' CBool cannot convert throws out of this method, since only the control creation below is
    ''' inside a Try.
    ''' </summary>
    Private Sub AddNode(ByRef cmtbi As CampusMapToolBoxItem, ByVal xNode As XmlNode)
        Dim x = 0.0F, y = 0.0F, isWayPoint As Boolean = False, roomNumber As String = "", roomDestination As String = "", isElevator As Boolean = False, isStaircase As Boolean = False, AssocFloorNodeStr As String = "", isExtraNode As Boolean = False, isPassable As Boolean = True, PoiCategoryName As String = "", isKiosk As Boolean = False, isAccessible As Boolean = True, isBuildingEntrance As Boolean = False
        For i = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "x" Then
                    x = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "y" Then
                    y = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "isWayPoint" Then
                    ' Boolean.Parse accepts only True or False text, while CBool, used for the
                    ' other flags, also takes numbers, for example 1 gives True and 0 gives False.
                    isWayPoint = Boolean.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "roomNumber" Then
                    roomNumber = .Item(i).Value
                End If
                If .Item(i).Name = "roomDescription" Then
                    roomDestination = .Item(i).Value
                    ' The description passes through base64_decode before it is stored, and the
                    ' result is what reaches both the control and its Node.
                    roomDestination = base64_decode(roomDestination)
                End If
                If .Item(i).Name = "isElevator" Then
                    isElevator = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "isStaircase" Then
                    isStaircase = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "AssocFloorNode" Then
                    AssocFloorNodeStr = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraNode" Then
                    isExtraNode = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Passable" Then
                    isPassable = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "PoiCategoryName" Then
                    PoiCategoryName = .Item(i).Value
                End If
                If (.Item(i).Name.ToLower = "iskiosk") Then
                    isKiosk = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = CBool(.Item(i).Value)
                End If

                If .Item(i).Name = "IsBuildingEntrance" Then
                    isBuildingEntrance = CBool(.Item(i).Value)
                End If

            End With
        Next

        ' These hold the DepartmentGroup objects for this node only. The shared DepartmentsList
        ' and GroupsList are still updated by the loop below when the node is an extra node and no
        ' control is made.
        Dim departmentsListToAddTo As New List(Of DepartmentGroup)
        Dim groupsListToAddTo As New List(Of DepartmentGroup)

        For i = 0 To xNode.ChildNodes.Count - 1
            If xNode.ChildNodes(i).Name = "Department" Then
                ' Department children without a name attribute are skipped, because
                ' Attributes.Item returns Nothing for a missing attribute.
                If Not IsNothing(xNode.ChildNodes(i).Attributes.Item("name")) Then
                    Dim departmentName As String = xNode.ChildNodes(i).Attributes.Item("name").Value
                    ' A name seen on an earlier node reuses the first DepartmentGroup with that
                    ' name. Every control listing the same department therefore holds one shared
                    ' object rather than its own copy.
                    If Not DepartmentsListContains(departmentName) Then
                        Dim dg As New DepartmentGroup(departmentName)
                        DepartmentsList.Add(dg)
                        departmentsListToAddTo.Add(dg)
                    Else
                        departmentsListToAddTo.Add(DepartmentsList.Where(Function(d) d.Name = departmentName)(0))
                    End If
                End If
            ElseIf xNode.ChildNodes(i).Name = "Group" Then
                If Not IsNothing(xNode.ChildNodes(i).Attributes.Item("name")) Then
                    Dim groupName As String = xNode.ChildNodes(i).Attributes.Item("name").Value
                    ' Groups follow the same find-or-create rule as departments, but against
                    ' GroupsList, which is kept apart from DepartmentsList.
                    If Not GroupsListContains(groupName) Then
                        Dim dg As New DepartmentGroup(groupName)
                        GroupsList.Add(dg)
                        groupsListToAddTo.Add(dg)
                    Else
                        groupsListToAddTo.Add(GroupsList.Where(Function(d) d.Name = groupName)(0))
                    End If
                End If
            End If
        Next

        ' Nodes flagged isExtraNode get no control, and only their department and group names have
        ' been recorded.
        If Not isExtraNode Then
            Try
                ' The node is placed at z 0 on the campus panel's NodesPanel. Its position is
                ' later the key that AddArc uses to find arc ends.
                Dim ec As EllipseControl = cmtbi.MyGraphPanel.AddNodeControl(cmtbi.MyGraphPanel.NodesPanel, New Node(x, y, 0), Colors.Black, False, False, True)
                ec.IsWayPoint = isWayPoint
                ec.DisplayName = roomNumber
                ec.Description = roomDestination
                ec.IsElevator = isElevator
                ec.IsStaircase = isStaircase
                ec.IsEscalator = False
                ec.IsPassable = isPassable
                ec.PoiCategoryName = PoiCategoryName
                For Each d In departmentsListToAddTo
                    ec.Departments.Add(d)
                Next
                For Each g In groupsListToAddTo
                    ec.Groups.Add(g)
                Next
                ec.IsKiosk = isKiosk
                ec.IsBuildingEntrance = isBuildingEntrance
                ec.IsAccessible = isAccessible
                ' Values are written to the control and then again to its Node, so the Node
                ' carries the same data. Departments and groups go onto the Node as string arrays
                ' built from the same lists.
                Dim nd As Node = ec.Node

                If Not IsNothing(nd) Then
                    nd.isWayPoint = isWayPoint
                    nd.roomNumber = roomNumber
                    nd.roomDescription = roomDestination
                    nd.isElevator = isElevator
                    nd.isStaircase = isStaircase
                    nd.Passable = isPassable
                    nd.PoiCategoryName = PoiCategoryName
                    nd.Departments = DepartmentGroupListToStringArray(departmentsListToAddTo)
                    nd.Groups = DepartmentGroupListToStringArray(groupsListToAddTo)
                    nd.IsKiosk = isKiosk
                    nd.isAccessible = isAccessible
                    ' An empty or absent AssocFloorNode attribute leaves the Node's
                    ' AssocFloorNodeString unchanged.
                    If AssocFloorNodeStr.Length > 0 Then
                        nd.AssocFloorNodeString = AssocFloorNodeStr
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates one arc on a floor panel between two node controls already on its NodesPanel.
    ''' Defaults when an attribute is absent: one-way true, weight 0, empty name, passable true,
    ''' accessible false. The oneway value goes through GlobalFunctions.strToBool, while the other
    ''' flags use CBool. A malformed number or flag throws out of the parsing loop.
    ''' </summary>
    Private Sub AddArc(ByRef ftbi As FloorToolBoxItem, ByVal xNode As XmlNode)
        Dim startx = 0.0F, starty = 0.0F, endx = 0.0F, endy = 0.0F
        Dim startNode As Node = Nothing, endNode As Node = Nothing
        Dim isOneWay = True
        Dim weight As Single = 0, arcName As String = ""
        Dim isExtraArc As Boolean = False, isPassable As Boolean = True, isAccessible As Boolean = False
        For i = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    weight = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    isOneWay = GlobalFunctions.strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    startx = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "y" Then
                    starty = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endx" Then
                    endx = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endy" Then
                    endy = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "Name" Then
                    arcName = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then
                    isExtraArc = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Passable" Then
                    isPassable = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = CBool(.Item(i).Value)
                End If
            End With
        Next
        ' Extra arcs are parsed but produce nothing.
        If Not isExtraArc Then
            startNode = New Node(startx, starty, 0)
            endNode = New Node(endx, endy, 0)

            Dim startEllipseControl As EllipseControl = Nothing, endEllipseControl As EllipseControl = Nothing

            ' Ends are matched by exact equality of each control's point with the parsed
            ' coordinates, so the XML must repeat the node coordinates exactly: x 12.5 matches
            ' only a node at 12.5. When several controls share a point, the last in child order
            ' wins, and a zero-length arc uses one control for both ends. Each child is cast to
            ' EllipseControl, so any other element type on NodesPanel throws.
            For Each c As EllipseControl In ftbi.MyGraphPanel.NodesPanel.Children
                If c.Point.X = startx Then
                    If c.Point.Y = starty Then
                        startEllipseControl = c
                    End If
                End If
                If c.Point.X = endx Then
                    If c.Point.Y = endy Then
                        endEllipseControl = c
                    End If
                End If
            Next
            ' An arc whose start or end has no matching control is dropped without any error.
            If IsNothing(startEllipseControl) Then
                Return
            End If
            If IsNothing(endEllipseControl) Then
                Return
            End If
            Dim pc As New PointCollection
            pc.Add(startEllipseControl.Point)
            pc.Add(endEllipseControl.Point)
            ' The fourth AddArcControl argument is False for a one-way arc and True otherwise. The
            ' two end controls are registered with the arc only after the panel returns it.
            If isOneWay Then
                Dim ac As ArcControl = ftbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, False, startEllipseControl, endEllipseControl, True, True)
                ' A Nothing result means the panel created no arc, so nothing is registered or
                ' filled in.
                If IsNothing(ac) Then
                    Return
                End If
                startEllipseControl.AddArcControl(ac)
                endEllipseControl.AddArcControl(ac)
                ac.IsPassable = isPassable
                ac.IsAccessible = isAccessible
                ac.Weight = weight
                ac.DisplayName = arcName
            Else
                Dim ac2 As ArcControl = ftbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, True, startEllipseControl, endEllipseControl, True, True)
                ' A two-way arc is registered and filled in only when it holds at least one arc.
                If ac2.Arcs.Count > 0 Then
                    startEllipseControl.AddArcControl(ac2)
                    endEllipseControl.AddArcControl(ac2)
                    ac2.IsPassable = isPassable
                    ac2.IsAccessible = isAccessible
                    ac2.Weight = weight
                    ac2.DisplayName = arcName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same parsing, defaults and end matching as the floor overload, but works against
    ''' the campus map panel's NodesPanel.
    ''' </summary>
    Private Sub AddArc(ByRef cmtbi As CampusMapToolBoxItem, ByVal xNode As XmlNode)
        Dim startx = 0.0F, starty = 0.0F, endx = 0.0F, endy = 0.0F
        Dim startNode As Node = Nothing, endNode As Node = Nothing
        Dim isOneWay = True
        Dim weight As Single = 0, arcName As String = ""
        Dim isExtraArc As Boolean = False, isPassable As Boolean = True, isAccessible As Boolean = False
        For i = 0 To xNode.Attributes.Count - 1
            With xNode.Attributes
                If .Item(i).Name = "weight" Then
                    weight = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "oneway" Then
                    isOneWay = GlobalFunctions.strToBool(.Item(i).Value)
                End If
                If .Item(i).Name = "x" Then
                    startx = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "y" Then
                    starty = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endx" Then
                    endx = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "endy" Then
                    endy = Single.Parse(.Item(i).Value)
                End If
                If .Item(i).Name = "Name" Then
                    arcName = .Item(i).Value
                End If
                If .Item(i).Name = "isExtraArc" Then
                    isExtraArc = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Passable" Then
                    isPassable = CBool(.Item(i).Value)
                End If
                If .Item(i).Name = "Accessible" Then
                    isAccessible = CBool(.Item(i).Value)
                End If
            End With
        Next
        If Not isExtraArc Then
            startNode = New Node(startx, starty, 0)
            endNode = New Node(endx, endy, 0)

            Dim startEllipseControl As EllipseControl = Nothing, endEllipseControl As EllipseControl = Nothing

            For Each c As EllipseControl In cmtbi.MyGraphPanel.NodesPanel.Children
                If c.Point.X = startx Then
                    If c.Point.Y = starty Then
                        startEllipseControl = c
                    End If
                End If
                If c.Point.X = endx Then
                    If c.Point.Y = endy Then
                        endEllipseControl = c
                    End If
                End If
            Next
            If IsNothing(startEllipseControl) Then
                Return
            End If
            If IsNothing(endEllipseControl) Then
                Return
            End If
            Dim pc As New PointCollection
            pc.Add(startEllipseControl.Point)
            pc.Add(endEllipseControl.Point)
            If isOneWay Then
                Dim ac As ArcControl = cmtbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, False, startEllipseControl, endEllipseControl, True, True)
                If IsNothing(ac) Then
                    Return
                End If
                startEllipseControl.AddArcControl(ac)
                endEllipseControl.AddArcControl(ac)
                ac.IsPassable = isPassable
                ac.IsAccessible = isAccessible
                ac.Weight = weight
                ac.DisplayName = arcName
            Else
                Dim ac2 As ArcControl = cmtbi.MyGraphPanel.AddArcControl(pc, Colors.Black, Colors.Black, True, startEllipseControl, endEllipseControl, True, True)
                startEllipseControl.AddArcControl(ac2)
                endEllipseControl.AddArcControl(ac2)
                ac2.IsPassable = isPassable
                ac2.IsAccessible = isAccessible
                ac2.Weight = weight
                ac2.DisplayName = arcName
            End If
        End If
    End Sub
#End Region
#Region "Download Map"
    ''' <summary>
    ''' Downloads the named image through the class-level _RENTETORWebService client and decodes it.
    ''' It then writes the raw bytes to DefaultMapImagesDir and points the floor item's text box and
    ''' panel at that file. The rebuild, save and display steps each sit in their own Try with an
    ''' empty Catch, so a failure in one step leaves the earlier results in place.
    ''' </summary>
    Private Sub DownloadMap(ByRef ftbi As FloorToolBoxItem, ByVal ImageName As String)
        Dim bitmapImage As BitmapImage

        Dim pngRecoreated As BitmapSource = Nothing
        Dim bytes As Byte() = Nothing
        Dim attempt As Integer = 0
' Each attempt starts from fresh locals, so nothing from a failed call carries into the next one.
RetryDownload:
        bitmapImage = New BitmapImage()
        pngRecoreated = Nothing
        bytes = Nothing
        Try
            bytes = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, ImageName)
        Catch ex As Exception
            ' Only an error whose text contains "Item has already been added" is retried, at most
            ' twice, which gives three calls in all (attempt 0, 1 and 2). Any other error, or a
            ' third such error, leaves bytes as Nothing, and the method carries on.
            If ex.ToString.Contains("Item has already been added") Then
                If attempt < 2 Then
                    attempt += 1
                    GoTo RetryDownload
                End If
            End If
        End Try

        ' Decoding is outside any Try, so bytes that are not a readable image make EndInit throw
        ' out of DownloadMap.
        If Not IsNothing(bytes) Then
            If bytes.Length > 0 Then
                Dim pngMemoryStream As System.IO.MemoryStream = New System.IO.MemoryStream(bytes)
                bitmapImage.BeginInit()
                bitmapImage.StreamSource = pngMemoryStream
                bitmapImage.EndInit()
            End If
        End If

        ' Height and Width are in device-independent units, so they equal the pixel sizes only for
        ' a 96 DPI image. The bitmap is rebuilt when either size is smaller than the pixel size or
        ' larger by more than 2. For example, a 720-pixel-high image at 72 DPI has Height 960 and
        ' is rebuilt, while the same image at 96 DPI is used as it is.
        If Not IsNothing(bitmapImage) AndAlso Not IsNothing(bytes) AndAlso bytes.Length > 0 AndAlso
            Not (bitmapImage.Height >= bitmapImage.PixelHeight AndAlso (bitmapImage.Height - bitmapImage.PixelHeight) <= 2 AndAlso
                 bitmapImage.Width >= bitmapImage.PixelWidth AndAlso (bitmapImage.Width - bitmapImage.PixelWidth) <= 2) Then
            Try
                If Not IsNothing(bitmapImage) Then
                    Dim d As Double = 96
                    Dim width As Integer = bitmapImage.PixelWidth
                    Dim height As Integer = bitmapImage.PixelHeight
                    ' This stride is the row size in bytes for the image's pixel format. If
                    ' CopyPixels or Create throws, pngRecoreated stays Nothing and the map image
                    ' is not changed, although the bytes are still saved to disk below.
                    Dim stride As Integer = (width * bitmapImage.Format.BitsPerPixel + 7) \ 8
                    ' For a 1000 by 800 Bgra32 image the stride is (1000 × 32 + 7) \ 8 = 4000, so
                    ' this buffer holds 4000 × 800 = 3,200,000 bytes.
                    Dim pixels As Byte() = New Byte(stride * height - 1) {}
                    bitmapImage.CopyPixels(pixels, stride, 0)
                    ' Rebuilding from the same pixels at 96 by 96 DPI makes the new bitmap's
                    ' device-independent size equal its pixel size.
                    pngRecoreated = BitmapSource.Create(width, height, d, d, bitmapImage.Format, bitmapImage.Palette, pixels, stride)
                End If
            Catch ex As System.Exception

            End Try
        Else
            ' With no bytes, the empty BitmapImage becomes pngRecoreated. It is therefore not
            ' Nothing, and the display step below still runs against any file already on disk.
            If Not IsNothing(bitmapImage) Then
                pngRecoreated = bitmapImage
            End If
        End If

        Try
            If Not IsNothing(bitmapImage) Then
                ' Any array that is not Nothing is written, including an empty one, and
                ' FileMode.Create then leaves an empty file in place of the old one.
                If Not IsNothing(bytes) AndAlso IsWithinMapImagesDir(ImageName) Then
                    Using fs As New FileStream(GlobalFunctions.DefaultMapImagesDir & ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        fs.Write(bytes, 0, bytes.Length)
                        fs.Close()
                    End Using
                End If
            End If
        Catch ex As System.Exception

        End Try
        Try
            If Not IsNothing(pngRecoreated) Then
                ' The text box and image path are set only when the file exists, whether it was
                ' just written or left by an earlier download. MapImage is replaced only when
                ' bytes arrived in this call.
                If IsWithinMapImagesDir(ImageName) AndAlso File.Exists(GlobalFunctions.DefaultMapImagesDir & ImageName) Then
                    ftbi.TextBox1.Text = ImageName
                    ftbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir & ImageName
                    If Not IsNothing(bytes) AndAlso bytes.Length > 0 Then ftbi.MyGraphPanel.MapImage = pngRecoreated

                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same decode, rebuild, save and display steps as the floor overload, but for a
    ''' campus map item. It builds its own client from the RENTETORSoap endpoint configuration and
    ''' has no retry. The download call is outside any Try, so a service error reaches the caller
    ''' before anything is saved or shown.
    ''' </summary>
    Private Sub DownloadMap(ByRef cmtbi As CampusMapToolBoxItem, ByVal ImageName As String)
        Dim _RENTETORWebService = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        Dim bitmapImage As BitmapImage = New BitmapImage()
        Dim pngRecoreated As BitmapSource = Nothing
        Dim bytes As Byte() = Nothing
        bytes = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, ImageName)
        If Not IsNothing(bytes) Then
            If bytes.Length > 0 Then
                Dim pngMemoryStream As New System.IO.MemoryStream(bytes)
                bitmapImage.BeginInit()
                bitmapImage.StreamSource = pngMemoryStream
                bitmapImage.EndInit()
            End If
        End If

        If Not IsNothing(bitmapImage) AndAlso Not IsNothing(bytes) AndAlso bytes.Length > 0 AndAlso
            Not (bitmapImage.Height >= bitmapImage.PixelHeight AndAlso (bitmapImage.Height - bitmapImage.PixelHeight) <= 2 AndAlso
                 bitmapImage.Width >= bitmapImage.PixelWidth AndAlso (bitmapImage.Width - bitmapImage.PixelWidth) <= 2) Then
            Try
                If Not IsNothing(bitmapImage) Then
                    Dim d As Double = 96
                    Dim width As Integer = bitmapImage.PixelWidth
                    Dim height As Integer = bitmapImage.PixelHeight
                    Dim stride As Integer = (width * bitmapImage.Format.BitsPerPixel + 7) \ 8
                    Dim pixels As Byte() = New Byte(stride * height - 1) {}
                    bitmapImage.CopyPixels(pixels, stride, 0)
                    pngRecoreated = BitmapSource.Create(width, height, d, d, bitmapImage.Format, bitmapImage.Palette, pixels, stride)
                End If
            Catch ex As System.Exception
            End Try
        Else
            If Not IsNothing(bitmapImage) Then
                pngRecoreated = bitmapImage
            End If
        End If

        Try
            If Not IsNothing(bitmapImage) Then
                If Not IsNothing(bytes) AndAlso IsWithinMapImagesDir(ImageName) Then
                    Using fs As New FileStream(GlobalFunctions.DefaultMapImagesDir & ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        fs.Write(bytes, 0, bytes.Length)
                        fs.Close()
                    End Using
                End If
            End If
        Catch ex As System.Exception
        End Try

        Try
            If Not IsNothing(pngRecoreated) Then
                If IsWithinMapImagesDir(ImageName) AndAlso File.Exists(GlobalFunctions.DefaultMapImagesDir & ImageName) Then
                    cmtbi.TextBox1.Text = ImageName
                    cmtbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir & ImageName
                    If Not IsNothing(bytes) AndAlso bytes.Length > 0 Then cmtbi.MyGraphPanel.MapImage = pngRecoreated
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and only downloads. e.Argument must be an array whose item 0 is
    ''' the FloorToolBoxItem and item 1 the image name. A failed call leaves bArry as Nothing, and
    ''' the result array passes the item and name through so the completed handler knows which floor
    ''' the bytes belong to.
    ''' </summary>
    Private Sub bw_DownloadMap_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim bArry As Byte() = Nothing
        Try
            Dim _RENTETORWebService = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")

            ' A new client is created for each run from the RENTETORSoap endpoint configuration,
            ' rather than using the class-level one.
            bArry = _RENTETORWebService.GetMapImageByName(GlobalFunctions.UserID, GlobalFunctions.PID, e.Argument(1))
        Catch ex As Exception

        End Try
        e.Result = New Object() {e.Argument(0), e.Argument(1), bArry}
    End Sub

    ''' <summary>
    ''' Does the decoding, saving and display that DoWork leaves out, so the BitmapImage and the
    ''' control updates are made on the thread that raises the completed event. Unlike DownloadMap,
    ''' it assigns the bitmap as decoded, with no 96 DPI rebuild. If DoWork failed outside its Try,
    ''' reading e.Result throws, and the Catch here ends the handler without any message.
    ''' </summary>
    Private Sub bw_DownloadMap_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim ftbi As FloorToolBoxItem = e.Result(0)
            Dim ImageName As String = e.Result(1)
            Dim bytes As Byte() = e.Result(2)

            If Not IsNothing(bytes) Then
                If bytes.Length > 0 Then
                    Dim pngMemoryStream As New System.IO.MemoryStream(bytes)
                    Dim bitmapImage As New BitmapImage()
                    bitmapImage.BeginInit()
                    bitmapImage.StreamSource = pngMemoryStream
                    bitmapImage.EndInit()

                    ' The file is written before the panel is pointed at it. A name that resolves
                    ' outside the images directory skips both saving and display.
                    If Not IsNothing(bitmapImage) AndAlso IsWithinMapImagesDir(ImageName) Then

                        Using fs As New FileStream(GlobalFunctions.DefaultMapImagesDir & ImageName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                            fs.Write(bytes, 0, bytes.Length)
                            fs.Close()
                        End Using
                        ftbi.TextBox1.Text = ImageName
                        ftbi.MyGraphPanel.MapImagePath = GlobalFunctions.DefaultMapImagesDir & ImageName
                        ftbi.MyGraphPanel.MapImage = bitmapImage
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resolves the images directory, and that directory joined with imageName, to full paths, and
    ''' accepts the name only if the result lies below the directory. The join is plain
    ''' concatenation, as the callers use, so DefaultMapImagesDir needs a trailing separator. With
    ''' C:\Maps\, the name a.png gives C:\Maps\a.png and passes, while ..\a.png gives C:\a.png and
    ''' fails. An empty directory setting resolves against the current directory.
    ''' </summary>
    Private Shared Function IsWithinMapImagesDir(ByVal imageName As String) As Boolean
        If String.IsNullOrEmpty(imageName) Then Return False
        Try
            Dim baseDir As String = GlobalFunctions.DefaultMapImagesDir
            Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir))
            ' The added separator keeps a sibling such as C:\MapsOld from passing the prefix test
            ' for C:\Maps.
            If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseFull &= Path.DirectorySeparatorChar
            Dim targetFull As String = Path.GetFullPath(baseDir & imageName)
            ' The comparison ignores case. The length test rejects a name that resolves to the
            ' directory itself, such as a single dot.
            Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) AndAlso targetFull.Length > baseFull.Length
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region
#Region "Upload Map"
    ''' <summary>
    ''' Handles ties these handlers to the bw_Upload worker's events, which requires bw_Upload to be
    ''' declared WithEvents.
    ''' </summary>
    Private Sub bw_Upload_DoWork(sender As Object, e As DoWorkEventArgs) Handles bw_Upload.DoWork

    End Sub

    Private Sub bw_Upload_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bw_Upload.RunWorkerCompleted

    End Sub


#End Region

End Class
