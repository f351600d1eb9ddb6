' Passes app-wide notifications between objects: callers invoke a Raise method and each subscriber
' to the matching event is notified synchronously. Only node moving keeps state, a flag set on
' start so that at most one stop is raised per start.
Imports System.Collections.Specialized

Public Class GlobalEvents
	Public Event ActivePoiListChanged()
	Public Sub Raise_ActivePoiListChanged_Event()
		RaiseEvent ActivePoiListChanged()
	End Sub

	''' <summary>
	''' True from a raised start until the next raised stop; two starts in a row still yield a
	''' single stop.
	''' </summary>
	Private NodeMovingStarted_Raised As Boolean = False
	Public Event NodeMovingStopped()
	Public Sub Raise_NodeMovingStopped_Event()
		' A stop with no earlier start, or a repeated stop, is dropped silently.
		If NodeMovingStarted_Raised = False Then Exit Sub
		' Cleared before raising, so a handler that requests another stop exits here without a
		' second event.
		NodeMovingStarted_Raised = False

		RaiseEvent NodeMovingStopped()
	End Sub

	Public Event NodeMovingStarted()
	Public Sub Raise_NodeMovingStarted_Event()
		NodeMovingStarted_Raised = True

		RaiseEvent NodeMovingStarted()
	End Sub

	Public Event GroupsList_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
	Public Sub Raise_GroupsList_CollectionChanged_Event(sender As Object, e As NotifyCollectionChangedEventArgs)
		RaiseEvent GroupsList_CollectionChanged(sender, e)
	End Sub

	Public Event DepartmentsList_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
	Public Sub Raise_DepartmentsList_CollectionChanged_Event(sender As Object, e As NotifyCollectionChangedEventArgs)
		RaiseEvent DepartmentsList_CollectionChanged(sender, e)
	End Sub

	Public Event DisplaySettings_PathShowEndCapChanged()
	Public Sub Raise_DisplaySettings_PathShowEndCapChanged()
		RaiseEvent DisplaySettings_PathShowEndCapChanged()
	End Sub

	Public Event CurrentlySelectedBuildingChanged()
	Public Sub Raise_CurrentlySelectedBuildingChanged()
		RaiseEvent CurrentlySelectedBuildingChanged()
	End Sub


	Public Event SelectedToolChanged(OldTool As String, NewTool As String)
	Public Sub Raise_SelectedToolChanged(OldTool As String, NewTool As String)
		RaiseEvent SelectedToolChanged(OldTool, NewTool)
	End Sub

	Public Event ElevatorGroups_CollectionChanged()
	Public Sub Raise_ElevatorGroups_CollectionChanged()
		RaiseEvent ElevatorGroups_CollectionChanged()
	End Sub


End Class
