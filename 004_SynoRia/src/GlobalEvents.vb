''' <summary>
''' Acts as a shared hub for application-wide notifications: code that changes some state calls a
''' Raise method, which raises the matching event to every subscribed handler. Every Raise method
''' except the node-moving stop one raises its event unconditionally, and the stop one uses a flag
''' so a stop event is raised only after a start.
''' </summary>
Public Class GlobalEvents

#Region "Events"
    Public Event ActivePoiListChanged()
    Public Event NodeMovingStopped()
    Public Event NodeMovingStarted()
    Public Event GroupsList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    Public Event DepartmentsList_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    Public Event ElevatorGroups_CollectionChanged()
    Public Event DisplaySettings_PathShowEndCapChanged()
    Public Event CurrentlySelectedBuildingChanged()
    Public Event SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
#End Region


    ''' <summary>
    ''' This is need to avoid a NodeMovingStopped event to fire that is not preceded by
    ''' a NodeMovingStarted event.
    ''' </summary>
    Private NodeMovingStarted_Raised As Boolean = False


#Region "Methods to Raise Events"

    Public Sub Raise_ActivePoiListChanged_Event()
        RaiseEvent ActivePoiListChanged()
    End Sub

    ''' <summary>
    ''' Sets the flag before raising, so a handler that calls Raise_NodeMovingStopped_Event from
    ''' inside the start event still gets its stop event.
    ''' </summary>
    Public Sub Raise_NodeMovingStarted_Event()
        NodeMovingStarted_Raised = True
        RaiseEvent NodeMovingStarted()
    End Sub

    Public Sub Raise_NodeMovingStopped_Event()
        ' The flag is cleared before raising, so a repeated stop call raises nothing; two starts
        ' followed by two stops give two start events but only one stop event.
        If NodeMovingStarted_Raised Then
            NodeMovingStarted_Raised = False
            RaiseEvent NodeMovingStopped()
        End If
    End Sub

    ''' <summary>
    ''' The sender and change arguments supplied by the caller are passed through unchanged, so
    ''' handlers see the list that changed rather than this class.
    ''' </summary>
    Public Sub Raise_GroupsList_CollectionChanged_Event(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        RaiseEvent GroupsList_CollectionChanged(sender, e)
    End Sub

    Public Sub Raise_DepartmentsList_CollectionChanged_Event(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        RaiseEvent DepartmentsList_CollectionChanged(sender, e)
    End Sub

    Public Sub Raise_DisplaySettings_PathShowEndCapChanged()
        RaiseEvent DisplaySettings_PathShowEndCapChanged()
    End Sub

    Public Sub Raise_CurrentlySelectedBuildingChanged()
        RaiseEvent CurrentlySelectedBuildingChanged()
    End Sub

    ''' <summary>
    ''' Nothing compares the two names, so the event is raised even when the old and new tool are
    ''' equal.
    ''' </summary>
    Public Sub Raise_SelectedToolChanged(ByVal OldTool As String, ByVal NewTool As String)
        RaiseEvent SelectedToolChanged(OldTool, NewTool)
    End Sub

    Public Sub Raise_ElevatorGroups_CollectionChanged()
        RaiseEvent ElevatorGroups_CollectionChanged()
    End Sub

#End Region

End Class
