Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.ServiceModel.Description
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Automation.Peers
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Web
Imports Ionic.Zip

Partial Public Class HomeWindow2
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

End Class
