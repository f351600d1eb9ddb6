' Declares, on the WCF client for the ManagerApiSoap contract, one public completion event per
' service operation, while ClientBase supplies the channel handling and the class implements the
' contract interface. Each event uses EventHandler with either the plain AsyncCompletedEventArgs
' or an operation-specific args type, so callers subscribe to learn when an asynchronous call has
' ended. The class is partial, so these declarations merge with the rest of the type at compile
' time.
Imports CrashReporterDotNET
Imports System.ServiceModel
Imports System.Windows
Imports SynoRia.WCFHelpers
Imports System.ComponentModel

Namespace RENTETORWebService
    Partial Public Class ManagerApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of SynoRia.RENTETORWebService.ManagerApiSoap)
        Implements SynoRia.RENTETORWebService.ManagerApiSoap

        ''' <summary>
        ''' Plain AsyncCompletedEventArgs exposes only Error, Cancelled and UserState, so handlers
        ''' of this event get no result value and should check Error before treating the push as
        ''' done.
        ''' </summary>
        Public Event PushMessageCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)

        Public Event RequestLoggedInUsersCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)

        Public Event PushLoggedInUserCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)

        Public Event GetLatestPlotterVersionCompleted As EventHandler(Of GetLatestPlotterVersionCompletedEventArgs)

        Public Event GetProjectNameCompleted As EventHandler(Of GetProjectNameCompletedEventArgs)

        Public Event ConnectionTestCompleted As EventHandler(Of ConnectionTestCompletedEventArgs)

        ''' <summary>
        ''' Like the three push and request events above, this uses plain AsyncCompletedEventArgs
        ''' and so delivers no returned data to its handlers.
        ''' </summary>
        Public Event UpdateUserLastLoginDateCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)

        Public Event GetSharedProjectIdsCompleted As EventHandler(Of GetSharedProjectIdsCompletedEventArgs)

        Public Event ValidateUserCompleted As EventHandler(Of ValidateUserCompletedEventArgs)

        Public Event GetUserFolderPathCompleted As EventHandler(Of GetUserFolderPathCompletedEventArgs)

        Public Event GetMapImageByNameCompleted As EventHandler(Of GetMapImageByNameCompletedEventArgs)

        Public Event GetProjectThumbnailCompleted As EventHandler(Of GetProjectThumbnailCompletedEventArgs)

        Public Event SaveMapImageCompleted As EventHandler(Of SaveMapImageCompletedEventArgs)

        Public Event SaveZippedImagesCompleted As EventHandler(Of SaveZippedImagesCompletedEventArgs)

        Public Event DeletePoiListCompleted As EventHandler(Of DeletePoiListCompletedEventArgs)

        Public Event GetDefaultPoiImageListOneExCompleted As EventHandler(Of GetDefaultPoiImageListOneExCompletedEventArgs)

        Public Event GetDefaultPoiImageListTwoExCompleted As EventHandler(Of GetDefaultPoiImageListTwoExCompletedEventArgs)

        Public Event GetDefaultPoiImageListThreeExCompleted As EventHandler(Of GetDefaultPoiImageListThreeExCompletedEventArgs)

        Public Event GetAllPoiImageListNamesCompleted As EventHandler(Of GetAllPoiImageListNamesCompletedEventArgs)
    End Class
End Namespace
