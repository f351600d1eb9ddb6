' Service contract of the collaboration status service (WCF Service1), rebuilt from Service1Client's Implements clauses.
Namespace AltMessageService

    ''' <summary>
    ''' The data contract name and namespace must match what the service sends, or values will not
    ''' deserialize; the numbers are fixed explicitly, so inserting a member needs its own value.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="LockedItemType", [Namespace]:="http://schemas.datacontract.org/2004/07/WfpPlotterStatusService")>
    Public Enum LockedItemType As Integer
        <System.Runtime.Serialization.EnumMemberAttribute()> CampusMap = 0
        <System.Runtime.Serialization.EnumMemberAttribute()> Building = 1
        <System.Runtime.Serialization.EnumMemberAttribute()> Floor = 2
        <System.Runtime.Serialization.EnumMemberAttribute()> Project = 3
        <System.Runtime.Serialization.EnumMemberAttribute()> Campus = 4
    End Enum

    ''' <summary>
    ''' ConfigurationName is the contract name the client's endpoint configuration must use; no
    ''' operation here is one-way, so every call waits for the service's reply.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AltMessageService.IService1")>
    Public Interface IService1
        <System.ServiceModel.OperationContractAttribute()>
        Function GetLoggedInUsers() As Integer()
        <System.ServiceModel.OperationContractAttribute()>
        Function GetLoggedInUsersFilteredByProject(ByVal pid As String) As Integer()
        <System.ServiceModel.OperationContractAttribute()>
        Function UpdateLoggedInUserRecord(ByVal userid As String, ByVal isloggedin As String, ByVal pid As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function GetFrozenIds() As FrozenId()
        <System.ServiceModel.OperationContractAttribute()>
        Function UpdateFrozenId(ByVal uid As String, ByVal pid As String, ByVal parentid As String, ByVal frozenid As String, ByVal itemtype As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function DeleteFrozenId(ByVal uid As String, ByVal pid As String, ByVal parentid As String, ByVal frozenid As String, ByVal itemtype As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function DeleteAllFrozenIds(ByVal uid As String, ByVal pid As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function GetAddedItems(ByVal pid As String, ByVal uid As String) As AddedItem()
        <System.ServiceModel.OperationContractAttribute()>
        Function InsertAddedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function AcknowledgeAddedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function GetDeletedItems(ByVal pid As String, ByVal uid As String) As DeletedItem()
        <System.ServiceModel.OperationContractAttribute()>
        Function InsertDeletedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function AcknowledgeDeletedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal itemname As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function GetUsedFloorNumbers(ByVal pid As String, ByVal uid As String) As UsedFloorNumber()
        <System.ServiceModel.OperationContractAttribute()>
        Function InsertUsedFloorNumber(ByVal pid As String, ByVal parentid As String, ByVal floornumber As String, ByVal userid As String, ByVal IsFrozen As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function AcknowledgeUsedFloorNumber(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal floornumber As String, ByVal userid As String, ByVal IsFrozen As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function ReleaseAllUsedFloorNumbers(ByVal uid As String, ByVal pid As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function GetLockedItems(ByVal pid As String, ByVal uid As String) As LockedItem()
        <System.ServiceModel.OperationContractAttribute()>
        Function GetItemLastSavedDate(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String) As Date
        <System.ServiceModel.OperationContractAttribute()>
        Function InsertLockedItem(ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal islocked As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function AcknowledgeLockedItem(ByVal acknowledgeduserid As String, ByVal pid As String, ByVal parentid As String, ByVal itemid As String, ByVal itemtype As String, ByVal islocked As String, ByVal userid As String, ByVal username As String) As CompositeType
        <System.ServiceModel.OperationContractAttribute()>
        Function UnlockAllLockedItems(ByVal pid As String, ByVal uid As String) As CompositeType
    End Interface

End Namespace
