Imports Microsoft.Win32
Imports System.Windows.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop
Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports System.Web.HttpUtility
Imports OdysseyStyleHelper
Imports SynoRia.AltMessageService

Partial Public Class HomeWindow2
    Inherits Window

End Class
