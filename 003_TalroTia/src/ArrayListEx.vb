#Region "Imports"

Imports System
Imports System.Collections
#End Region

<Serializable()> Public Class ArrayListEx
    Inherits ArrayList

#Region "Events"
    ''' <summary>
    ''' Raised before the base list changes, so handlers still see the old contents and count.
    ''' </summary>
    Public Event ArrayListModified()
#End Region

    Public Overrides Function Add(ByVal value As Object) As Integer
        RaiseEvent ArrayListModified()
        Return MyBase.Add(value)
    End Function
    Public Overrides Sub Remove(ByVal obj As Object)
        ' Raised even when obj is not in the list and nothing gets removed.
        RaiseEvent ArrayListModified()
        MyBase.Remove(obj)
    End Sub

End Class
