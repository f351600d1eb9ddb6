''' <summary>
''' Records which graph elements one editing action touched, so the panel, ellipse controls, arc
''' controls and arcs stay grouped after the action. Add and delete records each hold a graph panel,
''' two control lists and an arc list, filled by whichever constructor overload fits the action.
''' Control lists always start as new lists that receive the passed elements. The arc list is the
''' caller's own list object, so later changes to it show up in the record. A move record pairs one
''' set of ellipses with a single dragX/dragY pair, and a split record wraps a list of other
''' records.
''' </summary>
Public Class AddRecord
    Public GraphPanel As GraphPanel
    Public EllipseControlList As New List(Of EllipseControl)
    Public ArcControlList As New List(Of ArcControl)
    Public ArcsList As New List(Of Arc)

    Public IsSingleNodeOnlyRecord As Boolean = False

    Public Sub New(ByVal gp As GraphPanel, ByVal ec As EllipseControl, ByVal _IsSingleNodeOnlyRecord As Boolean)
        Me.GraphPanel = gp
        Me.EllipseControlList.Add(ec)
        Me.IsSingleNodeOnlyRecord = _IsSingleNodeOnlyRecord

    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal ac As ArcControl, ByVal aList As List(Of Arc))
        Me.ArcControlList.Add(ac)
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal ac As ArcControl, ByVal ecList As EllipseControl(), ByVal aList As List(Of Arc))
        Me.ArcControlList.Add(ac)
        For Each ec In ecList
            Me.EllipseControlList.Add(ec)
        Next
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub


End Class

Public Class DeleteRecord
    Public GraphPanel As GraphPanel
    Public EllipseControlList As New List(Of EllipseControl)
    Public ArcControlList As New List(Of ArcControl)
    Public ArcsList As New List(Of Arc)

    ''' <summary>
    ''' Overloads that differ only in taking List(Of EllipseControl) or List(Of ArcControl) are
    ''' chosen at compile time by the list's element type.
    ''' </summary>
    Public Sub New(ByVal gp As GraphPanel, ByVal ecList As List(Of EllipseControl), ByVal aList As List(Of Arc))
        For Each ec In ecList
            Me.EllipseControlList.Add(ec)
        Next
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal acList As List(Of ArcControl), ByVal aList As List(Of Arc))
        For Each ac In acList
            Me.ArcControlList.Add(ac)
        Next
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal acList As List(Of ArcControl), ByVal ecList As List(Of EllipseControl), ByVal aList As List(Of Arc))
        For Each _ac In acList
            Me.ArcControlList.Add(_ac)
        Next
        For Each ec In ecList
            Me.EllipseControlList.Add(ec)
        Next

        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal ec As EllipseControl, ByVal aList As List(Of Arc))
        Me.EllipseControlList.Add(ec)
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub

    Public Sub New(ByVal gp As GraphPanel, ByVal ac As ArcControl, ByVal aList As List(Of Arc))
        Me.ArcControlList.Add(ac)
        Me.ArcsList = aList

        Me.GraphPanel = gp
    End Sub


End Class

''' <summary>
''' One dragX/dragY pair is stored for the whole group, so every listed ellipse shares the same two
''' values.
''' </summary>
Public Class MoveRecord
    Public EllipseControlList As New List(Of EllipseControl)
    Public dragX As Double
    Public dragY As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ecList As List(Of EllipseControl))
        dragX = x
        dragY = y
        For Each ec In ecList
            Me.EllipseControlList.Add(ec)
        Next
    End Sub

    ''' <summary>
    ''' Each child of the WPF collection is cast to EllipseControl, so any other element type throws
    ''' InvalidCastException here.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ecList As System.Windows.Controls.UIElementCollection)
        dragX = x
        dragY = y
        For Each ec In ecList
            Me.EllipseControlList.Add(CType(ec, EllipseControl))
        Next
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ec As EllipseControl)
        dragX = x
        dragY = y
        Me.EllipseControlList.Add(ec)

    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal ecList As EllipseControl())
        dragX = x
        dragY = y
        For Each ec In ecList
            Me.EllipseControlList.Add(ec)
        Next
    End Sub
End Class

''' <summary>
''' Several add or delete records are grouped as plain Objects, so readers must test each item's
''' type before using it.
''' </summary>
Public Class SplitArcsRecord
    Public GraphPanel As GraphPanel
    Public AddDeleteRecords As New List(Of Object)

    Public Sub New(ByVal Records As List(Of Object))
        ' The caller's list replaces the empty default list, so both sides share one list object.
        AddDeleteRecords = Records
    End Sub
End Class
