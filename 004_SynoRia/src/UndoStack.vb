' Defines plain record objects that describe graph edits (adds, deletes, moves and arc splits) by
' holding references to the affected controls and arcs. Controls passed to a constructor are
' copied into the record's own new list. Arc lists and the SplitArcsRecord list are stored as the
' caller's list object itself, so later changes to those lists show in the record.
Imports System.Windows.Controls

Public Class AddRecord

#Region "properties"
    Public GraphPanel As GraphPanel
    Public EllipseControlList As New List(Of EllipseControl)
    Public ArcControlList As New List(Of ArcControl)
    Public ArcsList As New List(Of Arc)
    ''' <summary>
    ''' True only when the single-ellipse constructor is called with True; the arc constructors
    ''' leave it False.
    ''' </summary>
    Public IsSingleNodeOnlyRecord As Boolean = False

#End Region

#Region "constructor"
    ''' <summary>
    ''' Records one ellipse control; ArcsList stays a new empty list.
    ''' </summary>
    Public Sub New(gp As GraphPanel, ec As EllipseControl, _IsSingleNodeOnlyRecord As Boolean)
        GraphPanel = gp
        EllipseControlList.Add(ec)
        IsSingleNodeOnlyRecord = _IsSingleNodeOnlyRecord
    End Sub

    ''' <summary>
    ''' Records one arc control together with the caller's arc list.
    ''' </summary>
    Public Sub New(gp As GraphPanel, ac As ArcControl, aList As List(Of Arc))
        ArcControlList.Add(ac)
        ArcsList = aList
        GraphPanel = gp
    End Sub

    ''' <summary>
    ''' Records an arc control plus every ellipse in the array, in array order.
    ''' </summary>
    Public Sub New(gp As GraphPanel, ac As ArcControl, ecList() As EllipseControl, aList As List(Of Arc))
        ArcControlList.Add(ac)
        For Each ec As EllipseControl In ecList
            EllipseControlList.Add(ec)
        Next
        ArcsList = aList
        GraphPanel = gp
    End Sub
#End Region

End Class

''' <summary>
''' Holds what a delete removed. Each overload fills only the control lists it receives, and leaves
''' the others empty.
''' </summary>
Public Class DeleteRecord

#Region "properties"
    Public GraphPanel As GraphPanel
    Public EllipseControlList As New List(Of EllipseControl)
    Public ArcControlList As New List(Of ArcControl)
    Public ArcsList As New List(Of Arc)
#End Region

#Region "constructor"
    'pass the lists for shallow copy:
    Public Sub New(gp As GraphPanel, ecList As List(Of EllipseControl), aList As List(Of Arc))
        For Each ec As EllipseControl In ecList
            EllipseControlList.Add(ec)
        Next

        ' The same list object is kept, not a copy of its items.
        ArcsList = aList
        GraphPanel = gp
    End Sub

    'pass the lists for shallow copy:
    Public Sub New(gp As GraphPanel, acList As List(Of ArcControl), aList As List(Of Arc))
        For Each ac As ArcControl In acList
            ArcControlList.Add(ac)
        Next

        ArcsList = aList
        GraphPanel = gp
    End Sub

    'pass the lists for shallow copy:
    Public Sub New(gp As GraphPanel, acList As List(Of ArcControl), ecList As List(Of EllipseControl), aList As List(Of Arc))
        For Each ac As ArcControl In acList
            ArcControlList.Add(ac)
        Next

        For Each ec As EllipseControl In ecList
            EllipseControlList.Add(ec)
        Next

        ArcsList = aList
        GraphPanel = gp
    End Sub

    ''' <summary>
    ''' Single-ellipse form; ArcControlList stays empty.
    ''' </summary>
    Public Sub New(gp As GraphPanel, ec As EllipseControl, aList As List(Of Arc))
        EllipseControlList.Add(ec)
        ArcsList = aList
        GraphPanel = gp
    End Sub

    Public Sub New(gp As GraphPanel, ac As ArcControl, aList As List(Of Arc))
        ArcControlList.Add(ac)
        ArcsList = aList
        GraphPanel = gp
    End Sub
#End Region

End Class
	
''' <summary>
''' Holds the list of ellipse controls together with the x and y values given for them. Unlike the
''' other records, it keeps no GraphPanel.
''' </summary>
Public Class MoveRecord

#Region "properties"
    Public EllipseControlList As New List(Of EllipseControl)
    Public dragX As Double
    Public dragY As Double
#End Region

#Region "constructor"
    Public Sub New(x As Double, y As Double, ecList As List(Of EllipseControl))
        dragX = x
        dragY = y

        For Each ec As EllipseControl In ecList
            EllipseControlList.Add(ec)
        Next
    End Sub
    
    Public Sub New(x As Double, y As Double, ecList As UIElementCollection)
        dragX = x
        dragY = y

        For Each o As Object In ecList
            ' Each child of the collection is cast to EllipseControl, so any other element type
            ' makes the constructor throw InvalidCastException.
            EllipseControlList.Add(CType(o, EllipseControl))
        Next
    End Sub

    Public Sub New(x As Double, y As Double, ec As EllipseControl)
        dragX = x
        dragY = y

        EllipseControlList.Add(ec)
    End Sub

    Public Sub New(x As Double, y As Double, ecList() As EllipseControl)
        dragX = x
        dragY = y

        For Each ec As EllipseControl In ecList
            EllipseControlList.Add(ec)
        Next
    End Sub
#End Region

End Class

''' <summary>
''' Groups the add and delete records that make up one arc split. The list is typed Object, so it
''' can hold records of either class.
''' </summary>
Public Class SplitArcsRecord

#Region "properties"
    ''' <summary>
    ''' Not set by the constructor, so it stays Nothing unless assigned afterwards.
    ''' </summary>
    Public GraphPanel As GraphPanel
    Public AddDeleteRecords As New List(Of Object)
#End Region

#Region "constructor"
    Public Sub New(Records As List(Of Object))
        ' Replaces the initial empty list with the caller's list object itself.
        AddDeleteRecords = Records
    End Sub
#End Region

End Class
