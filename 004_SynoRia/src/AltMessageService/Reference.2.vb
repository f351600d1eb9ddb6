' Holds the client side of a change-tracking message service: four record classes that the service
' returns in arrays, and a proxy class that forwards each operation over a WCF channel. Insert and
' Acknowledge methods post a change as plain string arguments and return a CompositeType. Get
' methods return arrays of AddedItem, DeletedItem, UsedFloorNumber or LockedItem. Each record
' keeps its data in private fields behind properties, and a setter raises PropertyChanged only
' when the new value is not equal to the old one (for strings, not the same instance). Each record
' also keeps an ExtensionData bag, so members this client does not declare survive a
' read-modify-send round trip.
Namespace AltMessageService

    ''' <summary>
    ''' Wire contract for one added item. The DataContract name and namespace must match the
    ''' service's contract, because the DataContractSerializer matches incoming elements by them.
    ''' Serializable also makes the class usable with formatter-based serialization, which stores
    ''' the private fields rather than the properties.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="AddedItem", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService")> _
    Public Class AddedItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' NonSerialized keeps the extension bag out of formatter-based serialization. Only the
        ''' DataContractSerializer fills and writes it, through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field. The field is then left at its default: 0 here, Nothing for the string fields.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemTypeField As LockedItemType

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ParentIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserNameField As String

        ''' <summary>
        ''' Browsable(False) hides the bag from property grids. It holds elements from the reply
        ''' that match no DataMember, and sending the same instance back writes them out again. The
        ''' setter raises no PropertyChanged, unlike the data members.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' DataMember with no Name or Order means the element is named after the property and
        ''' members are written in alphabetical order. Renaming the property therefore changes the
        ''' contract the service sees. If the element is missing from a reply, the field stays 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemID() As Integer
            Get
                Return Me.ItemIDField
            End Get
            Set(ByVal value As Integer)
                ' Integer Equals compares by value, so setting 5 over 5 does nothing, while 5 to 6
                ' assigns and raises "ItemID" once. The event fires after the assignment, so a
                ' handler that reads ItemID sees the new value.
                If (Me.ItemIDField.Equals(value) <> True) Then
                    Me.ItemIDField = value
                    Me.RaisePropertyChanged("ItemID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemName() As String
            Get
                Return Me.ItemNameField
            End Get
            Set(ByVal value As String)
                ' String setters compare references, not text. Assigning a different String
                ' instance with the same text still raises "ItemName", while assigning Nothing
                ' over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.ItemNameField, value) <> True) Then
                    Me.ItemNameField = value
                    Me.RaisePropertyChanged("ItemName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemType() As LockedItemType
            Get
                Return Me.ItemTypeField
            End Get
            Set(ByVal value As LockedItemType)
                ' Equals on the enum compares the underlying value, so writing back the same item
                ' type raises no event.
                If (Me.ItemTypeField.Equals(value) <> True) Then
                    Me.ItemTypeField = value
                    Me.RaisePropertyChanged("ItemType")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property PID() As Integer
            Get
                Return Me.PIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.PIDField.Equals(value) <> True) Then
                    Me.PIDField = value
                    Me.RaisePropertyChanged("PID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ParentID() As Integer
            Get
                Return Me.ParentIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ParentIDField.Equals(value) <> True) Then
                    Me.ParentIDField = value
                    Me.RaisePropertyChanged("ParentID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property UserId() As Integer
            Get
                Return Me.UserIdField
            End Get
            Set(ByVal value As Integer)
                If (Me.UserIdField.Equals(value) <> True) Then
                    Me.UserIdField = value
                    Me.RaisePropertyChanged("UserId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every setter of a data member on this record feeds this single event through
        ''' RaisePropertyChanged.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters also work on records no
        ''' one listens to. The name passed must match the property name exactly for bindings to
        ''' refresh. It is Protected, so a derived class can raise the event for its own members.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Has the same members as AddedItem field for field, but a different contract name, so the
    ''' serializer does not treat the two types as interchangeable.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="DeletedItem", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService")> _
    Public Class DeletedItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Same role as in AddedItem: filled and written only through ExtensionData, excluded from
        ''' formatter-based serialization.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemNameField As String

        ''' <summary>
        ''' Uses the same enum as AddedItem.ItemType. A missing element leaves the enum's zero
        ''' value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemTypeField As LockedItemType

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ParentIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserNameField As String

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemID() As Integer
            Get
                Return Me.ItemIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ItemIDField.Equals(value) <> True) Then
                    Me.ItemIDField = value
                    Me.RaisePropertyChanged("ItemID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemName() As String
            Get
                Return Me.ItemNameField
            End Get
            Set(ByVal value As String)
                ' As in AddedItem, a new String instance with equal text counts as a change and
                ' raises the event.
                If (Object.ReferenceEquals(Me.ItemNameField, value) <> True) Then
                    Me.ItemNameField = value
                    Me.RaisePropertyChanged("ItemName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemType() As LockedItemType
            Get
                Return Me.ItemTypeField
            End Get
            Set(ByVal value As LockedItemType)
                If (Me.ItemTypeField.Equals(value) <> True) Then
                    Me.ItemTypeField = value
                    Me.RaisePropertyChanged("ItemType")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property PID() As Integer
            Get
                Return Me.PIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.PIDField.Equals(value) <> True) Then
                    Me.PIDField = value
                    Me.RaisePropertyChanged("PID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ParentID() As Integer
            Get
                Return Me.ParentIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ParentIDField.Equals(value) <> True) Then
                    Me.ParentIDField = value
                    Me.RaisePropertyChanged("ParentID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' This property is spelled UserId, while UsedFloorNumber spells its own UserID. Since
        ''' element names come from property names and XML names are case-sensitive, the spelling is
        ''' part of each contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property UserId() As Integer
            Get
                Return Me.UserIdField
            End Get
            Set(ByVal value As Integer)
                If (Me.UserIdField.Equals(value) <> True) Then
                    Me.UserIdField = value
                    Me.RaisePropertyChanged("UserId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property UserName() As String
            Get
                Return Me.UserNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                    Me.UserNameField = value
                    Me.RaisePropertyChanged("UserName")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Runs synchronously on the thread that called the setter, so handlers run before the
            ' setter returns.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Record of one floor number in use, with a frozen flag and project, parent and user ids.
    ''' Unlike the item records, it carries no item name or user name.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="UsedFloorNumber", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService")> _
    Public Class UsedFloorNumber
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FloorNumberField As Integer

        ''' <summary>
        ''' A reply that omits this element leaves False, which cannot be told apart from an
        ''' explicit False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private IsFrozenField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ParentIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserIDField As Integer

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' FloorNumber defaults to 0 when the element is absent, so 0 cannot be told apart from a
        ''' missing floor number.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property FloorNumber() As Integer
            Get
                Return Me.FloorNumberField
            End Get
            Set(ByVal value As Integer)
                If (Me.FloorNumberField.Equals(value) <> True) Then
                    Me.FloorNumberField = value
                    Me.RaisePropertyChanged("FloorNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property IsFrozen() As Boolean
            Get
                Return Me.IsFrozenField
            End Get
            Set(ByVal value As Boolean)
                ' Boolean Equals: changing False to True raises "IsFrozen" once, and setting True
                ' again raises nothing.
                If (Me.IsFrozenField.Equals(value) <> True) Then
                    Me.IsFrozenField = value
                    Me.RaisePropertyChanged("IsFrozen")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property PID() As Integer
            Get
                Return Me.PIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.PIDField.Equals(value) <> True) Then
                    Me.PIDField = value
                    Me.RaisePropertyChanged("PID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ParentID() As Integer
            Get
                Return Me.ParentIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ParentIDField.Equals(value) <> True) Then
                    Me.ParentIDField = value
                    Me.RaisePropertyChanged("ParentID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Capitalised UserID both in the property and in the event name, matching this contract
        ''' rather than the UserId of the item records.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property UserID() As Integer
            Get
                Return Me.UserIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.UserIDField.Equals(value) <> True) Then
                    Me.UserIDField = value
                    Me.RaisePropertyChanged("UserID")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Lock record for one item. It names its parent ParentItemID and its user LockedById and
    ''' LockedByName, where the other records use ParentID, UserId and UserName. Code that copies
    ''' values between record types must translate these names.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="LockedItem", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService")> _
    Public Class LockedItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private IsLockedField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ItemIDField As Integer

        ''' <summary>
        ''' Left at Date's default (midnight, 1 January of year 1) when the reply omits the element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LastSavedField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LockTypeField As LockedItemType

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LockedByIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private LockedByNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ParentItemIDField As Integer

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property IsLocked() As Boolean
            Get
                Return Me.IsLockedField
            End Get
            Set(ByVal value As Boolean)
                If (Me.IsLockedField.Equals(value) <> True) Then
                    Me.IsLockedField = value
                    Me.RaisePropertyChanged("IsLocked")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ItemID() As Integer
            Get
                Return Me.ItemIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ItemIDField.Equals(value) <> True) Then
                    Me.ItemIDField = value
                    Me.RaisePropertyChanged("ItemID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LastSaved() As Date
            Get
                Return Me.LastSavedField
            End Get
            Set(ByVal value As Date)
                ' Date.Equals compares ticks only and ignores Kind. Replacing a Local value with a
                ' Utc value of the same ticks raises nothing and leaves the old Kind in the field.
                If (Me.LastSavedField.Equals(value) <> True) Then
                    Me.LastSavedField = value
                    Me.RaisePropertyChanged("LastSaved")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LockType() As LockedItemType
            Get
                Return Me.LockTypeField
            End Get
            Set(ByVal value As LockedItemType)
                ' Uses the same enum as ItemType on the item records, compared by underlying
                ' value.
                If (Me.LockTypeField.Equals(value) <> True) Then
                    Me.LockTypeField = value
                    Me.RaisePropertyChanged("LockType")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LockedById() As Integer
            Get
                Return Me.LockedByIdField
            End Get
            Set(ByVal value As Integer)
                If (Me.LockedByIdField.Equals(value) <> True) Then
                    Me.LockedByIdField = value
                    Me.RaisePropertyChanged("LockedById")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property LockedByName() As String
            Get
                Return Me.LockedByNameField
            End Get
            Set(ByVal value As String)
                ' Reference comparison again, so a fresh String instance with the same name raises
                ' "LockedByName".
                If (Object.ReferenceEquals(Me.LockedByNameField, value) <> True) Then
                    Me.LockedByNameField = value
                    Me.RaisePropertyChanged("LockedByName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property PID() As Integer
            Get
                Return Me.PIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.PIDField.Equals(value) <> True) Then
                    Me.PIDField = value
                    Me.RaisePropertyChanged("PID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ParentItemID() As Integer
            Get
                Return Me.ParentItemIDField
            End Get
            Set(ByVal value As Integer)
                If (Me.ParentItemIDField.Equals(value) <> True) Then
                    Me.ParentItemIDField = value
                    Me.RaisePropertyChanged("ParentItemID")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class


    ''' <summary>
    ''' Proxy for IService1. ClientBase owns the channel, and each method just reads MyBase.Channel
    ''' and makes a synchronous call that blocks until the reply arrives. After a call fails with a
    ''' communication error, the channel is Faulted and further calls throw, so the instance must be
    ''' aborted and replaced. Call Close or Abort when done to release the connection.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Class Service1Client
        Inherits System.ServiceModel.ClientBase(Of SynoRia.AltMessageService.IService1)
        Implements SynoRia.AltMessageService.IService1

        ''' <summary>
        ''' Reads the one client endpoint configured for IService1. It throws
        ''' InvalidOperationException if none, or more than one, is configured.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Selects a named endpoint from configuration, which is needed when several endpoints
        ''' share this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes binding settings from the named endpoint but sends to remoteAddress instead of the
        ''' configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration file at all; binding and address are both supplied by the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Returns user ids as Integers, while every other method takes ids as Strings. Callers
        ''' must convert with ToString before passing these ids back.
        ''' </summary>
        Public Function GetLoggedInUsers() As Integer() Implements SynoRia.AltMessageService.IService1.GetLoggedInUsers
            Return MyBase.Channel.GetLoggedInUsers()
        End Function

        Public Function GetLoggedInUsersFilteredByProject(ByVal pid As String) As Integer() Implements SynoRia.AltMessageService.IService1.GetLoggedInUsersFilteredByProject
            Return MyBase.Channel.GetLoggedInUsersFilteredByProject(pid)
        End Function

        ''' <summary>
        ''' Every argument is a String, and the proxy sends the text exactly as given with no
        ''' conversion or validation. Callers therefore choose the text for isloggedin themselves.
        ''' </summary>
        Public Function UpdateLoggedInUserRecord(ByVal userid As String, ByVal isloggedin As String, ByVal pid As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.UpdateLoggedInUserRecord
            Return MyBase.Channel.UpdateLoggedInUserRecord(userid, isloggedin, pid)
        End Function

        Public Function GetFrozenIds() As SynoRia.AltMessageService.FrozenId() Implements SynoRia.AltMessageService.IService1.GetFrozenIds
            Return MyBase.Channel.GetFrozenIds()
        End Function

        ''' <summary>
        ''' UpdateFrozenId and DeleteFrozenId share one five-string signature in the same order.
        ''' Swapping pid and parentid still compiles, so argument order must be checked by eye.
        ''' </summary>
        Public Function UpdateFrozenId(ByVal uid As String, ByVal pid As String, ByVal parentid As String, ByVal frozenid As String, ByVal itemtype As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.UpdateFrozenId
            Return MyBase.Channel.UpdateFrozenId(uid, pid, parentid, frozenid, itemtype)
        End Function

        Public Function DeleteFrozenId(ByVal uid As String, ByVal pid As String, ByVal parentid As String, ByVal frozenid As String, ByVal itemtype As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.DeleteFrozenId
            Return MyBase.Channel.DeleteFrozenId(uid, pid, parentid, frozenid, itemtype)
        End Function

        ''' <summary>
        ''' Takes uid before pid, the reverse of GetAddedItems and UnlockAllLockedItems.
        ''' </summary>
        Public Function DeleteAllFrozenIds(ByVal uid As String, ByVal pid As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.DeleteAllFrozenIds
            Return MyBase.Channel.DeleteAllFrozenIds(uid, pid)
        End Function

        ''' <summary>
        ''' Takes pid first, then uid. Each element of the reply deserializes into an AddedItem as
        ''' declared above.
        ''' </summary>
        Public Function GetAddedItems(ByVal pid As String, ByVal uid As String) As SynoRia.AltMessageService.AddedItem() Implements SynoRia.AltMessageService.IService1.GetAddedItems
            Return MyBase.Channel.GetAddedItems(pid, uid)
        End Function

        ''' <summary>
        ''' The seven arguments line up by name with the AddedItem members, each passed as a string.
        ''' </summary>
        Public Function InsertAddedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.InsertAddedItem
            Return MyBase.Channel.InsertAddedItem(pid, parentid, itemid, itemtype, itemname, userid, username)
        End Function

        ''' <summary>
        ''' acknowledgeduserid comes first, followed by the same seven arguments in the same order
        ''' as InsertAddedItem. The members of a received AddedItem can be passed straight through
        ''' once converted to strings.
        ''' </summary>
        Public Function AcknowledgeAddedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.AcknowledgeAddedItem
            Return MyBase.Channel.AcknowledgeAddedItem(acknowledgeduserid, pid, parentid, itemid, itemtype, itemname, userid, username)
        End Function

        ''' <summary>
        ''' Same pid-then-uid order as GetAddedItems; the reply deserializes into DeletedItem
        ''' records.
        ''' </summary>
        Public Function GetDeletedItems(ByVal pid As String, ByVal uid As String) As SynoRia.AltMessageService.DeletedItem() Implements SynoRia.AltMessageService.IService1.GetDeletedItems
            Return MyBase.Channel.GetDeletedItems(pid, uid)
        End Function

        Public Function InsertDeletedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.InsertDeletedItem
            Return MyBase.Channel.InsertDeletedItem(pid, parentid, itemid, itemtype, itemname, userid, username)
        End Function

        ''' <summary>
        ''' Mirrors AcknowledgeAddedItem: the acknowledging user first, then the InsertDeletedItem
        ''' arguments unchanged.
        ''' </summary>
        Public Function AcknowledgeDeletedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.AcknowledgeDeletedItem
            Return MyBase.Channel.AcknowledgeDeletedItem(acknowledgeduserid, pid, parentid, itemid, itemtype, itemname, userid, username)
        End Function

        Public Function GetUsedFloorNumbers(ByVal pid As String, ByVal uid As String) As SynoRia.AltMessageService.UsedFloorNumber() Implements SynoRia.AltMessageService.IService1.GetUsedFloorNumbers
            Return MyBase.Channel.GetUsedFloorNumbers(pid, uid)
        End Function

        ''' <summary>
        ''' The frozen flag travels as a String, like every other argument here, not as a Boolean.
        ''' </summary>
        Public Function InsertUsedFloorNumber(ByVal pid As String, ByVal parentid As String, ByVal floornumber As String, ByVal userid As String, ByVal IsFrozen As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.InsertUsedFloorNumber
            Return MyBase.Channel.InsertUsedFloorNumber(pid, parentid, floornumber, userid, IsFrozen)
        End Function

        Public Function AcknowledgeUsedFloorNumber(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal floornumber As String, ByVal userid As String, ByVal IsFrozen As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.AcknowledgeUsedFloorNumber
            Return MyBase.Channel.AcknowledgeUsedFloorNumber(acknowledgeduserid, pid, parentid, floornumber, userid, IsFrozen)
        End Function

        ''' <summary>
        ''' Takes uid before pid, the same order as DeleteAllFrozenIds but opposite to
        ''' UnlockAllLockedItems.
        ''' </summary>
        Public Function ReleaseAllUsedFloorNumbers(ByVal uid As String, ByVal pid As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.ReleaseAllUsedFloorNumbers
            Return MyBase.Channel.ReleaseAllUsedFloorNumbers(uid, pid)
        End Function

        Public Function GetLockedItems(ByVal pid As String, ByVal uid As String) As SynoRia.AltMessageService.LockedItem() Implements SynoRia.AltMessageService.IService1.GetLockedItems
            Return MyBase.Channel.GetLockedItems(pid, uid)
        End Function

        ''' <summary>
        ''' Identifies one item by four strings and returns a Date value, not a record.
        ''' </summary>
        Public Function GetItemLastSavedDate(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String) As Date Implements SynoRia.AltMessageService.IService1.GetItemLastSavedDate
            Return MyBase.Channel.GetItemLastSavedDate(pid, parentid, itemid, itemtype)
        End Function

        ''' <summary>
        ''' islocked is a String. The caller supplies its text and the proxy forwards it unchanged.
        ''' </summary>
        Public Function InsertLockedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal islocked As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.InsertLockedItem
            Return MyBase.Channel.InsertLockedItem(pid, parentid, itemid, itemtype, islocked, userid, username)
        End Function

        Public Function AcknowledgeLockedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal islocked As String, ByVal userid As String, ByVal username As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.AcknowledgeLockedItem
            Return MyBase.Channel.AcknowledgeLockedItem(acknowledgeduserid, pid, parentid, itemid, itemtype, islocked, userid, username)
        End Function

        ''' <summary>
        ''' Takes pid before uid, so the argument order is not interchangeable with
        ''' ReleaseAllUsedFloorNumbers.
        ''' </summary>
        Public Function UnlockAllLockedItems(ByVal pid As String, ByVal uid As String) As SynoRia.AltMessageService.CompositeType Implements SynoRia.AltMessageService.IService1.UnlockAllLockedItems
            Return MyBase.Channel.UnlockAllLockedItems(pid, uid)
        End Function
    End Class

End Namespace
