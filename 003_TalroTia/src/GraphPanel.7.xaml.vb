' Binds a WPF user control to its XAML markup and exposes the named elements declared there as
' fields. InitializeComponent loads the markup at most once. While loading, the XAML reader calls
' Connect with a numbered id for each named element, and Connect casts that object to the expected
' type and stores it in the matching field. _CreateDelegate lets the loader attach handlers
' declared in markup to methods of this instance by name. The delegate types declare the
' signatures for undo and redo flags, save state, map image and zoom notifications.
Imports System.Windows.Ink, System.IO, System.Windows.Media, System.Windows.Interop, System.Threading.Tasks, System.Windows.Threading, Ookii.Dialogs.Wpf, _
    System.Xml, System.Globalization

Imports WPFExtensions.Controls

Partial Public Class GraphPanel
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Both flags arrive in one call, so a listener can update its undo and redo state together.
    ''' </summary>
    Public Delegate Sub EnableDisableUndoRedoFeatureEventHandler(ByVal CanUndo As Boolean, ByVal CanRedo As Boolean)
    Public Delegate Sub IsSavedChangedEventHandler(ByVal IsSaved As Boolean)
    Public Delegate Sub MapImageChangedEventHandler()
    Public Delegate Sub ZoomChangedEventHandler(ByVal NewValue As Double)

    ''' <summary>
    ''' Set before LoadComponent runs, so a second call to InitializeComponent returns at once
    ''' instead of loading the markup again and re-running Connect.
    ''' </summary>
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/TalroTia;component/controls/graphpanel.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' The delegate is bound to this instance, so handler must name a GraphPanel method whose
        ' signature matches delegateType; otherwise CreateDelegate throws instead of returning.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
    
    ''' <summary>
    ''' Ids follow the order of the named elements in graphpanel.xaml, so adding, removing or
    ''' reordering elements there changes which id maps to which field. Each cast throws
    ''' InvalidCastException if an element's type no longer matches its field.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Each branch returns right after its assignment, so one call sets at most one field.
        If (connectionId = 1) Then
            ' Id 1 is the markup's root element, which is this control itself, cast back to
            ' GraphPanel.
            Me.root = CType(target,TalroTia.GraphPanel)
            Return
        End If
        If (connectionId = 2) Then
            Me.GraphPanel_1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.ImageMap = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 4) Then
            Me.ScrollViewer1 = CType(target,TalroTia.ScrollViewerEx)
            Return
        End If
        If (connectionId = 5) Then
            Me.VertScrollGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 6) Then
            Me.ScrollViewer2 = CType(target,TalroTia.ScrollViewerEx)
            Return
        End If
        If (connectionId = 7) Then
            Me.HorScrollGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 8) Then
            Me.MyBusyIndicator = CType(target,Xceed.Wpf.Toolkit.BusyIndicator)
            Return
        End If
        If (connectionId = 9) Then
            Me.lblBusyIsects = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            Me.lblBusyLoading = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 11) Then
            Me.ZoomControl1 = CType(target,WPFExtensions.Controls.ZoomControl)
            Return
        End If
        If (connectionId = 12) Then
            Me.ImageBorder = CType(target,System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 13) Then
            Me.ZoomControlContentBase = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 14) Then
            Me.ArcsPanel = CType(target,TalroTia.CanvasEx)
            Return
        End If
        If (connectionId = 15) Then
            Me.NodesPanel = CType(target,TalroTia.CanvasEx)
            Return
        End If
        If (connectionId = 16) Then
            Me.NodeIconsPanel = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 17) Then
            Me.TempPanel = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 18) Then
            Me.PathPanel = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 19) Then
            Me.FlagsPanel = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 20) Then
            Me.imgStartFlag = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 21) Then
            Me.imgEndFlag = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 22) Then
            Me.Border_SelectBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 23) Then
            Me.Border_EraserBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 24) Then
            Me.TglBtnRouteTest = CType(target,System.Windows.Controls.Primitives.ToggleButton)
            Return
        End If
        If (connectionId = 25) Then
            Me.Button1 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 26) Then
            Me.Button2 = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Reached only for an id outside 1 to 26; it sets the load flag without assigning any
        ' field.
        Me._contentLoaded = true
    End Sub
End Class
