' Holds two data-contract classes that carry values between this client and a remote service. Each
' class keeps its data in private backing fields and exposes them through DataMember properties. A
' setter writes its field and raises PropertyChanged only when the new value differs, so bound UI
' refreshes only on real changes. Members sent by the service that these classes do not declare
' are kept in ExtensionData, so they survive a receive-and-send-back round trip. The classes share
' no state and need no call order beyond setting properties.
Namespace AltMessageService
    
    ''' <summary>
    ''' The contract Name and Namespace must match the service's contract exactly, or the data
    ''' contract serializer will not map incoming elements to this class and its members stay at
    ''' their defaults. DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CompositeType", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService"),  _
     System.SerializableAttribute()>  _
    Public Class CompositeType
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension data out of field-based serialization under
        ''' SerializableAttribute. It is filled only by the data contract serializer, with elements
        ''' this class does not declare.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets field-based deserialization accept a stream that lacks this field,
        ''' which then keeps its default: False here and Nothing for StringValueField.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BoolValueField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StringValueField As String
        
        ''' <summary>
        ''' Browsable(False) hides this bookkeeping property from property grids. Replacing or
        ''' clearing it drops any unknown members that would otherwise be sent back.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property BoolValue() As Boolean
            Get
                Return Me.BoolValueField
            End Get
            Set
                ' Equals compares by value, so assigning the current value raises nothing. For
                ' example, setting True when the field is already True leaves bindings untouched.
                If (Me.BoolValueField.Equals(value) <> true) Then
                    Me.BoolValueField = value
                    Me.RaisePropertyChanged("BoolValue")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StringValue() As String
            Get
                Return Me.StringValueField
            End Get
            Set
                ' ReferenceEquals compares identity, not text. A different String instance with
                ' equal content still counts as a change and raises PropertyChanged, while
                ' assigning Nothing over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.StringValueField, value) <> true) Then
                    Me.StringValueField = value
                    Me.RaisePropertyChanged("StringValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Bindings subscribe here. The event argument names the property that changed, and no
        ''' event is raised for ExtensionData.
        ''' </summary>
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The name passed must match the property name exactly, or bindings listening for that
        ''' property will not refresh.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Same pattern as CompositeType, for the item identifiers. The contract name and namespace
    ''' must again match the service's side.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="FrozenId", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService"),  _
     System.SerializableAttribute()>  _
    Public Class FrozenId
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ItemIDField As Integer
        
        ''' <summary>
        ''' Change detection in the ItemType setter relies on this type's Equals, so it is only as
        ''' exact as that type's equality.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ItemTypeField As LockedItemType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ParentIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UIDField As Integer
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ItemID() As Integer
            Get
                Return Me.ItemIDField
            End Get
            Set
                ' For example, setting ItemID to 5 when it already holds 5 raises nothing, while
                ' setting 6 stores it and raises "ItemID". The PID, ParentID and UID setters below
                ' behave the same way.
                If (Me.ItemIDField.Equals(value) <> true) Then
                    Me.ItemIDField = value
                    Me.RaisePropertyChanged("ItemID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ItemType() As LockedItemType
            Get
                Return Me.ItemTypeField
            End Get
            Set
                If (Me.ItemTypeField.Equals(value) <> true) Then
                    Me.ItemTypeField = value
                    Me.RaisePropertyChanged("ItemType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PID() As Integer
            Get
                Return Me.PIDField
            End Get
            Set
                If (Me.PIDField.Equals(value) <> true) Then
                    Me.PIDField = value
                    Me.RaisePropertyChanged("PID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ParentID() As Integer
            Get
                Return Me.ParentIDField
            End Get
            Set
                If (Me.ParentIDField.Equals(value) <> true) Then
                    Me.ParentIDField = value
                    Me.RaisePropertyChanged("ParentID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UID() As Integer
            Get
                Return Me.UIDField
            End Get
            Set
                If (Me.UIDField.Equals(value) <> true) Then
                    Me.UIDField = value
                    Me.RaisePropertyChanged("UID")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Subclasses can call this to notify bindings. It raises with this instance as sender.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
