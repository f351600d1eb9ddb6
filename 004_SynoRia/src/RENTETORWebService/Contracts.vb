' Data and message contracts of the ManagerApi SOAP service that the client and its callers use.
Namespace RENTETORWebService

    ''' <summary>
    ''' XmlType puts this type's elements in the service namespace. Each member has an XmlElement
    ''' Order, so XmlSerializer writes and expects the elements in that sequence. Any new member
    ''' must also get an Order, or the serializer refuses the type.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>
    Public Class UserStatus
        ''' <summary>
        ''' These members are Integer, not Boolean, so the contract passes through whatever number
        ''' the service sends and leaves its meaning to callers.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> Public Property IsTrial As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> Public Property TrialStartDate As Date
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> Public Property TrialDurationHours As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> Public Property HasTrialEnded As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> Public Property IsCcValid As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)> Public Property IsFreeUser As Integer
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>
    Public Class UserInfo
        ''' <summary>
        ''' The lowercase names become the XML element names exactly as written, so renaming a
        ''' property changes the wire format unless an ElementName is given.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> Public Property id As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> Public Property firstname As String
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> Public Property lastname As String
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> Public Property email As String
        ''' <summary>
        ''' XmlSerializer writes an enum member by its name, so a received name that the client's
        ''' UserTypes lacks makes deserialization fail.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> Public Property UserType As UserTypes
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)> Public Property ownedprojectscount As Integer
        ''' <summary>
        ''' The nested UserStatus is written as a child element. When it is Nothing, the element is
        ''' left out, and a missing element leaves the property Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)> Public Property Status As UserStatus
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>
    Public Class LockStatus
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> Public Property IsLocked As Boolean
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> Public Property LockedById As Integer
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> Public Property LockedByName As String
        ''' <summary>
        ''' Date members are written as xs:dateTime. The Kind of each Date decides whether a
        ''' time-zone offset is included.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> Public Property LockedAsOf As Date
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> Public Property LastUpdated As Date
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>
    Public Class PoiImageListData
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> Public Property Name As String
        ''' <summary>
        ''' XML carried in a string is escaped as text inside the envelope, so the receiver gets it
        ''' back as one string and must parse it separately.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> Public Property XmlData As String
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> Public Property IsReadOnly As Boolean
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> Public Property UrlPath As String
    End Class

    ''' <summary>
    ''' IsWrapped puts UID, PID and MapImageName, in Order sequence, inside one GetMapImageByName
    ''' element in the service namespace. That wrapper name must match the operation the service
    ''' expects.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByName", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMapImageByNameRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public UID As String
        ''' <summary>
        ''' PID is a String here and in the thumbnail and zipped-image requests, but an Integer in
        ''' SaveMapImageRequest, so callers convert it per operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)> Public PID As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=2)> Public MapImageName As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByNameResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetMapImageByNameResponse
        ''' <summary>
        ''' base64Binary sends the bytes as base64 text. The whole array is read from a single
        ''' response element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Public GetMapImageByNameResult() As Byte
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetProjectThumbnail", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetProjectThumbnailRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public UID As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)> Public PID As String
        ''' <summary>
        ''' Width and height go as plain integers, and nothing here checks them for zero or negative
        ''' values.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=2)> Public width As Integer
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=3)> Public height As Integer
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetProjectThumbnailResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class GetProjectThumbnailResponse
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Public GetProjectThumbnailResult() As Byte
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="SaveMapImage", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class SaveMapImageRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public UID As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)> Public PID As Integer
        ''' <summary>
        ''' The bytes are base64-encoded into the message, so the payload is about a third larger
        ''' than the raw bytes.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=2), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Public imgBytes() As Byte
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=3)> Public ImageName As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="SaveMapImageResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class SaveMapImageResponse
        ''' <summary>
        ''' Only a Boolean comes back, with no reason given when it is False.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public SaveMapImageResult As Boolean
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="SaveZippedImages", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class SaveZippedImagesRequest
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public UID As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)> Public PID As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=2)> Public ListName As String
        ''' <summary>
        ''' xmlStr travels as escaped text, followed by the base64 bytes of imgBytes, in Order 3
        ''' then 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=3)> Public xmlStr As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=4), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Public imgBytes() As Byte
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="SaveZippedImagesResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=True)>
    Public Class SaveZippedImagesResponse
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)> Public SaveZippedImagesResult As Boolean
    End Class

    ''' <summary>
    ''' This is the shared base of the completed-event arguments. It keeps the raw results array of
    ''' an asynchronous call and exposes its first element typed as T, so each subclass only fixes
    ''' T.
    ''' </summary>
    Public Class CompletedEventArgs(Of T)
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only element 0 is ever read. A null array makes Result throw NullReferenceException, and
        ''' an empty one makes it throw IndexOutOfRangeException.
        ''' </summary>
        Private results() As Object

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As T
            Get
                ' This throws before the cast: a TargetInvocationException wrapping Error when the
                ' call failed, or InvalidOperationException when it was cancelled. In those cases
                ' the results are never read.
                Me.RaiseExceptionIfNecessary()
                ' For example, results {True} for SaveMapImage gives True. A Nothing element
                ' converts to T's default: False for Boolean, and Nothing for arrays and strings.
                Return CType(Me.results(0), T)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result is a UserInfo. The constructor only forwards all four arguments to the shared base.
    ''' </summary>
    Public Class ValidateUserCompletedEventArgs
        Inherits CompletedEventArgs(Of UserInfo)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class SaveMapImageCompletedEventArgs
        Inherits CompletedEventArgs(Of Boolean)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is typed as a raw Byte array.
    ''' </summary>
    Public Class GetProjectThumbnailCompletedEventArgs
        Inherits CompletedEventArgs(Of Byte())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetProjectNameCompletedEventArgs
        Inherits CompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetMapImageByNameCompletedEventArgs
        Inherits CompletedEventArgs(Of Byte())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetLatestPlotterVersionCompletedEventArgs
        Inherits CompletedEventArgs(Of PlotterVersion)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetUserFolderPathCompletedEventArgs
        Inherits CompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is typed as a single String rather than an array.
    ''' </summary>
    Public Class GetSharedProjectIdsCompletedEventArgs
        Inherits CompletedEventArgs(Of String)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is a Boolean, so a cancelled or failed call still throws from Result instead of
    ''' giving False.
    ''' </summary>
    Public Class ConnectionTestCompletedEventArgs
        Inherits CompletedEventArgs(Of Boolean)
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result is a jagged String()() array, an array of String arrays whose rows can differ in
    ''' length.
    ''' </summary>
    Public Class IsUserIpAllowed_TestCompletedEventArgs
        Inherits CompletedEventArgs(Of String()())
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
