' Holds the application-wide state and shared helpers: the current user, project and selection,
' display and tool settings, point-of-interest lists, detected browsers and building entrances,
' together with conversion, geometry and collection utilities. Several property setters have side
' effects. UserID and PID forward each new value to the crash reporter, changing the selected
' building raises an event through GlobalEventThingy, and switching the messenger flag off starts
' the alternate messenger request. Service work goes through ManagerApiSoapClient instances
' created per call on BackgroundWorker threads. Point-of-interest loading runs in order:
' GetPoiListNames fills PoiLists, then LoadPoiList fetches one list's XML on a worker, and the
' completion handler builds the entries and invokes the caller's callback on the dispatcher.
Imports SynoRia.RENTETORWebService
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Xceed.Wpf.AvalonDock.Layout
Imports Odyssey.Controls
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media


Module GlobalFunctions

    ''' <summary>
    ''' Pairs a user ID with a login flag; the parameterless constructor leaves the defaults 0 and
    ''' False.
    ''' </summary>
    Public Class LoggedInUser
        Public UserID As Integer = 0
        Public IsLoggedIn As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(_UserID As Integer, _IsLoggedIn As Boolean)
            UserID = _UserID
            IsLoggedIn = _IsLoggedIn
        End Sub

    End Class

    Public DoLimitToAccessibleRoutes As Boolean = False

    Private _IsMessengerServiceWorking As Boolean = True

    Property IsMessengerServiceWorking As Boolean
        Get
            Return _IsMessengerServiceWorking
        End Get
        Set(value As Boolean)
            ' Only a real change does anything, so assigning False repeatedly starts the alternate
            ' messenger request once; switching back to True calls nothing.
            If _IsMessengerServiceWorking <> value Then
                _IsMessengerServiceWorking = value
                If Not _IsMessengerServiceWorking Then
                    HomeWindow2.Instance.DoInitialAltMessengerServiceRequest()
                End If
            End If
        End Set
    End Property

    Public TmpCount As Integer = 0

    Public UserInfo As UserInfo = Nothing

    Public DoMonitorBuildingFloorChanges As Boolean = False
    Public MessengerService As MessengerServices
    Public tmpFrmBase As HomeWindow2
    Public SelectedProjectName As String = ""
    Public GlobalDisplaySettings As DisplaySettings = New DisplaySettings()

    ''' <summary>
    ''' The default display settings are JSON with HTML entities in place of quotes;
    ''' ApplyDisplaySettingsDefaults decodes this field in place before deserializing it, and a
    ''' second decode finds no entities left and leaves the JSON unchanged.
    ''' </summary>
    Private DefaultDisplaySettings As String = "{&quot;NodeVisibility&quot;:0,&quot;ArcVisibility&quot;:0,&quot;Mode&quot;:2,&quot;FlagSize&quot;:{&quot;Name&quot;:&quot;Medium&quot;,&quot;Size&quot;:48.0,&quot;Selected&quot;:true},&quot;FlagSizes&quot;:[{&quot;Name&quot;:&quot;XX-Small&quot;,&quot;Size&quot;:16.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;X-Small&quot;,&quot;Size&quot;:24.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;Small&quot;,&quot;Size&quot;:32.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;Medium&quot;,&quot;Size&quot;:48.0,&quot;Selected&quot;:true},{&quot;Name&quot;:&quot;Large&quot;,&quot;Size&quot;:64.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;X-Large&quot;,&quot;Size&quot;:128.0,&quot;Selected&quot;:false},{&quot;Name&quot;:&quot;XX-Large&quot;,&quot;Size&quot;:256.0,&quot;Selected&quot;:false}],&quot;IsNodePopupOpen&quot;:false,&quot;PathColorBrush&quot;:&quot;#FFFFFF00&quot;,&quot;PathBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;RouteColor&quot;:&quot;#CF00DAEB&quot;,&quot;RouteBorderColor&quot;:&quot;#FF000000&quot;,&quot;NodeFillColorBrush&quot;:&quot;#A7C0C0C0&quot;,&quot;NodeHighlightFillColorBrush&quot;:&quot;#FF00FF00&quot;,&quot;PathWidth&quot;:5.0,&quot;PathArrowHeadSize&quot;:&quot;10,10&quot;,&quot;PathEndCapPosition&quot;:1,&quot;RouteWidth&quot;:10.0,&quot;PathShowStreetNames&quot;:false,&quot;PathShowEndCap&quot;:false,&quot;PathAllowDiagEdge&quot;:true,&quot;PathAutoIsect&quot;:true,&quot;NodeSize&quot;:15.0,&quot;NodeBorderThickness&quot;:1.0,&quot;NodeBorderVisible&quot;:true,&quot;IsAChildWindowOpen&quot;:false,&quot;ForceHideNodeIcons&quot;:false,&quot;NodeIconVisible&quot;:true,&quot;NodeBorderColor&quot;:&quot;#FF000000&quot;,&quot;NodeBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;StarVisible&quot;:true,&quot;ForceHideStars&quot;:false,&quot;StarFillColorBrush&quot;:&quot;#FF1E90FF&quot;,&quot;StarBorderColorBrush&quot;:&quot;#FF000000&quot;,&quot;StarBorderVisible&quot;:true}"

    Public GlobalToolSettings As ToolSettings = New ToolSettings()
    Private _NodeArcContextMenusEnabled As Boolean = False
    Property NodeArcContextMenusEnabled As Boolean
        Get
            Return _NodeArcContextMenusEnabled
        End Get
        Set(value As Boolean)
            _NodeArcContextMenusEnabled = value
        End Set
    End Property

    Public EllipseExCount As Integer = 0
    ''' <summary>
    ''' The folder of the running assembly; DefaultMapImagesDir ends with a backslash so file names
    ''' can be appended directly.
    ''' </summary>
    Public AppDirectory As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

    Public DefaultMapImagesDir As String = AppDirectory & "\Images\"

    ''' <summary>
    ''' Filled by GetCompatibleWebBrowsers, which appends without clearing, so a second call adds
    ''' every browser again.
    ''' </summary>
    Public browsers As New ObservableCollection(Of Browser)()

    Public GlobalImageNotFoundRenderSource As Grid

    Public GlobalEventThingy As GlobalEvents = New GlobalEvents()

    Public CurrentProjectData As ProjectData

    ''' <summary>
    ''' Rebuilt by GetPoiListNames; each list's entries are fetched only when LoadPoiList is called
    ''' for it.
    ''' </summary>
    Public PoiLists As New ObservableCollection(Of PoiList)()
    Public ActivePoiListChanged As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so that BuildingEntrances_CollectionChanged mirrors adds and removes
    ''' into each entrance's own building.
    ''' </summary>
    Public WithEvents BuildingEntrances As New ObservableCollection(Of BuildingEntrance)()
    Public IsRestoringFromCrash As Boolean = False

    Public ForceClosedFloor As FloorToolBoxItem = Nothing
    Public ForceClosedCampus As CampusMapToolBoxItem = Nothing

    Public PushMessagesQueue As New Queue(Of String)()
    Public IsLoadingUpdatedFloor As Boolean = False
    ''' <summary>
    ''' New String(-1) {} is an empty array rather than Nothing, so code can read its Length without
    ''' a null check.
    ''' </summary>
    Public CommandLineArgs As String() = New String(-1) {}

    Public TrialEndDate As DateTime = DateTime.MinValue

    Private _UserID As Integer = 0

    ''' <summary>
    ''' Every assignment, even of the same value, also tags crash reports with the new owner ID.
    ''' </summary>
    Public Property UserID As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            _UserID = value
            CrashReporting.CrashReporter.SetOwnerID(_UserID)
        End Set
    End Property

    Private _PID As Integer = 0

    ''' <summary>
    ''' Every assignment also tags crash reports with the new project ID.
    ''' </summary>
    Public Property PID As Integer
        Get
            Return _PID
        End Get
        Set(value As Integer)
            _PID = value
            CrashReporting.CrashReporter.SetProjectID(_PID)
        End Set
    End Property

    Private _ProjectUniqueId As String = 0

    Public Property ProjectUniqueId As String
        Get
            Return _ProjectUniqueId
        End Get
        Set(value As String)
            _ProjectUniqueId = value
        End Set
    End Property

    Private _CurrentlySelectedBuilding As BuildingToolBoxItem

    Public Property CurrentlySelectedBuilding As BuildingToolBoxItem
        Get
            Return _CurrentlySelectedBuilding
        End Get

        Set(value As BuildingToolBoxItem)
            ' The comparison is by reference, so the changed event fires only when a different
            ' object, or Nothing in place of an object, is assigned.
            If _CurrentlySelectedBuilding IsNot value Then
                _CurrentlySelectedBuilding = value
                GlobalEventThingy.Raise_CurrentlySelectedBuildingChanged()
            End If
        End Set
    End Property

    Private _CurrentlySelectedFloor As FloorToolBoxItem

    ''' <summary>
    ''' Unlike CurrentlySelectedBuilding, assigning the floor raises no change event.
    ''' </summary>
    Public Property CurrentlySelectedFloor As FloorToolBoxItem
        Get
            Return _CurrentlySelectedFloor
        End Get
        Set(value As FloorToolBoxItem)
            _CurrentlySelectedFloor = value
        End Set
    End Property

    Private _ToolBoxCursorHelper As ToolBoxCursor = New ToolBoxCursor()

    Public Property ToolBoxCursorHelper As ToolBoxCursor
        Get
            Return _ToolBoxCursorHelper
        End Get
        Set(value As ToolBoxCursor)
            _ToolBoxCursorHelper = value
        End Set
    End Property

    ''' <summary>
    ''' Win32 calls that confine the cursor to a screen rectangle or read the current one;
    ''' RectStruct is passed by reference and must match the native RECT layout.
    ''' </summary>
    Declare Auto Function ClipCursor Lib "user32.dll" (ByRef rcClip As RectStruct) As Boolean
    Declare Auto Function GetClipCursor Lib "user32.dll" (ByRef rcClip As RectStruct) As Boolean

    ''' <summary>
    ''' File-dialog filter in "description|patterns" form, with patterns separated by semicolons.
    ''' </summary>
    Public OpenFileDialogFilter_Images As String = "Image Files (*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG;*.DIB;*.JPE;*.TIF;*.TIFF)|*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG;*.DIB;*.JPE;*.TIF;*.TIFF"

    Public IsOpenFileDialogOpen As Boolean = False ' This flag is set when user is prompted for a file path/name

    Public LoggedInUsers As New List(Of Integer)

    ''' <summary>
    ''' Runs only once UserInfo holds a positive id. The login state goes out twice: through a
    ''' fire-and-forget SOAP call on a worker, and directly through AltMsgService on the calling
    ''' thread. The project ID is sent only while logged in with PID &gt; 0. For user 7 in project
    ''' 12 that is "7","True","12"; logging out sends "7","False","".
    ''' </summary>
    Public Sub PushLoggedInUser(IsLoggedIn As Boolean)
        If Not IsNothing(UserInfo) AndAlso UserInfo.id > 0 Then
            Dim bwPushUser As New BackgroundWorker()
            AddHandler bwPushUser.DoWork, AddressOf bwPushUser_DoWork
            ' The argument array order, id then flag, must match the indices read in
            ' bwPushUser_DoWork.
            bwPushUser.RunWorkerAsync(New Object() {UserInfo.id, IsLoggedIn})
            HomeWindow2.Instance.AltMsgService.UpdateLoggedInUserRecord(CStr(UserInfo.id), CStr(IsLoggedIn), CStr(IIf(IsLoggedIn, IIf(PID > 0, PID, ""), "")))
        End If
    End Sub

    ''' <summary>
    ''' Builds its own client from the endpoint configuration named "ManagerApiSoap"; any exception,
    ''' including one from Close, is swallowed, so the push is best effort.
    ''' </summary>
    Private Sub bwPushUser_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Dim ws As New ManagerApiSoapClient("ManagerApiSoap")
            ws.PushLoggedInUser(e.Argument(0), e.Argument(1))
            ws.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only triggers the service call on a worker; nothing here reads a reply or updates
    ''' LoggedInUsers.
    ''' </summary>
    Public Sub RequestLoggedInUsers()
        Dim bwPushUser As New BackgroundWorker()
        AddHandler bwPushUser.DoWork, AddressOf bwGetUsers_DoWork
        bwPushUser.RunWorkerAsync()
    End Sub

    Private Sub bwGetUsers_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Dim ws As New ManagerApiSoapClient("ManagerApiSoap")
            ws.RequestLoggedInUsers()
            ws.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills UserID only while it is still 0, and in that case UserInfo must already be set; the
    ''' assignment goes through the property, so the crash reporter is updated too.
    ''' </summary>
    Public Sub GetUserID()
        If (UserID = 0) Then
            UserID = UserInfo.id
        End If
    End Sub

    ''' <summary>
    ''' Builds the browser list from the StartMenuInternet registry entries, trying the 32-bit
    ''' WOW6432Node view first and the native key only if that is missing. From each subkey it reads
    ''' the default name, the shell\open\command path and the DefaultIcon path. It keeps only
    ''' entries whose executable exists, sorts them with browsersComparer, and appends them to
    ''' browsers.
    ''' </summary>
    Public Sub GetCompatibleWebBrowsers()
        Dim TmpBrowsers As New List(Of Browser)()

        Dim machineKey As Microsoft.Win32.RegistryKey

        machineKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\Clients\StartMenuInternet")

        If machineKey Is Nothing Then
            machineKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Clients\StartMenuInternet")
        End If

        ' get all list of app name
        Dim browsersInstallKeys As String() = machineKey.GetSubKeyNames()
        ' cycle through all apps
        For i As Integer = 0 To browsersInstallKeys.Length - 1
            Dim browser As New Browser

            ' open the app key
            Dim browserKey As Microsoft.Win32.RegistryKey = machineKey.OpenSubKey(browsersInstallKeys(i))
            ' get the app name
            browser.Name = DirectCast(browserKey.GetValue(Nothing), String)

            ' IIf turns a missing value into "" so Replace can run; Chr(34) strips double quotes,
            ' so a quoted path becomes bare, while a command that also carries arguments stays
            ' path plus arguments and fails the File.Exists test below.
            browser.Name = IIf(String.IsNullOrEmpty(browser.Name), "", browser.Name).Replace(Chr(34), "")

            ' get the executable path.  Typically, this path is the "shell\open\command" key default value, without the " " 
            ' http://stackoverflow.com/questions/28277611/how-to-find-brave-browser-installed-path-using-vb-net
            Dim browserShellKey As Microsoft.Win32.RegistryKey = browserKey.OpenSubKey("shell\open\command")
            If Not IsNothing(browserShellKey) Then
                browser.ExePath = DirectCast(browserShellKey.GetValue(Nothing), String)
                browser.ExePath = IIf(String.IsNullOrEmpty(browser.ExePath), "", browser.ExePath).Replace(Chr(34), "")
                browserShellKey.Close()
            End If

            Dim defaultIconKey As Microsoft.Win32.RegistryKey = browserKey.OpenSubKey("DefaultIcon")
            If Not IsNothing(defaultIconKey) Then
                browser.IconPath = DirectCast(defaultIconKey.GetValue(Nothing), String)
                browser.IconPath = IIf(String.IsNullOrEmpty(browser.IconPath), "", browser.IconPath).Replace(Chr(34), "")
                defaultIconKey.Close()
            End If
            browserKey.Close()

            ' Check for problem browsers
            Dim ok As Boolean = True

            ' An empty path, a missing file or a path that makes File.Exists throw all exclude the
            ' browser.
            If String.IsNullOrEmpty(browser.ExePath) Then
                ok = False
            Else
                Try
                    If Not IO.File.Exists(browser.ExePath) Then
                        ok = False
                    End If
                Catch ex2 As Exception
                    ok = False
                End Try
            End If

            If ok Then
                TmpBrowsers.Add(browser)
            End If

        Next i
        machineKey.Close()

        ' Sorting happens before appending, so browsers receives the new entries in comparer
        ' order.
        TmpBrowsers.Sort(New browsersComparer())

        For J = 0 To TmpBrowsers.Count - 1
            browsers.Add(TmpBrowsers(J))
        Next

    End Sub

    ''' <summary>
    ''' bw_DoWork and bw_RunWorkerCompleted are declared to handle this field's events; LoadPoiList
    ''' also attaches them to a new worker for each load.
    ''' </summary>
    Private WithEvents bw As BackgroundWorker
    ''' <summary>
    ''' Runs synchronously on the caller's thread; DontDoIt returns at once and leaves PoiLists
    ''' untouched.
    ''' </summary>
    Public Sub GetPoiListNames(Optional ByVal DontDoIt As Boolean = False)

        If DontDoIt Then
            Return
        End If

        Dim ws As New ManagerApiSoapClient("ManagerApiSoap")

        Dim PoiListNames() As String = Nothing

        Dim count = 0
        ' A failure on the first pass loops once more. A second failure reaches Exit Do with
        ' PoiListNames still Nothing, and a success exits on the first pass.
        Do
            Try
                count += 1
                PoiListNames = ws.GetAllPoiImageListNames(UserID)
            Catch ex As Exception
                If count = 1 Then
                    Continue Do
                End If
            End Try
            Exit Do
        Loop
        ' Close can throw on a faulted channel; Abort tears it down instead.
        Try
            ws.Close()
        Catch
            ws.Abort()
        End Try

        ' With no names, or with both attempts failed, the three built-in default lists are used.
        If IsNothing(PoiListNames) OrElse PoiListNames.Length = 0 Then
            PoiListNames = {"Default1", "Default2", "Default3"}
        End If

        PoiLists.Clear()

        For Each listname In PoiListNames
            PoiLists.Add(New PoiList(listname))
            ' Any name starting with "default", in any case, is marked read-only; bw_DoWork uses
            ' that flag to pick the default-list service calls over the per-user lookup.
            If (listname.ToLower.StartsWith("default")) Then
                PoiLists(PoiLists.Count - 1).IsReadOnly = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' A list that is Nothing or already has entries skips loading and gets its callback at once;
    ''' any loaded list is non-empty because the completion handler always adds the "NONE" entry
    ''' first.
    ''' </summary>
    Public Sub LoadPoiList(PoiListToLoad As PoiList, Callback As System.Action)

        If (IsNothing(PoiListToLoad)) Then
            ' After the message box, execution still falls through to the early callback below.
            MsgBox("GlobalFunctions.LoadPoiList.PoiListToLoad = NULL!")
        End If

        If IsNothing(PoiListToLoad) OrElse PoiListToLoad.Count > 0 Then
            ' Dispatcher.Invoke is synchronous, so when called from the UI thread the callback
            ' runs before LoadPoiList returns.
            Application.Current.Dispatcher.Invoke(Callback)
            Return
        End If

        ' Each load gets its own worker, with bw_DoWork and bw_RunWorkerCompleted attached to it.
        Dim worker As New BackgroundWorker()
        AddHandler worker.DoWork, AddressOf bw_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        ' Index 0 carries the list and index 1 the callback, which bw_DoWork passes on as index 3
        ' of its result.
        worker.RunWorkerAsync({PoiListToLoad, Callback})

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. User lists are fetched by user ID and name, and read-only lists
    ''' map default1, default2 or default3 to their own calls. Any other read-only name leaves pil
    ''' Nothing, so reading XmlData throws and the load counts as failed.
    ''' </summary>
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw.DoWork

        Dim PoiList As PoiList = e.Argument(0)

        Dim ws As New ManagerApiSoapClient("ManagerApiSoap")

        Try
            Dim pil As PoiImageListData = Nothing

            If Not PoiList.IsReadOnly Then
                pil = ws.GetUserPoiListByName(UserID, PoiList.Name)
            Else
                If (PoiList.Name.ToLower() = "default1") Then
                    pil = ws.GetDefaultPoiImageListOneEx()
                ElseIf (PoiList.Name.ToLower() = "default2") Then
                    pil = ws.GetDefaultPoiImageListTwoEx()
                ElseIf (PoiList.Name.ToLower() = "default3") Then
                    pil = ws.GetDefaultPoiImageListThreeEx()
                End If
            End If

            Dim xmlDoc = New System.Xml.XmlDocument
            ' With no resolver, external DTDs and entities in the returned XML are not fetched.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(pil.XmlData)

            ' A missing poiCategories element or name attribute throws here, drops to the Catch
            ' and yields the failure result.
            Dim categoryset = xmlDoc.SelectSingleNode("//poiCategories").Attributes("name").Value
            ' Image URLs are later formed by plain concatenation of this base and each image path,
            ' so UrlPath must supply any separator between them.
            Dim basepath = "http://api.poiserver.example" & pil.UrlPath
            Dim nodes = xmlDoc.SelectNodes("//category")

            ' Result layout: 0 base path, 1 category nodes, 2 list, 3 callback; the failure branch
            ' sets 0 and 1 to Nothing so the completion handler can test index 1.
            e.Result = {basepath, nodes, PoiList, e.Argument(1)}
        Catch ex As Exception
            e.Result = {Nothing, Nothing, PoiList, e.Argument(1)}
        Finally
            Try
                ws.Close()
            Catch
                ws.Abort()
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' On failure only the callback runs: the list stays empty and IsLoaded unchanged, so a later
    ''' LoadPoiList call tries again.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw.RunWorkerCompleted

        Dim PoiList As PoiList = e.Result(2)

        If IsNothing(e.Result(1)) Then
            Application.Current.Dispatcher.Invoke(e.Result(3))
            Return
        End If

        ' A placeholder "NONE" entry using the packaged missing-image resource, flagged IsNull,
        ' always goes in before the categories.
        Dim _imagesource As Windows.Media.Imaging.BitmapImage = New Windows.Media.Imaging.BitmapImage(New Uri("/SynoRia;component/Images/image-missing-3.png", UriKind.Relative))
        Dim p = New POI(_imagesource, " NONE", "/SynoRia;component/Images/image-missing-3.png", "")
        p.IsNull = True
        PoiList.Add(p)

        Dim basepath As String = e.Result(0)
        Dim nodes As Xml.XmlNodeList = e.Result(1)
        Dim poiImage As Windows.Media.Imaging.BitmapImage
        For Each node As Xml.XmlNode In nodes
            ' Only the file name of imgPath is kept, and subCategory becomes its folder: imgPath
            ' "icons/food/cafe.png" with subCategory "food" gives "food/cafe.png", and without it
            ' just "cafe.png".
            Dim imgpath = System.IO.Path.GetFileName(node.Attributes("imgPath").Value)
            Dim subcat As String = ""
            If Not IsNothing(node.Attributes("subCategory")) Then
                subcat = node.Attributes("subCategory").Value
                imgpath = subcat & "/" & imgpath
            End If
            ' Each category node must carry imgPath and name attributes, because no Try surrounds
            ' these reads in this handler.
            poiImage = New Windows.Media.Imaging.BitmapImage(New Uri(basepath + imgpath))
            Dim poi As New POI(poiImage, node.Attributes("name").Value, basepath & imgpath, subcat)
            PoiList.Add(poi)
        Next

        ' Set only on the success path, after every category has been added.
        PoiList.IsLoaded = True
        Application.Current.Dispatcher.Invoke(e.Result(3))

    End Sub

    ''' <summary>
    ''' Copies the sequence into a new collection in enumeration order; the Object loop variable is
    ''' converted back to T on Add.
    ''' </summary>
    <Extension()>
    Public Function ToObservableCollection(Of T)(coll As System.Collections.Generic.IEnumerable(Of T)) As ObservableCollection(Of T)
        Dim c As ObservableCollection(Of T) = New ObservableCollection(Of T)
        For Each element As Object In coll
            c.Add(element)
        Next
        Return c
    End Function

    ''' <summary>
    ''' Trims, then requires a length divisible by 4 and only base64 characters followed by at most
    ''' three "="; "abcd" passes, "abc" fails on length, and Convert.FromBase64String may still
    ''' reject some strings that pass.
    ''' </summary>
    Public Function IsBase64String(s As String) As Boolean

        s = s.Trim()

        Return (s.Length Mod 4 = 0) AndAlso Text.RegularExpressions.Regex.IsMatch(s, "^[a-zA-Z0-9\+/]*={0,3}$", Text.RegularExpressions.RegexOptions.None)

    End Function

    ''' <summary>
    ''' BrushConverter accepts color names or hex forms such as "#FF00FF00"; an unparseable string
    ''' makes ConvertFromString throw rather than return Nothing.
    ''' </summary>
    <Extension()>
    Public Function ConvertToBrush(s As String) As Windows.Media.Brush
        Dim fromStringConverter = New Windows.Media.BrushConverter()
        Dim resultBrush = TryCast(fromStringConverter.ConvertFromString(s), Windows.Media.Brush)

        Return resultBrush
    End Function

    ''' <summary>
    ''' Same conversion as ConvertToBrush.
    ''' </summary>
    <Extension()>
    Public Function ToBrush(s As String) As Windows.Media.Brush
        Dim fromStringConverter = New Windows.Media.BrushConverter()
        Dim resultBrush = TryCast(fromStringConverter.ConvertFromString(s), Windows.Media.Brush)

        Return resultBrush
    End Function

    ''' <summary>
    ''' Same conversion as ConvertToBrush.
    ''' </summary>
    <Extension()>
    Public Function FromString(s As String) As Windows.Media.Brush
        Dim fromStringConverter = New Windows.Media.BrushConverter()
        Dim resultBrush = TryCast(fromStringConverter.ConvertFromString(s), Windows.Media.Brush)

        Return resultBrush
    End Function

    <Extension()>
    Public Function GetFilesByExtensions _
       (dir As DirectoryInfo, _
        ParamArray extensions As String()) _
                 As IEnumerable(Of FileInfo)

        ' FileInfo.Extension includes the dot and Contains compares case-sensitively, so pass
        ' ".png" rather than "png", and a ".PNG" file will not match it; calling with no
        ' extensions gives an empty array, not Nothing, so nothing matches then.
        Dim fileList As IEnumerable(Of FileInfo)
        If extensions Is Nothing Then
            fileList = dir.EnumerateFiles()
        Else
            fileList = dir.EnumerateFiles().
                Where(Function(f) extensions.Contains(f.Extension))
        End If
        Return fileList

    End Function

    ''' <summary>
    ''' True only when v1 is strictly greater by Version.CompareTo: 2.1 against 2.0 is True, and 2.0
    ''' against 2.0 is False.
    ''' </summary>
    <Extension()>
    Public Function IsNewerThan(v1 As Version, CurrentVersion As Version) As Boolean
        If (v1.CompareTo(CurrentVersion) <= 0) Then
            Dim maj = v1.Major
            Dim min = CurrentVersion.Major
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Walks the sequence once, calling the selector once per item; ties keep the earliest item
    ''' because the test is strict, so keys 3, 7, 7 return the first 7. A null source throws
    ''' ArgumentNullException and an empty one InvalidOperationException.
    ''' </summary>
    <Extension()>
    Public Function MaxObject(Of T, U As IComparable(Of U))(
source As IEnumerable(Of T),
selector As Func(Of T, U)) As T

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        Dim first As Boolean = True
        Dim maxObj As T = Nothing
        Dim maxKey As U = Nothing
        For Each item As T In source
            If first Then
                maxObj = item
                maxKey = selector(maxObj)
                first = False
            Else
                Dim currentKey As U = selector(item)
                If currentKey.CompareTo(maxKey) > 0 Then
                    maxKey = currentKey
                    maxObj = item
                End If
            End If
        Next

        If first Then
            Throw New InvalidOperationException("Sequence is empty.")
        End If

        Return maxObj
    End Function

    ''' <summary>
    ''' Returns Nothing when the search finds no route, so callers must check before using the
    ''' array.
    ''' </summary>
    Public Function GetPath(ByVal AE As AStar, ByVal NDepart As Node, ByVal NArrivee As Node) As Node()
        Dim Path As Node() = Nothing
        If (AE.SearchPath(NDepart, NArrivee)) Then
            Path = AE.PathByNodes
        End If
        Return Path
    End Function

    Private IsDoingEvents As Boolean = False

    <DebuggerStepThrough()>
    Public Sub DoEvents()
        If IsDoingEvents Then
            Return
        End If
        IsDoingEvents = True
        Try
            Application.Current.Dispatcher.Invoke(New System.Action(Sub()
                                                                 Dim Dummy = Function() As Object
                                                                                 IsDoingEvents = False
                                                                                 Return Nothing
                                                                             End Function
                                                                 Dummy()



                                                             End Sub), Windows.Threading.DispatcherPriority.Background, Nothing)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Averages the coordinates: (0,0) and (4,2) give (2,1).
    ''' </summary>
    Public Function LineMidpoint(lp1 As Point, lp2 As Point, Optional offset As Double = 0) As Point
        Return New Point(x:=(lp1.X + lp2.X) / 2, y:=(lp1.Y + lp2.Y) / 2)
    End Function

    ''' <summary>
    ''' Decodes and deserializes the defaults, then copies each readable and writable property onto
    ''' the existing GlobalDisplaySettings object, so anything bound to that instance keeps its
    ''' reference; an exception stops the copy where it occurred and is swallowed.
    ''' </summary>
    Public Sub ApplyDisplaySettingsDefaults()
        Try
            DefaultDisplaySettings = System.Web.HttpUtility.HtmlDecode(DefaultDisplaySettings)
            Dim DefaultDsplSettings = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DisplaySettings)(DefaultDisplaySettings)
            For Each prpty In GetType(DisplaySettings).GetProperties()
                If prpty.CanWrite AndAlso prpty.CanRead Then
                    Dim val = prpty.GetValue(DefaultDsplSettings, Nothing)
                    prpty.SetValue(GlobalDisplaySettings, val, Nothing)
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Strings longer than one character are compared with "true" in any case, so "True" gives True
    ''' and "yes" False. Single characters are parsed as integers, so "1" gives True and "0" False.
    ''' A single non-digit or an empty string makes Int32.Parse throw.
    ''' </summary>
    Public Function strToBool(ByVal val As String) As Boolean
        If (val.Length > 1) Then
            If (val.ToLower() = "true") Then
                Return True
            Else
                Return False
            End If
        ElseIf (Int32.Parse(val) > 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A missing attribute yields "" so optional attributes can be read without a null check.
    ''' </summary>
    Public Function GetXmlAttrValue(ByVal attribute As Xml.XmlAttribute) As Object
        If IsNothing(attribute) Then
            Return ""
        End If
        Return attribute.Value
    End Function

    ''' <summary>
    ''' CurrentProjectData must be set; an empty list returns False.
    ''' </summary>
    Public Function DepartmentsListContains(ByVal value As String) As Boolean
        For Each DeptGroup In CurrentProjectData.DepartmentsList
            If DeptGroup.IsMatch(value) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GroupsListContains(ByVal value As String) As Boolean
        For Each DeptGroup In CurrentProjectData.GroupsList
            If DeptGroup.IsMatch(value) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Names come out in list order.
    ''' </summary>
    Public Function DepartmentGroupListToStringArray(dgList As IList(Of DepartmentGroup)) As String()
        Dim list = New List(Of String)

        For Each dg In dgList
            list.Add(dg.Name)
        Next

        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Builds an open "V" arrowhead with its tip at Point2. The arms point back toward Point1, 45
    ''' degrees either side of the line, each about 0.85 x Size long. For Point1 (0,0), Point2
    ''' (10,0) and Size 10, angle is pi and a = b = 6, so the points are (4,-6), (10,0), (4,6).
    ''' </summary>
    Public Function CreateArrowAsDash(Point1 As Point, Point2 As Point, Size As Double) As PointCollection
        Dim x1 As Double = Point1.X
        Dim y1 As Double = Point1.Y
        Dim x2 As Double = Point2.X
        Dim y2 As Double = Point2.Y
        Dim a As Double = Size * 0.6
        Dim b As Double = Size * 0.6
        Dim angle As Double = Math.Atan2(y1 - y2, x1 - x2)
        Dim sinAngle As Double = Math.Sin(angle)
        Dim cosAngle As Double = Math.Cos(angle)
        Dim point3 As New Point(x2, y2)
        Dim point4 As New Point(x2 + (a * cosAngle - b * sinAngle), y2 + (a * sinAngle + b * cosAngle))
        Dim point5 As New Point(x2 + (a * cosAngle + b * sinAngle), y2 - (b * cosAngle - a * sinAngle))
        ' Add the points to the point collection
        Dim myPoints2 As New PointCollection()
        myPoints2.Add(point4)
        myPoints2.Add(point3)
        myPoints2.Add(point5)
        Return myPoints2
    End Function

    ''' <summary>
    ''' Plain Euclidean distance.
    ''' </summary>
    Public Function DistanceBetween(P1 As System.Windows.Point, P2 As System.Windows.Point) As Double
        Return Math.Sqrt(((P1.X - P2.X) * (P1.X - P2.X)) + (P1.Y - P2.Y) * (P1.Y - P2.Y))
    End Function

    ''' <summary>
    ''' Both geometries are widened with a 1-unit pen so that thin lines have area to intersect.
    ''' Each figure of the flattened intersection becomes one point at the centre of its bounds, so
    ''' two crossing lines give one point at the crossing. Overlapping collinear segments give one
    ''' point mid-overlap, and no intersection gives an empty array.
    ''' </summary>
    Public Function GetGeometryIntersectionPoints(g1 As Geometry, g2 As Geometry) As System.Windows.Point()

        Dim widenedGeometry1 As Geometry = g1.GetWidenedPathGeometry(New Pen(Brushes.Black, 1))
        Dim widenedGeometry2 As Geometry = g2.GetWidenedPathGeometry(New Pen(Brushes.Black, 1))
        Dim combinedGeometry As New CombinedGeometry(GeometryCombineMode.Intersect, widenedGeometry1, widenedGeometry2)
        Dim resultGeometry As PathGeometry = combinedGeometry.GetFlattenedPathGeometry()

        ' Add a point for each piece of intersection geometry.
        Dim i As Integer
        Dim pts(resultGeometry.Figures.Count - 1) As Windows.Point
        For i = 0 To resultGeometry.Figures.Count - 1
            Dim pg As New PathGeometry()
            pg.Figures.Add(resultGeometry.Figures(i))
            Dim bounds As Rect = pg.Bounds
            pts(i) = New Windows.Point(bounds.Left + bounds.Width / 2, bounds.Top + bounds.Height / 2)
        Next i

        Return pts

    End Function

    ''' <summary>
    ''' Returns the input unchanged when it is null or empty, fails IsBase64String, or fails to
    ''' decode; otherwise the bytes are read as UTF-8, so a plain word that happens to fit the
    ''' pattern, such as "abcd", comes back decoded.
    ''' </summary>
    Public Function base64_decode(ByVal input As String) As String
        Try
            If (String.IsNullOrEmpty(input)) Then
                Return input
            End If

            If (Not IsBase64String(input)) Then
                Return input
            End If

            Dim bytes As Byte() = Convert.FromBase64String(input)
            Return System.Text.UTF8Encoding.UTF8.GetString(bytes)
        Catch ex As Exception
            Return input
        End Try
    End Function

    ''' <summary>
    ''' Encodes as UTF-8 and then base64, the reverse of base64_decode; null or empty input is
    ''' returned as is.
    ''' </summary>
    Public Function base64_encode(input As String) As String
        If (String.IsNullOrEmpty(input)) Then
            Return input
        End If

        Dim encoding = New System.Text.UTF8Encoding()
        Dim bytes = encoding.GetBytes(input)
        Return Convert.ToBase64String(bytes)
    End Function

    ''' <summary>
    ''' Keeps each entrance's Building.BuildingEntrances in step; only Add and Remove are mirrored,
    ''' so Reset, Replace and Move leave the buildings unchanged, and an entrance whose Building is
    ''' Nothing throws here.
    ''' </summary>
    Private Sub BuildingEntrances_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles BuildingEntrances.CollectionChanged
        If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
            For Each tmpBEntrance As BuildingEntrance In e.NewItems
                tmpBEntrance.Building.BuildingEntrances.Add(tmpBEntrance)
            Next
        ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
            For Each tmpBEntrance As BuildingEntrance In e.OldItems
                tmpBEntrance.Building.BuildingEntrances.Remove(tmpBEntrance)
            Next
        End If
    End Sub
End Module
