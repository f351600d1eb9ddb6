' Data classes that XmlSerializer writes to and reads from XML: a credentials header, a named
' image with its bytes, and a floor number with its list of path nodes. Each class keeps its
' values in private backing fields and exposes them through properties. The Order settings on
' those properties fix the sequence of child elements in the XML. Every setter stores the value
' and then calls RaisePropertyChanged, which fires the INotifyPropertyChanged event so listeners
' such as data bindings can refresh. No validation or conversion is done, so values pass through
' exactly as given.
Imports System.ComponentModel
Imports System.Xml.Serialization
Namespace WayfindingApi
''' <summary>
''' An Authetication object header
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
Public Class AuthHeader
    Inherits System.Object
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Backing fields for the public properties; within the class only the setters write them, so
    ''' every change goes through RaisePropertyChanged.
    ''' </summary>
    Private userNameField As String

    Private passwordField As String

    Private apiKeyField As String

    ''' <summary>
    ''' This flag and the two after it are kept as strings, so whatever text the caller sets is sent
    ''' unchanged; nothing here parses it as a Boolean.
    ''' </summary>
    Private isManagerField As String

    Private isKioskField As String

    Private limitToAccessibleRoutesField As String

    ''' <summary>
    ''' Collects any XML attributes on the header element that match no property, so they are kept
    ''' on reading and written back on the next serialization.
    ''' </summary>
    Private anyAttrField() As System.Xml.XmlAttribute

    ''' <summary>
    ''' Order values 0 to 5 make XmlSerializer emit these elements in this sequence; once one
    ''' element member has an Order, every element member of the class needs one, so a new property
    ''' must take the next number.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
    Public Property UserName() As String
        Get
            Return Me.userNameField
        End Get
        Set(ByVal value As String)
            Me.userNameField = value
            ' The name passed must match the property name exactly, or listeners waiting for that
            ' name will not refresh; the event fires even when the new value equals the old one.
            Me.RaisePropertyChanged("UserName")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
    Public Property Password() As String
        Get
            Return Me.passwordField
        End Get
        Set(ByVal value As String)
            Me.passwordField = value
            Me.RaisePropertyChanged("Password")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
    Public Property ApiKey() As String
        Get
            Return Me.apiKeyField
        End Get
        Set(ByVal value As String)
            Me.apiKeyField = value
            Me.RaisePropertyChanged("ApiKey")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
    Public Property isManager() As String
        Get
            Return Me.isManagerField
        End Get
        Set(ByVal value As String)
            Me.isManagerField = value
            Me.RaisePropertyChanged("isManager")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
    Public Property isKiosk() As String
        Get
            Return Me.isKioskField
        End Get
        Set(ByVal value As String)
            Me.isKioskField = value
            Me.RaisePropertyChanged("isKiosk")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
    Public Property LimitToAccessibleRoutes() As String
        Get
            Return Me.limitToAccessibleRoutesField
        End Get
        Set(ByVal value As String)
            Me.limitToAccessibleRoutesField = value
            Me.RaisePropertyChanged("LimitToAccessibleRoutes")
        End Set
    End Property

    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set(ByVal value As System.Xml.XmlAttribute())
            Me.anyAttrField = value
            Me.RaisePropertyChanged("AnyAttr")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shared by all the setters; RaiseEvent does nothing when no handler is attached, so
    ''' properties set before anyone subscribes simply notify no one.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' An encodable image object
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
Public Class ImageEx
    Inherits System.Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private nameField As String

    Private imageNameField As String

    Private imagePathField As String

    Private imageDataField() As Byte

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
            Me.RaisePropertyChanged("Name")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
    Public Property ImageName() As String
        Get
            Return Me.imageNameField
        End Get
        Set(ByVal value As String)
            Me.imageNameField = value
            Me.RaisePropertyChanged("ImageName")
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
    Public Property ImagePath() As String
        Get
            Return Me.imagePathField
        End Get
        Set(ByVal value As String)
            Me.imagePathField = value
            Me.RaisePropertyChanged("ImagePath")
        End Set
    End Property

    ''' <summary>
    ''' The base64Binary data type makes XmlSerializer write the raw bytes as base64 text and decode
    ''' that text back into bytes on reading.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Order:=3)>  _
    Public Property ImageData() As Byte()
        Get
            Return Me.imageDataField
        End Get
        Set(ByVal value As Byte())
            Me.imageDataField = value
            Me.RaisePropertyChanged("ImageData")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' A path information object which holds floor information and node data
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
Public Class FloorPathInfo
    Inherits System.Object
    Implements System.ComponentModel.INotifyPropertyChanged

    Private floorNumberField As Integer

    Private pathNodesField() As String

    <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
    Public Property FloorNumber() As Integer
        Get
            Return Me.floorNumberField
        End Get
        Set(ByVal value As Integer)
            Me.floorNumberField = value
            Me.RaisePropertyChanged("FloorNumber")
        End Set
    End Property

    ''' <summary>
    ''' XmlArray wraps the strings in a PathNodes element with one child element per node, in array
    ''' order; a null array is left out of the output.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Order:=1)>  _
    Public Property PathNodes() As String()
        Get
            Return Me.pathNodesField
        End Get
        Set(ByVal value As String())
            Me.pathNodesField = value
            Me.RaisePropertyChanged("PathNodes")
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
