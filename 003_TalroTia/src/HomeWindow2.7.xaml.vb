' Holds the half of the home window's partial class that keeps references to the window's named
' visual elements and loads the window's markup resource. InitializeComponent loads the component
' path "/TalroTia;component/windows/homewindow2.xaml" into this window instance. A flag makes sure
' that load runs at most once. After the load, the named elements can be reached through the
' Friend WithEvents fields. _CreateDelegate turns a handler's method name into a delegate bound to
' this window, so events declared in markup can reach instance methods.
Imports PolygonImageLib
Imports PolygonImageLib.FlexiblePolygonLib
Imports UIControls
Imports TalroTia.BasicFunctions.BasicFunctions
Imports TalroTia.HomeWindow2
Imports System.ServiceModel
Imports System.ComponentModel

Partial Public Class HomeWindow2
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Each Friend WithEvents field refers to an element named in the window's markup and is
    ''' Nothing until the markup has been loaded. Because the fields are WithEvents, a handler
    ''' declared with Handles on one of them is attached when the field is assigned and detached
    ''' when the field is reassigned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents XPanderPanel1 As TalroTia.XPanderPanel

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents rectDisableToolBox As System.Windows.Shapes.Rectangle

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents StatusBar1 As System.Windows.Controls.Primitives.StatusBar

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents txtActiveToolName As System.Windows.Controls.TextBlock

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents lblNoFloorSelected As System.Windows.Controls.TextBlock

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents GraphGrid As System.Windows.Controls.Grid

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents InfoBarControl1 As TalroTia.InfoBarControl

    ''' <summary>
    ''' The fields from here through btnBrowse belong to the new-floor child window. They are an
    ''' integer up-down picker, its error display, a name text box, confirm and cancel buttons, and
    ''' an image preview with a browse button.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_NewFloor As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents nupFloorNum As Xceed.Wpf.Toolkit.IntegerUpDown

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ErrorMsgFloorNum As TalroTia.ContentControlDerivedControl

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents txtFloorName As System.Windows.Controls.TextBox

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnOK As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnCancel As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents imgPreview As System.Windows.Controls.Image

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnBrowse As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_SelectClient As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_SelectProject As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_AboutBox As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents MyAboutBoxControl As TalroTia.AboutBoxControl

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_SplashScreen As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents UserLoginControl1 As TalroTia.UserLoginControl

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_PoiManager As Xceed.Wpf.Toolkit.ChildWindow

    ''' <summary>
    ''' The campus-map child window has its own confirm, cancel, preview and browse fields, separate
    ''' from the new-floor ones. Each button therefore raises its own events, and they are handled
    ''' apart from the floor dialog's buttons.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_NewCampusMap As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnCampusOK As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnCampusCancel As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents imgCampusPreview As System.Windows.Controls.Image

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnCampusBrowse As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_NagScreen As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents NagScreenControl1 As TalroTia.NagScreenControl

    ''' <summary>
    ''' These are the rename child window's fields: the text box holding the new name, plus its
    ''' confirm and cancel buttons.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents ChildWindow_Rename As Xceed.Wpf.Toolkit.ChildWindow

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents txtNewName As System.Windows.Controls.TextBox

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnNewNameOK As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents btnNewNameCancel As System.Windows.Controls.Button

    <System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend WithEvents NodeInfoPopUpControl1 As TalroTia.NodeInfoPopUpControl

    ''' <summary>
    ''' InitializeComponent sets this flag to True before it calls LoadComponent. A second call then
    ''' returns at once instead of loading the markup into the same window again. Nothing shown
    ''' resets the flag, so the load happens once per window instance.
    ''' </summary>
    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/TalroTia;component/windows/homewindow2.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' Markup-declared events use this method to turn a handler's method name into a delegate of
    ''' the requested type, bound to this window rather than to a static method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' Delegate.CreateDelegate with a target object and a method name looks up that instance
        ' method on this window. If no method with that name and a signature compatible with
        ' delegateType exists, the call throws an ArgumentException instead of returning Nothing.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function

End Class
