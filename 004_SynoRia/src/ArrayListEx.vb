Imports System
Imports System.Collections

''' <summary>An extended version of the ArrayList class, which allows attaching a handler to the "ArrayListModified" event.</summary>
<Serializable()>
Public Class ArrayListEx : Inherits ArrayList

#Region "Events"
    Public Event ArrayListModified()
#End Region

    Public Overrides Function Add(ByVal value As Object) As Integer
        ' The event fires before the item is stored, so handlers still see the old contents.
        ' Methods that are not overridden, such as Insert, do not raise it.
        RaiseEvent ArrayListModified()
        Return MyBase.Add(value)
    End Function

    Public Overrides Sub Remove(ByVal obj As Object)
        RaiseEvent ArrayListModified()
        MyBase.Remove(obj)
    End Sub

End Class
