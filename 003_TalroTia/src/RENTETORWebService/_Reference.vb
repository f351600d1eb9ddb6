' Defines the objects exchanged with a remote XML web service: serializable data classes, plus
' request and response message wrappers for each operation. The data classes keep their values in
' private fields and raise PropertyChanged on every set, so bound views refresh. Each data class
' has its own copy of RaisePropertyChanged. Each message class marks its public fields as wrapped
' body members in the service namespace, and Order sets the order of the XML elements. Byte arrays
' travel as base64 text, and each message class has a parameterless constructor for the serializer
' and a convenience constructor that fills every field.
Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://service.example/api/")>  _
    Partial Public Class LockStatus
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields for the public properties. The serializer reads and writes the
        ''' properties, not these fields, in the sequence set by each Order value from 0 to 4.
        ''' </summary>
        Private isLockedField As Boolean
        
        Private lockedByIdField As Integer
        
        Private lockedByNameField As String
        
        Private lockedAsOfField As Date
        
        Private lastUpdatedField As Date
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IsLocked() As Boolean
            Get
                ' Getters return the stored field directly, with no validation or defaulting.
                Return Me.isLockedField
            End Get
            Set
                ' The field is assigned before the event fires, so handlers that read the property
                ' see the new value.
                Me.isLockedField = value
                ' Raised on every assignment, even when the new value equals the old one. The
                ' string must match the property name exactly, or bindings listening for it will
                ' not update.
                Me.RaisePropertyChanged("IsLocked")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property LockedById() As Integer
            Get
                Return Me.lockedByIdField
            End Get
            Set
                Me.lockedByIdField = value
                ' The name passed is the property name, not the field name.
                Me.RaisePropertyChanged("LockedById")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property LockedByName() As String
            Get
                Return Me.lockedByNameField
            End Get
            Set
                Me.lockedByNameField = value
                Me.RaisePropertyChanged("LockedByName")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property LockedAsOf() As Date
            Get
                Return Me.lockedAsOfField
            End Get
            Set
                Me.lockedAsOfField = value
                ' Date values are serialized by the XML serializer in its standard date-time
                ' format.
                Me.RaisePropertyChanged("LockedAsOf")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property LastUpdated() As Date
            Get
                Return Me.lastUpdatedField
            End Get
            Set
                Me.lastUpdatedField = value
                Me.RaisePropertyChanged("LastUpdated")
            End Set
        End Property
        
        ''' <summary>
        ''' In VB, declaring this event creates a hidden PropertyChangedEvent field that holds the
        ''' handler chain, and RaisePropertyChanged reads it.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Copies the handler chain into a local before testing it. If another thread removes the
        ''' last handler between the test and the call, the local copy still holds a delegate, so
        ''' the call cannot hit Nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the chain is Nothing and nothing is raised.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://service.example/api/")>  _
    Partial Public Class PoiImageListData
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields in element Order 0 to 3. XmlData carries XML as an ordinary string, so
        ''' the serializer escapes its markup instead of nesting it as elements.
        ''' </summary>
        Private nameField As String
        
        Private xmlDataField As String
        
        Private isReadOnlyField As Boolean
        
        Private urlPathField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                ' Each setter raises PropertyChanged with its own property name, after storing the
                ' value.
                Me.RaisePropertyChanged("Name")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property XmlData() As String
            Get
                Return Me.xmlDataField
            End Get
            Set
                Me.xmlDataField = value
                Me.RaisePropertyChanged("XmlData")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property IsReadOnly() As Boolean
            Get
                Return Me.isReadOnlyField
            End Get
            Set
                Me.isReadOnlyField = value
                ' A plain Boolean, serialized as an XML boolean.
                Me.RaisePropertyChanged("IsReadOnly")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property UrlPath() As String
            Get
                Return Me.urlPathField
            End Get
            Set
                Me.urlPathField = value
                Me.RaisePropertyChanged("UrlPath")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same local-copy pattern as in LockStatus: the chain is read once, then invoked only if
        ''' it is not Nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://service.example/api/")>  _
    Partial Public Class UserStatus
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The flag-like values here are Integer rather than Boolean, so they are exchanged as XML
        ''' integers and callers compare numbers instead of testing True or False.
        ''' </summary>
        Private isTrialField As Integer
        
        Private trialStartDateField As Date
        
        ''' <summary>
        ''' A whole number of hours, held in its own element next to TrialStartDate.
        ''' </summary>
        Private trialDurationHoursField As Integer
        
        Private hasTrialEndedField As Integer
        
        Private isCcValidField As Integer
        
        Private isFreeUserField As Integer
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IsTrial() As Integer
            Get
                Return Me.isTrialField
            End Get
            Set
                Me.isTrialField = value
                ' Every assignment raises the event, so code that sets all six properties in turn
                ' raises six notifications.
                Me.RaisePropertyChanged("IsTrial")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property TrialStartDate() As Date
            Get
                Return Me.trialStartDateField
            End Get
            Set
                Me.trialStartDateField = value
                Me.RaisePropertyChanged("TrialStartDate")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property TrialDurationHours() As Integer
            Get
                Return Me.trialDurationHoursField
            End Get
            Set
                Me.trialDurationHoursField = value
                Me.RaisePropertyChanged("TrialDurationHours")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property HasTrialEnded() As Integer
            Get
                Return Me.hasTrialEndedField
            End Get
            Set
                Me.hasTrialEndedField = value
                Me.RaisePropertyChanged("HasTrialEnded")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property IsCcValid() As Integer
            Get
                Return Me.isCcValidField
            End Get
            Set
                Me.isCcValidField = value
                Me.RaisePropertyChanged("IsCcValid")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property IsFreeUser() As Integer
            Get
                Return Me.isFreeUserField
            End Get
            Set
                Me.isFreeUserField = value
                Me.RaisePropertyChanged("IsFreeUser")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same local-copy pattern as in the other data classes. Handlers receive this instance as
        ''' sender.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://service.example/api/")>  _
    Partial Public Class UserInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields in element Order 0 to 7. No ElementName is given, so each property's
        ''' exact name, lowercase ones included, is its XML element name, and renaming a property
        ''' changes what is sent and expected.
        ''' </summary>
        Private idField As Integer
        
        Private firstnameField As String
        
        Private lastnameField As String
        
        Private emailField As String
        
        ''' <summary>
        ''' XmlSerializer writes enum values by member name, so renaming a member of this enum
        ''' changes the wire text.
        ''' </summary>
        Private userTypeField As UserTypes
        
        Private ownedprojectscountField As Integer
        
        Private allowedprojectsField As String
        
        ''' <summary>
        ''' A nested UserStatus object. Setting a new object raises Status here, but changes inside
        ''' it raise events only on that inner object.
        ''' </summary>
        Private statusField As UserStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property id() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                ' The event name is the lowercase property name, which is what bindings must
                ' listen for.
                Me.RaisePropertyChanged("id")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property firstname() As String
            Get
                Return Me.firstnameField
            End Get
            Set
                Me.firstnameField = value
                Me.RaisePropertyChanged("firstname")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property lastname() As String
            Get
                Return Me.lastnameField
            End Get
            Set
                Me.lastnameField = value
                Me.RaisePropertyChanged("lastname")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
                Me.RaisePropertyChanged("email")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property UserType() As UserTypes
            Get
                Return Me.userTypeField
            End Get
            Set
                Me.userTypeField = value
                Me.RaisePropertyChanged("UserType")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property ownedprojectscount() As Integer
            Get
                Return Me.ownedprojectscountField
            End Get
            Set
                Me.ownedprojectscountField = value
                Me.RaisePropertyChanged("ownedprojectscount")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property allowedprojects() As String
            Get
                ' allowedprojects is a single string, while ownedprojectscount is an Integer.
                Return Me.allowedprojectsField
            End Get
            Set
                Me.allowedprojectsField = value
                Me.RaisePropertyChanged("allowedprojects")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property Status() As UserStatus
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("Status")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same local-copy pattern as in the other data classes.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    '''<remarks/>

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18408"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://service.example/api/")>  _
    Partial Public Class PlotterVersion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields in element Order 0 to 4. ID is a string here, not an integer as in
        ''' UserInfo.
        ''' </summary>
        Private idField As String

        Private versionField As String

        Private uRLField As String

        Private uploadDateField As Date

        Private requiredField As Boolean

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property ID() As String
            Get
                Return Me.idField
            End Get
            Set(value As String)
                Me.idField = value
                ' Raises with "ID", matching the property name's case exactly.
                Me.RaisePropertyChanged("ID")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set(value As String)
                Me.versionField = value
                Me.RaisePropertyChanged("Version")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property URL() As String
            Get
                Return Me.uRLField
            End Get
            Set(value As String)
                Me.uRLField = value
                Me.RaisePropertyChanged("URL")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
        Public Property UploadDate() As Date
            Get
                Return Me.uploadDateField
            End Get
            Set(value As Date)
                Me.uploadDateField = value
                Me.RaisePropertyChanged("UploadDate")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
        Public Property Required() As Boolean
            Get
                Return Me.requiredField
            End Get
            Set(value As Boolean)
                Me.requiredField = value
                ' Like every setter here, this fires even if the value did not change.
                Me.RaisePropertyChanged("Required")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Same local-copy pattern as in the other data classes.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByName", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class GetMapImageByNameRequest

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public UID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=1)>  _
        Public PID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=2)>  _
        Public MapImageName As String

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor that lets the serializer create the object before filling
            ' its fields from the incoming message.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal UID As String, ByVal PID As String, ByVal MapImageName As String)
            ' Fills every field. The Me prefix tells each public field apart from the parameter of
            ' the same name.
            MyBase.New()
            Me.UID = UID
            Me.PID = PID
            Me.MapImageName = MapImageName
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByNameResponse", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class GetMapImageByNameResponse

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetMapImageByNameResult() As Byte

        '''<remarks/>
        Public Sub New()
            ' Used when deserializing a response; the result array is filled afterwards from the
            ' message body.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal GetMapImageByNameResult() As Byte)
            MyBase.New()
            ' Stores the caller's array reference as given.
            Me.GetMapImageByNameResult = GetMapImageByNameResult
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetProjectThumbnail", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class GetProjectThumbnailRequest

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public UID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=1)>  _
        Public PID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=2)>  _
        Public width As Integer

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=3)>  _
        Public height As Integer

        '''<remarks/>
        Public Sub New()
            ' Required by the serializer to build an empty request.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal UID As String, ByVal PID As String, ByVal width As Integer, ByVal height As Integer)
            ' width and height are sent as integer elements at Order 2 and 3, after the two string
            ' identifiers.
            MyBase.New()
            Me.UID = UID
            Me.PID = PID
            Me.width = width
            Me.height = height
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetProjectThumbnailResponse", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class GetProjectThumbnailResponse

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetProjectThumbnailResult() As Byte

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor for deserialization.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal GetProjectThumbnailResult() As Byte)
            MyBase.New()
            ' The thumbnail bytes arrive as base64 text and are exposed here as the raw array.
            Me.GetProjectThumbnailResult = GetProjectThumbnailResult
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SaveMapImage", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class SaveMapImageRequest

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public UID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=1)>  _
        Public PID As Integer

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public imgBytes() As Byte

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=3)>  _
        Public ImageName As String

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor for the serializer.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal UID As String, ByVal PID As Integer, ByVal imgBytes() As Byte, ByVal ImageName As String)
            ' Unlike the other requests, PID here is an Integer, so callers pass a number rather
            ' than a string for this operation.
            MyBase.New()
            Me.UID = UID
            Me.PID = PID
            ' The array is sent as base64 in the third body element, followed by ImageName.
            Me.imgBytes = imgBytes
            Me.ImageName = ImageName
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SaveMapImageResponse", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class SaveMapImageResponse

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public SaveMapImageResult As Boolean

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor for deserialization. The Boolean result is False until the
            ' body is read.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal SaveMapImageResult As Boolean)
            ' Wraps the service's single Boolean result.
            MyBase.New()
            Me.SaveMapImageResult = SaveMapImageResult
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SaveZippedImages", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class SaveZippedImagesRequest

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public UID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=1)>  _
        Public PID As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=2)>  _
        Public ListName As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=3)>  _
        Public xmlStr As String

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public imgBytes() As Byte

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor for the serializer.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal UID As String, ByVal PID As String, ByVal ListName As String, ByVal xmlStr As String, ByVal imgBytes() As Byte)
            ' Five body members in Order 0 to 4: three strings identifying the target, the XML
            ' text, then the base64-encoded bytes last.
            MyBase.New()
            Me.UID = UID
            Me.PID = PID
            Me.ListName = ListName
            ' xmlStr is sent as an escaped string element, in the same way as
            ' PoiImageListData.XmlData.
            Me.xmlStr = xmlStr
            Me.imgBytes = imgBytes
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="SaveZippedImagesResponse", WrapperNamespace:="http://service.example/api/", IsWrapped:=true)>  _
    Partial Public Class SaveZippedImagesResponse

        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://service.example/api/", Order:=0)>  _
        Public SaveZippedImagesResult As Boolean

        '''<remarks/>
        Public Sub New()
            ' Parameterless constructor for deserialization. The result defaults to False.
            MyBase.New()
        End Sub

        '''<remarks/>
        Public Sub New(ByVal SaveZippedImagesResult As Boolean)
            ' Wraps the service's single Boolean result.
            MyBase.New()
            Me.SaveZippedImagesResult = SaveZippedImagesResult
        End Sub
    End Class


End Namespace
