' Declares the SOAP message shapes for an IP check operation, plus an XML-serialized version
' record. The request wrapper carries no body members, and the response returns a jagged String
' array. PlotterVersion, unlike the data contract records, raises PropertyChanged on every
' assignment.
Namespace RENTETORWebService

    ''' <summary>
    ''' IsWrapped with no body members, so the request body is just an empty wrapper element.
    ''' EditorBrowsable Advanced hides the class from default IntelliSense lists.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="IsUserIpAllowed_Test", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)> _
    Public Class IsUserIpAllowed_TestRequest

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), _
     System.ServiceModel.MessageContractAttribute(WrapperName:="IsUserIpAllowed_TestResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)> _
    Public Class IsUserIpAllowed_TestResponse

        ''' <summary>
        ''' The outer array's items are written as ArrayOfString elements. NestingLevel 1 applies
        ''' the second attribute to the inner arrays, whose items keep the default element name.
        ''' Order 0 places this result first in the wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0), _
         System.Xml.Serialization.XmlArrayItemAttribute("ArrayOfString"), _
         System.Xml.Serialization.XmlArrayItemAttribute(NestingLevel:=1)> _
        Public IsUserIpAllowed_TestResult()() As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stores the array reference passed in, so later changes to the caller's array show up in
        ''' this message.
        ''' </summary>
        Public Sub New(ByVal IsUserIpAllowed_TestResult()() As String)
            MyBase.New()
            Me.IsUserIpAllowed_TestResult = IsUserIpAllowed_TestResult
        End Sub
    End Class

    ''' <summary>
    ''' XmlSerializer type. The Order values 0 to 4 make elements read and write in ID, Version,
    ''' URL, UploadDate, Required sequence, and a reply in another order will not match.
    ''' </summary>
    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")> _
    Public Class PlotterVersion
        Inherits System.Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private idField As String

        Private versionField As String

        Private uRLField As String

        Private uploadDateField As Date

        Private requiredField As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set(ByVal value As String)
                ' No equality check here: every assignment raises PropertyChanged, even when the
                ' value is unchanged.
                Me.idField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                Me.versionField = value
                Me.RaisePropertyChanged("Version")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property URL() As String
            Get
                Return Me.uRLField
            End Get
            Set(ByVal value As String)
                Me.uRLField = value
                Me.RaisePropertyChanged("URL")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
        Public Property UploadDate() As Date
            Get
                Return Me.uploadDateField
            End Get
            Set(ByVal value As Date)
                Me.uploadDateField = value
                Me.RaisePropertyChanged("UploadDate")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
        Public Property Required() As Boolean
            Get
                Return Me.requiredField
            End Get
            Set(ByVal value As Boolean)
                Me.requiredField = value
                Me.RaisePropertyChanged("Required")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
