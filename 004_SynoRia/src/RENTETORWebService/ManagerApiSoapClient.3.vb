Option Strict On
Option Explicit On


Namespace RENTETORWebService
    
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap
        
        '''<remarks/>
        Public Event GetUserPoiListByNameCompleted As System.EventHandler(Of GetUserPoiListByNameCompletedEventArgs)
        
        '''<remarks/>
        Public Event SaveDataCompleted As System.EventHandler(Of SaveDataCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateBuildingCompleted As System.EventHandler(Of UpdateBuildingCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateFloorCompleted As System.EventHandler(Of UpdateFloorCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateProjectCompleted As System.EventHandler(Of UpdateProjectCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateProjectXMLCompleted As System.EventHandler(Of UpdateProjectXMLCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateBuildingLockCompleted As System.EventHandler(Of UpdateBuildingLockCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateFloorLockCompleted As System.EventHandler(Of UpdateFloorLockCompletedEventArgs)
        
        '''<remarks/>
        Public Event UpdateCampusLockCompleted As System.EventHandler(Of UpdateCampusLockCompletedEventArgs)
        
        '''<remarks/>
        Public Event GetCampusLockStatusCompleted As System.EventHandler(Of GetCampusLockStatusCompletedEventArgs)
        
        '''<remarks/>
        Public Event GetBuildingLockStatusCompleted As System.EventHandler(Of GetBuildingLockStatusCompletedEventArgs)
        
        '''<remarks/>
        Public Event GetFloorLockStatusCompleted As System.EventHandler(Of GetFloorLockStatusCompletedEventArgs)
        
        '''<remarks/>
        Public Event DeleteBuildingCompleted As System.EventHandler(Of DeleteBuildingCompletedEventArgs)
        
        '''<remarks/>
        Public Event DeleteFloorCompleted As System.EventHandler(Of DeleteFloorCompletedEventArgs)
        
        '''<remarks/>
        Public Event DeleteCampusMapCompleted As System.EventHandler(Of DeleteCampusMapCompletedEventArgs)
        
        '''<remarks/>
        Public Event PushItemIdUsedCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        '''<remarks/>
        Public Event PushFloorNumberUsedCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        '''<remarks/>
        Public Event RequestFrozenIdListCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        '''<remarks/>
        Public Event GetBuildingsXmlDataCompleted As System.EventHandler(Of GetBuildingsXmlDataCompletedEventArgs)
        
    End Class
    
End Namespace
