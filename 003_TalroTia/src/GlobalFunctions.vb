' Acts as an application-wide hub of shared state and helper routines, held in one module so every
' window reads and writes the same fields. Setting the user and project ids forwards them to the
' crash reporter, and changing the selected building raises a global event. POI lists are loaded
' in two steps: GetPoiListNames builds empty PoiList objects from the web service, then
' LoadPoiList fills one on a background worker and calls the caller's callback on the UI
' dispatcher. Other helpers cover browser discovery from the registry, brush and base64
' conversion, version comparison, arrow geometry and a dispatcher-based DoEvents.
Imports System.Collections.ObjectModel
Imports Ionic.Zip
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports UIControls


Module GlobalFunctions

    Public DoLimitToAccessibleRoutes As Boolean = False
    Public TmpCount As Integer = 0

    Public UserInfo As RENTETORWebService.UserInfo = Nothing

    Public DoMonitorBuildingFloorChanges As Boolean = False


    ''' <summary>
    ''' Native call that confines the mouse cursor to the rectangle passed by reference;
    ''' GetClipCursor below reads the current confinement back into the same structure type.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Function ClipCursor(ByRef rcClip As RectStruct) As Boolean
    End Function

    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Function GetClipCursor(ByRef rcClip As RectStruct) As Boolean
    End Function



    Public MessengerService As MessengerServices


    Public tmpFrmBase As HomeWindow2
    Public SelectedProjectName As String = ""

    Public GlobalDisplaySettings As New DisplaySettings()
    ''' <summary>
    ''' Defaults for every DisplaySettings property, stored HTML-encoded;
    ''' ApplyDisplaySettingsDefaults decodes it before parsing.
    ''' </summary>
    Private DefaultDisplaySettings As String = "{&quot;NodeVisibility&quot;:0,&quot;ArcVisibility&quot;:0,&quot;Mode&quot;:2,&quot;FlagSize&quot;:{&quot;Name&quot;:&quot;Medium&quot;,&quot;Size&quot;:48.0,&quot;Selected&quot;:true},&quot;FlagSizes&quot;:[{&quot;Name&quot;:&quot;XX-Small&quot;,&quot;Size&quot;:16.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;X-Small&quot;,&quot;Size&quot;:24.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;Small&quot;,&quot;Size&quot;:32.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;Medium&quot;,&quot;Size&quot;:48.0,&quot;Selected&quot;:true},{&quot;Name&quot;:&quot;Large&quot;,&quot;Size&quot;:64.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;X-Large&quot;,&quot;Size&quot;:128.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;XX-Large&quot;,&quot;Size&quot;:256.0,&quot;Selected&quot;:false}],&quot;IsNodePopupOpen&quot;:false,&quot;PathColorBrush&quot;:&quot;#FFFFFF00&quot;,&quot;PathBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;RouteColor&quot;:&quot;#CF00DAEB&quot;,&quot;RouteBorderColor&quot;:&quot;#FF000000&quot;,&quot;NodeFillColorBrush&quot;:&quot;#A7C0C0C0&quot;,&quot;NodeHighlightFillColorBrush&quot;:&quot;#FF00FF00&quot;,&quot;PathWidth&quot;:5.0,&quot;PathArrowHeadSize&quot;:&quot;10,10&quot;,&quot;PathEndCapPosition&quot;:1,&quot;RouteWidth&quot;:10.0,&quot;PathShowStreetNames&quot;:false,&quot;PathShowEndCap&quot;:false,&quot;PathAllowDiagEdge&quot;:true,&quot;PathAutoIsect&quot;:true,&quot;NodeSize&quot;:15.0,&quot;NodeBorderThickness&quot;:1.0,&quot;NodeBorderVisible&quot;:true,&quot;IsAChildWindowOpen&quot;:false,&quot;ForceHideNodeIcons&quot;:false,&quot;NodeIconVisible&quot;:true,&quot;NodeBorderColor&quot;:&quot;#FF000000&quot;,&quot;NodeBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;StarVisible&quot;:true,&quot;ForceHideStars&quot;:false,&quot;StarFillColorBrush&quot;:&quot;#FF1E90FF&quot;,&quot;StarBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;StarBorderVisible&quot;:true}"
    Public GlobalToolSettings As New ToolSettings()


    Public Property NodeArcContextMenusEnabled As Boolean = False


    Public EllipseExCount As Integer = 0

    ''' <summary>
    ''' Folder of the running assembly, used as the base for bundled resources such as
    ''' DefaultMapImagesDir, which keeps a trailing backslash so file names can be appended
    ''' directly.
    ''' </summary>
    Public AppDirectory As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    Public DefaultMapImagesDir As String = AppDirectory & "\Images\"

    Public browsers As New ObservableCollection(Of Browser)()
    Public GlobalImageNotFoundRenderSource As System.Windows.Controls.Grid

    Public GlobalEventThingy As New GlobalEvents()

    Public CurrentProjectData As ProjectData

    Public PoiLists As New ObservableCollection(Of PoiList)()
    Public ActivePoiListChanged As Boolean = False

    ''' <summary>
    ''' WithEvents so BuildingEntrances_CollectionChanged can mirror additions and removals into
    ''' each entrance's own building.
    ''' </summary>
    Public WithEvents BuildingEntrances As New ObservableCollection(Of BuildingEntrance)


    Public IsRestoringFromCrash As Boolean = False
    Public ForceClosedFloor As FloorToolBoxItem = Nothing
    Public ForceClosedCampus As CampusMapToolBoxItem = Nothing

    Public PushMessagesQueue As New Queue(Of String)

    Public IsLoadingUpdatedFloor As Boolean = False

    ''' <summary>
    ''' Starts as an empty array, not Nothing, so code can read its Length before arguments are
    ''' assigned.
    ''' </summary>
    Public CommandLineArgs() As String = New String() {}

    Public TrialEndDate As DateTime = New DateTime()

    ''' <summary>
    ''' The setter passes the id to the crash reporter as text, so reports carry the current user;
    ''' write through the property, not the backing field, or the reporter keeps a stale id.
    ''' </summary>
    Public Property UserID As Integer
        Set(value As Integer)
            _UserID = value
            CrashReporting.CrashReporter.SetOwnerID(CStr(_UserID))
        End Set
        Get
            Return _UserID
        End Get
    End Property
    Private _UserID As Integer = 0
    ''' <summary>
    ''' Same pattern as UserID: each assignment also tags crash reports with the project id.
    ''' </summary>
    Public Property PID As Integer
        Set(value As Integer)
            _PID = value
            CrashReporting.CrashReporter.SetProjectID(CStr(_PID))
        End Set
        Get
            Return _PID
        End Get
    End Property
    Private _PID As Integer = 0


    Public Property ProjectUniqueId As String
        Get
            Return _ProjectUniqueId
        End Get
        Set(value As String)
            _ProjectUniqueId = value
        End Set
    End Property
    Private _ProjectUniqueId As String = 0

    ''' <summary>
    ''' Raises CurrentlySelectedBuildingChanged only when a different instance is assigned;
    ''' reassigning the same building is a no-op and notifies nobody.
    ''' </summary>
    Public Property CurrentlySelectedBuilding As BuildingToolBoxItem
        Get
            Return _CurrentlySelectedBuilding
        End Get
        Set(value As BuildingToolBoxItem)
            If _CurrentlySelectedBuilding Is value Then Return
            _CurrentlySelectedBuilding = value
            GlobalEventThingy.Raise_CurrentlySelectedBuildingChanged()


        End Set
    End Property
    Private _CurrentlySelectedBuilding As BuildingToolBoxItem

    ''' <summary>
    ''' Unlike CurrentlySelectedBuilding, assigning a floor raises no event, so listeners are not
    ''' told of floor changes through this property.
    ''' </summary>
    Public Property CurrentlySelectedFloor As FloorToolBoxItem
        Get
            Return _CurrentlySelectedFloor
        End Get
        Set(value As FloorToolBoxItem)
            _CurrentlySelectedFloor = value

        End Set
    End Property
    Private _CurrentlySelectedFloor As FloorToolBoxItem


    Public Property ToolBoxCursorHelper As New ToolBoxCursor
    ''' <summary>
    ''' File dialog filter in "description|patterns" form; the patterns are separated by semicolons.
    ''' </summary>
    Public OpenFileDialogFilter_Images As String = "Image Files (*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG;*.DIB;*.JPE;*.TIF;*.TIFF)|*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG;*.DIB;*.JPE;*.TIF;*.TIFF"
    Public IsOpenFileDialogOpen As Boolean = False

    ''' <summary>
    ''' Copies the sequence into a new ObservableCollection in enumeration order; each item passes
    ''' through Object and is converted back to T when added.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToObservableCollection(Of T)(ByVal coll As IEnumerable(Of T)) As ObservableCollection(Of T)
        Dim c As New ObservableCollection(Of T)
        For Each e As Object In coll
            c.Add(e)
        Next
        Return c
    End Function

    ''' <summary>
    ''' Resets GlobalDisplaySettings in place instead of replacing the instance, so everything that
    ''' holds a reference to it sees the defaults. Each property with both a getter and a setter is
    ''' copied from a freshly parsed object; any failure ends the copy silently, possibly after only
    ''' some properties were set.
    ''' </summary>
    Public Sub ApplyDisplaySettingsDefaults()
        Try
            ' The JSON is stored with &quot; entities and must be decoded before parsing. The
            ' field keeps the decoded text, and decoding it again changes nothing.
            DefaultDisplaySettings = System.Web.HttpUtility.HtmlDecode(DefaultDisplaySettings)
            Dim ds As DisplaySettings = JsonConvert.DeserializeObject(Of DisplaySettings)(DefaultDisplaySettings)

            For Each p As PropertyInfo In GetType(DisplaySettings).GetProperties

                If p.CanWrite AndAlso p.CanRead Then
                    Dim value As Object = p.GetValue(ds, Nothing)
                    p.SetValue(GlobalDisplaySettings, value, Nothing)
                End If

            Next 'p
        Catch ex As Exception
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Strings longer than one character are true only for "true" in any case, so "TRUE" gives True
    ''' and "yes" gives False. A single character is parsed as an integer: "1" gives True and "0"
    ''' gives False.
    ''' </summary>
    Public Function strToBool(ByVal val As String) As Boolean
        If val.Length > 1 Then
            If val.ToLower = "true" Then
                Return True
            Else
                Return False
            End If
        Else
            If Integer.Parse(val) > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public LoggedInUsers As List(Of Integer) = New List(Of Integer)()
    ''' <summary>
    ''' Reports the user's login state without blocking the UI; nothing is sent until UserInfo is
    ''' set and has a positive id. The id and flag travel to the worker as a two-element array.
    ''' </summary>
    Public Sub PushLoggedInUser(ByVal IsLoggedIn As Boolean)
        'do on background thread
        If Not IsNothing(GlobalFunctions.UserInfo) AndAlso UserInfo.id > 0 Then
            Dim bw As BackgroundWorker = New BackgroundWorker()
            AddHandler bw.DoWork, AddressOf bwPushUser_DoWork
            bw.RunWorkerAsync(New Object() {UserInfo.id, IsLoggedIn})
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread; any service error is swallowed, so a failed push is neither
    ''' retried nor reported.
    ''' </summary>
    Private Sub bwPushUser_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            ' A new SOAP client is built per call from the "RENTETORSoap" endpoint configuration.
            Dim RENTETORService As RENTETORWebService.RENTETORSoapClient = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
            RENTETORService.PushLoggedInUser(e.Argument(0), e.Argument(1))
            RENTETORService.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fire-and-forget request; nothing in this module reads a result from it.
    ''' </summary>
    Public Sub RequestLoggedInUsers()
        Dim bw As BackgroundWorker = New BackgroundWorker()
        AddHandler bw.DoWork, AddressOf bwGetUsers_DoWork
        bw.RunWorkerAsync()
    End Sub
    Private Sub bwGetUsers_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Dim RENTETORService As RENTETORWebService.RENTETORSoapClient = New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
            RENTETORService.RequestLoggedInUsers()
            RENTETORService.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the id from UserInfo only while UserID is still 0, and goes through the property so
    ''' the crash reporter is updated too. UserInfo must already be set.
    ''' </summary>
    Public Sub GetUserID()
        If UserID = 0 Then
            UserID = GlobalFunctions.UserInfo.id
        End If
    End Sub

    ''' <summary>
    ''' Reads the browsers registered under StartMenuInternet, trying the 32-bit registry view first
    ''' and falling back to the native one. For each entry the default value gives the name,
    ''' shell\open\command the executable and DefaultIcon the icon, with quote characters removed.
    ''' The sorted result is appended to browsers, which is not cleared, so a second call adds the
    ''' entries again.
    ''' </summary>
    Public Sub GetCompatibleWebBrowsers()

        Dim browsersList As System.Collections.Generic.List(Of Browser) = New List(Of Browser)
        Dim tmpBrowser As Browser
        Dim namesKey As Microsoft.Win32.RegistryKey
        Dim exePathKey As Microsoft.Win32.RegistryKey
        Dim iconPathKey As Microsoft.Win32.RegistryKey
        Dim commandKey As Microsoft.Win32.RegistryKey

        namesKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\Clients\StartMenuInternet")
        If namesKey Is Nothing Then
            namesKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Clients\StartMenuInternet")
        End If

        Dim browserNames As String() = namesKey.GetSubKeyNames()
        For i As Integer = 0 To browserNames.Length - 1
            tmpBrowser = New Browser
            exePathKey = namesKey.OpenSubKey(browserNames(i))
            tmpBrowser.Name = DirectCast(exePathKey.GetValue(Nothing), String)
            tmpBrowser.Name = IIf(String.IsNullOrEmpty(tmpBrowser.Name), "", tmpBrowser.Name).Replace("""", "")
            commandKey = exePathKey.OpenSubKey("shell\open\command")
            If Not IsNothing(commandKey) Then
                tmpBrowser.ExePath = DirectCast(commandKey.GetValue(Nothing), String)
                tmpBrowser.ExePath = IIf(String.IsNullOrEmpty(tmpBrowser.ExePath), "", tmpBrowser.ExePath).Replace("""", "")
                commandKey.Close()
            End If
            iconPathKey = exePathKey.OpenSubKey("DefaultIcon")
            If Not IsNothing(iconPathKey) Then
                tmpBrowser.IconPath = DirectCast(iconPathKey.GetValue(Nothing), String)
                tmpBrowser.IconPath = IIf(String.IsNullOrEmpty(tmpBrowser.IconPath), "", tmpBrowser.IconPath).Replace("""", "")
                iconPathKey.Close()
            End If
            exePathKey.Close()

            'check if it's installed
            Dim IsInstalled As Boolean = True
            If String.IsNullOrEmpty(tmpBrowser.ExePath) Then
                IsInstalled = False
            Else
                Try
                    If Not File.Exists(tmpBrowser.ExePath) Then
                        IsInstalled = False
                    End If
                Catch ex As Exception
                    IsInstalled = False
                End Try
            End If
            If IsInstalled Then
                browsersList.Add(tmpBrowser)
            End If

        Next
        namesKey.Close()

        'SORT
        browsersList.Sort(New browsersComparer)
        For ii As Integer = 0 To browsersList.Count - 1
            browsers.Add(browsersList(ii))
        Next

    End Sub
    Private WithEvents bw As BackgroundWorker
    ''' <summary>
    ''' Fetches the current user's POI list names; on an exception the GoTo retries once, and a
    ''' second failure leaves the data empty. Empty or missing data falls back to three built-in
    ''' names.
    ''' </summary>
    Public Sub GetPoiListNames()
        Dim PoiListNamesData As String()
        Dim Service As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")

        'TRY TWICE
        Dim CallCount As Integer = 0
LTryAgain:
        Try
            CallCount += 1
            PoiListNamesData = Service.GetAllPoiImageListNames(UserID)
        Catch ex As Exception
            If CallCount = 1 Then GoTo LTryAgain
        End Try
        ' Close can throw when the channel is faulted, so Abort releases it instead.
        Try
            Service.Close()
        Catch ex As Exception
            Service.Abort()
        End Try

        If IsNothing(PoiListNamesData) OrElse PoiListNamesData.Length = 0 Then
            PoiListNamesData = {"Default1", "Default2", "Default3"}
        End If

        ' Rebuilds PoiLists from scratch; each entry starts empty and is filled later by
        ' LoadPoiList.
        PoiLists.Clear()

        Dim n As String
        For Each n In PoiListNamesData
            PoiLists.Add(New PoiList(n))
            ' Names starting with "default" in any case are marked read-only, which is how
            ' bw_DoWork decides to use the built-in list endpoints instead of the per-user one.
            If n.ToLower.StartsWith("default") Then
                PoiLists(PoiLists.Count - 1).IsReadOnly = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' Ensures the list is filled, then calls Callback on the UI dispatcher. A list that already
    ''' has items, or a missing list, calls back at once on the calling thread without loading.
    ''' </summary>
    Public Sub LoadPoiList(ByVal PoiListToLoad As PoiList, ByVal Callback As System.Action)
        If IsNothing(PoiListToLoad) Then
            MsgBox("GlobalFunctions.LoadPoiList.PoiListToLoad = NULL!")
        End If

        If IsNothing(PoiListToLoad) OrElse PoiListToLoad.Count > 0 Then
            Application.Current.Dispatcher.Invoke(Callback)
            Return
        End If

        Dim poiWorker As New BackgroundWorker()
        AddHandler poiWorker.DoWork, AddressOf bw_DoWork
        AddHandler poiWorker.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        ' RunWorkerCompleted handlers run in the order they were added: bw_RunWorkerCompleted
        ' calls back after success, and this lambda calls back after a failure, so the caller
        ' resumes in both cases.
        AddHandler poiWorker.RunWorkerCompleted, Sub(s, ev) If ev.Error IsNot Nothing Then Application.Current.Dispatcher.Invoke(Callback)
        poiWorker.RunWorkerAsync(New Object() {PoiListToLoad, Callback})
    End Sub


    ''' <summary>
    ''' Runs on the worker thread and only fetches and parses; the POI objects are built in
    ''' bw_RunWorkerCompleted on the UI thread. A read-only list whose name is not default1,
    ''' default2 or default3 leaves RENTETORData as Nothing, so reading XmlData throws and the
    ''' failure reaches RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork
        Dim arg0 As PoiList = e.Argument(0)
        Dim Service As New RENTETORWebService.RENTETORSoapClient("RENTETORSoap")
        Dim RENTETORData As RENTETORWebService.PoiImageListData = Nothing
        If Not arg0.IsReadOnly Then
            RENTETORData = Service.GetUserPoiListByName(UserID, arg0.Name)
        Else
            If arg0.Name.ToLower = "default1" Then
                RENTETORData = Service.GetDefaultPoiImageListOneEx()
            ElseIf arg0.Name.ToLower = "default2" Then
                RENTETORData = Service.GetDefaultPoiImageListTwoEx()
            ElseIf arg0.Name.ToLower = "default3" Then
                RENTETORData = Service.GetDefaultPoiImageListThreeEx()
            End If
        End If

        Service.Close()
        Dim xdoc As New XmlDocument()
        ' With no resolver, loading the XML does not fetch external resources it references.
        xdoc.XmlResolver = Nothing
        xdoc.LoadXml(RENTETORData.XmlData)
        Dim cName As String = xdoc.SelectSingleNode("//poiCategories").Attributes.ItemOf("name").Value
        Dim baseUrl As String = "http://content.example" & RENTETORData.UrlPath
        Dim nodeList As XmlNodeList = xdoc.SelectNodes("//category")

        ' Result layout read by bw_RunWorkerCompleted: 0 is the image base URL, 1 the category
        ' nodes, 2 the target list and 3 the callback.
        e.Result = New Object() {baseUrl, nodeList, arg0, e.Argument(1)}

    End Sub

    ''' <summary>
    ''' Fills the list on the UI thread, so the BitmapImage objects belong to that thread. A failed
    ''' load returns without adding anything; the lambda in LoadPoiList calls back instead.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted
        If e.Error IsNot Nothing Then Return
        Dim PoiList As PoiList = e.Result(2)
        Dim cName As String
        Dim nodeList As XmlNodeList
        Dim bImg As BitmapImage = New BitmapImage(New Uri("/TalroTia;component/Images/image-missing-3.png", UriKind.Relative))
        ' The first entry is always a placeholder flagged IsNull, so index 0 stands for no image
        ' and real POIs start at index 1.
        Dim p As POI = New POI(bImg, " NONE", "/TalroTia;component/Images/image-missing-3.png", "")
        p.IsNull = True
        PoiList.Add(p)
        cName = e.Result(0)
        nodeList = e.Result(1)

        Dim n As XmlNode
        ' The image URL is base URL plus file name, with any directory in imgPath dropped and the
        ' subCategory used as a folder; imgPath "icons/cafe.png" with subCategory "food" gives
        ' base & "food/cafe.png".
        For Each n In nodeList
            Dim poiImg As String = Path.GetFileName(n.Attributes.ItemOf("imgPath").Value)
            Dim subCategory As String = ""
            If Not IsNothing(n.Attributes.ItemOf("subCategory")) Then
                subCategory = n.Attributes.ItemOf("subCategory").Value
                poiImg = subCategory & "/" & poiImg
            End If
            bImg = New BitmapImage(New Uri(cName & poiImg))
            p = New POI(bImg, n.Attributes.ItemOf("name").Value, cName & poiImg, subCategory)

            PoiList.Add(p)
        Next

        PoiList.IsLoaded = True

        'call back
        Application.Current.Dispatcher.Invoke(DirectCast(e.Result(3), [Delegate]))
    End Sub


    ''' <summary>
    ''' Checks the shape of the text only: after trimming, the length must be a multiple of 4 and
    ''' the characters must be base64 letters with up to three trailing "=". For example "SGk="
    ''' passes, and "SGk" fails on length.
    ''' </summary>
    Public Function IsBase64String(ByVal s As String) As Boolean
        s = s.Trim()
        Return (s.Length Mod 4 = 0) AndAlso Regex.IsMatch(s, _
                                                          "^[a-zA-Z0-9\+/]*={0,3}$", _
                                                          RegexOptions.None)
    End Function

    ''' <summary>
    ''' BrushConverter accepts colour names and hex forms such as "#FF1E90FF"; text it cannot parse
    ''' raises an exception rather than returning Nothing.
    ''' </summary>
    Public Function ConvertToBrush(ByVal s As String) As Brush
        Dim bw As New BrushConverter
        Return TryCast(bw.ConvertFromString(s), Brush)
    End Function

    Public Function ToBrush(ByVal s As String) As Brush
        Dim bw As New BrushConverter
        Return TryCast(bw.ConvertFromString(s), Brush)
    End Function
    Public Function FromString(ByVal s As String) As Brush
        Dim bw As New BrushConverter
        Return TryCast(bw.ConvertFromString(s), Brush)
    End Function

    ''' <summary>
    ''' The extensions must include the leading dot and match exactly, since Contains compares with
    ''' the case-sensitive default; ".png" does not match "MAP.PNG".
    ''' </summary>
    Public Function GetFilesByExtensions(ByVal dir As DirectoryInfo, ByVal ParamArray extensions As String()) As IEnumerable(Of FileInfo)
        If extensions Is Nothing Then
            Return dir.EnumerateFiles()
        End If
        Dim files = dir.EnumerateFiles()
        Return files.Where(Function(f) extensions.Contains(f.Extension))
    End Function

    Public Function IsNewerThan(ByVal v1 As System.Version, ByVal CurrentVersion As System.Version) As Boolean
        If v1.Major <> CurrentVersion.Major Then
            Return v1.Major > CurrentVersion.Major
        ElseIf v1.Minor <> CurrentVersion.Minor Then
            Return v1.Minor > CurrentVersion.Minor
        ElseIf v1.Build <> CurrentVersion.Build Then
            Return v1.Build > CurrentVersion.Build
        ElseIf v1.Revision <> CurrentVersion.Revision Then
            Return v1.Revision > CurrentVersion.Revision
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the nodes of the path found by the search, or Nothing when no path exists, so
    ''' callers must check for Nothing before using the result.
    ''' </summary>
    Public Function GetPath(ByVal AE As AStar, ByVal NDepart As Node, ByVal NArrivee As Node) As Node()
        Dim PathNode() As Node = Nothing

        If AE.SearchPath(NDepart, NArrivee) Then
            PathNode = AE.PathByNodes
        End If

        Return PathNode
    End Function

    Private IsDoingEvents As Boolean = False
    ''' <summary>
    ''' Invokes an empty action synchronously at Background priority, so the dispatcher first
    ''' processes queued work of higher priority such as input, layout and rendering. The flag
    ''' blocks nested calls while one pump is in progress.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub DoEvents()
        If IsDoingEvents Then
            Console.WriteLine("**IsDoingEvents = True <<>> Skipping DoEvents()")
            Return
        End If
        IsDoingEvents = True
        Try
            Application.Current.Dispatcher.Invoke(New System.Action(Sub()
                                                                 IsDoingEvents = False
                                                             End Sub), System.Windows.Threading.DispatcherPriority.Background, Nothing)
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Averages the two points; (0,0) and (4,2) give (2,1).
    ''' </summary>
    Public Function LineMidpoint(ByVal lp1 As Point, ByVal lp2 As Point, Optional ByVal offset As Double = 0.0) As Point
        Dim p As New Point
        p.X = (lp1.X + lp2.X) / 2
        p.Y = (lp1.Y + lp2.Y) / 2

        Return p
    End Function


    ''' <summary>
    ''' Returns "" for a missing attribute, so callers can read optional XML attributes without a
    ''' null check.
    ''' </summary>
    Public Function GetXmlAttrValue(ByVal attribute As XmlAttribute)
        If IsNothing(attribute) Then Return ""
        Return attribute.Value
    End Function

    ''' <summary>
    ''' True if any department group reports a match for the value; CurrentProjectData must be
    ''' loaded first.
    ''' </summary>
    Public Function DepartmentsListContains(ByVal value As String) As Boolean
        For Each dg As DepartmentGroup In CurrentProjectData.DepartmentsList
            If dg.IsMatch(value) Then
                Return True
            End If
        Next

        Return False
    End Function
    Public Function GroupsListContains(ByVal value As String) As Boolean
        For Each dg As DepartmentGroup In CurrentProjectData.GroupsList
            If dg.IsMatch(value) Then
                Return True
            End If
        Next

        Return False
    End Function
    Public Function DepartmentGroupListToStringArray(ByVal dgList As IList(Of DepartmentGroup)) As String()
        Dim returnList As New List(Of String)
        For Each dg As DepartmentGroup In dgList
            returnList.Add(dg.Name)

        Next

        Return returnList.ToArray
    End Function


    ''' <summary>
    ''' Builds a three-point polyline for an arrowhead at Point2 pointing away from Point1. Theta is
    ''' the direction from Point2 back to Point1; both wing points step 0.6*Size along it and
    ''' 0.6*Size to either side. For Point1 (0,0), Point2 (10,0) and Size 10 the points are (4,-6),
    ''' (10,0) and (4,6).
    ''' </summary>
    Public Function CreateArrowAsDash(ByVal Point1 As Point, ByVal Point2 As Point, ByVal Size As Double) As PointCollection
        Dim L = Point1.X
        Dim T = Point1.Y
        Dim R = Point2.X
        Dim B = Point2.Y
        Dim Theta As Double
        Dim DeltaY As Double
        Dim DeltaX As Double
        Dim ArrowWing As Double
        Dim Altitude As Double

        Altitude = Size * 0.6
        ArrowWing = Size * 0.6
        Theta = Math.Atan2(T - B, L - R)
        DeltaY = Math.Sin(Theta)
        DeltaX = Math.Cos(Theta)

        Dim A As New Point(R, B)
        Dim P1 As New Point(R + (Altitude * DeltaX - ArrowWing * DeltaY), B + (Altitude * DeltaY + ArrowWing * DeltaX))
        Dim P2 As New Point(R + (Altitude * DeltaX + ArrowWing * DeltaY), B - (ArrowWing * DeltaX - Altitude * DeltaY))

        Dim Points As New System.Windows.Media.PointCollection
        Points.Add(P1)
        Points.Add(A)
        Points.Add(P2)


        Return Points
    End Function
    ''' <summary>
    ''' Euclidean distance; (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function DistanceBetween(ByVal P1 As Point, ByVal P2 As Point) As Double
        Return Math.Sqrt(((P1.X - P2.X) * (P1.X - P2.X)) + ((P1.Y - P2.Y) * (P1.Y - P2.Y)))
    End Function
    ''' <summary>
    ''' Decodes UTF-8 base64 text and returns the input unchanged when it is empty, fails
    ''' IsBase64String or cannot be decoded, so values that were never encoded pass through.
    ''' base64_encode("Hi") gives "SGk=", which this turns back into "Hi".
    ''' </summary>
    Public Function base64_decode(ByVal input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return input
            If Not IsBase64String(input) Then Return input
            Dim ba As Byte() = Convert.FromBase64String(input)
            Dim s As String = System.Text.Encoding.UTF8.GetString(ba)
            Return s
        Catch ex As Exception
            Return input
        End Try
    End Function
    Public Function base64_encode(ByVal input As String) As String
        If String.IsNullOrEmpty(input) Then Return input
        Dim encoding As New System.Text.UTF8Encoding()

        Dim chars As Byte() = encoding.GetBytes(input)
        Dim base64 As String = Convert.ToBase64String(chars)
        Return base64
    End Function


    Public Class LoggedInUser
        Public UserID As Integer = 0
        Public IsLoggedIn As Boolean = False
        Public Sub New()

        End Sub
        Public Sub New(ByVal _UserID As Integer, ByVal _IsLoggedIn As Boolean)
            Me.UserID = _UserID
            Me.IsLoggedIn = _IsLoggedIn
        End Sub
    End Class

    ''' <summary>
    ''' Keeps each building's own entrance list in step with the global collection. Only Add and
    ''' Remove are mirrored, so Clear, Replace or Move on BuildingEntrances leaves the buildings'
    ''' lists unchanged.
    ''' </summary>
    Private Sub BuildingEntrances_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles BuildingEntrances.CollectionChanged
        If e.Action = NotifyCollectionChangedAction.Add Then
            For Each bldgEntr As BuildingEntrance In e.NewItems
                bldgEntr.Building.BuildingEntrances.Add(bldgEntr)
            Next
        ElseIf e.Action = NotifyCollectionChangedAction.Remove Then
            For Each bldgEntr As BuildingEntrance In e.OldItems
                bldgEntr.Building.BuildingEntrances.Remove(bldgEntr)
            Next
        End If
    End Sub

End Module
