Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class GraphPanel
    Inherits UserControl


#Region "Variables"
    'Variables

#End Region

#Region "Validation"


    ''' <summary>
    ''' Returns where segment a crosses segment b, or (NaN, NaN) when they do not cross within both
    ''' segments. Coordinates are rounded to whole units first, the same way IsThereALineToSplit
    ''' rounds them.
    ''' </summary>
    Private Function GetIntersectingPoint(ByVal aPnt1 As Point, ByVal aPnt2 As Point,
ByVal bPnt1 As Point, ByVal bPnt2 As Point) As Point
        Dim Pt1 As Point = New Point(Convert.ToInt32(aPnt1.X), Convert.ToInt32(aPnt1.Y))
        Dim Pt2 As Point = New Point(Convert.ToInt32(aPnt2.X), Convert.ToInt32(aPnt2.Y))
        Dim Pt3 As Point = New Point(Convert.ToInt32(bPnt1.X), Convert.ToInt32(bPnt1.Y))
        Dim Pt4 As Point = New Point(Convert.ToInt32(bPnt2.X), Convert.ToInt32(bPnt2.Y))

        Dim mua As Double, mub As Double
        Dim denom As Double, numera As Double, numerb As Double
        ' Example: a = (0,0)-(10,10) and b = (0,10)-(10,0) give denom = -200 and numera = numerb =
        ' -100, so mua = mub = 0.5 and the result is (5,5).
        denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
        numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
        numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
        ' Parallel or collinear segments give denom = 0, so mua and mub become NaN or Infinity.
        ' Both fail the range test below, which returns the NaN point.
        mua = numera / denom
        mub = numerb / denom


        Dim x As Double, y As Double, Pt3D As Point
        ' Requiring mua and mub to be in 0..1 keeps the crossing on both segments rather than on
        ' the lines that extend them.
        If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
            x = Pt1.X + mua * (Pt2.X - Pt1.X)
            y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
            Pt3D = New Point(x, y)
            Return Pt3D
        End If
        Pt3D = New Point(Double.NaN, Double.NaN)

        Return Pt3D
    End Function

    ''' <summary>
    ''' Moves past a, away from b, by distance units. Example: a = (10,0), b = (0,0) and distance 5
    ''' give (15,0).
    ''' </summary>
    Private Function GetExtendedPoint(a As Vector2, b As Vector2, distance As Integer) As Vector2
        Dim AB As Vector2 = a - b
        Return a + AB.UnitVector * distance
    End Function
#End Region

#Region "Snapping"


    'Angle is in degrees
    Private Function SnapToAngle(ByVal n1 As Node, ByVal n2 As Node, ByVal Angle As Double) As Node
        Dim p1 = New CAD.UnitPoint(n1.X, n1.Y)
        Dim p2 = New CAD.UnitPoint(n2.X, n2.Y)

        ' Any failure in the snap calculation returns Nothing, so callers must handle a missing
        ' node.
        Try
            Dim OP = CAD.HitUtil.OrthoPointD(p1, p2, Angle)
            Dim n As Node = New Node(OP.X, OP.Y, 0)
            Return n
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


#End Region

#Region "Splitting"

    ''' <summary>
    ''' Replaces AC with two arcs, AC's start to EC and EC to AC's end, after moving EC onto
    ''' SplitPoint. isSplittingArcs stays True only while this runs and is cleared on every exit
    ''' path.
    ''' </summary>
    Private Sub SplitPolyLineAtPoint(ByVal AC As ArcControl, ByVal EC As EllipseControl, ByVal SplitPoint As Point)
        isSplittingArcs = True
        Dim UndoList = New List(Of Object)
        Dim NewArcControl1 As ArcControl
        Dim NewArcControl2 As ArcControl
        Dim OldArcsList1 As New List(Of Arc)
        Dim OldACList As New List(Of ArcControl)
        Dim NewACList As New List(Of ArcControl)
        Dim Diff As Vector = SplitPoint - EC.Point

        ' The move is recorded first, so the undo list holds the move, then both adds, then the
        ' delete.
        UndoList.Add(New MoveRecord(Diff.X, Diff.Y, EC))
        EC.X += Diff.X : EC.Y += Diff.Y
        EC.UpdateNodePos()

        Dim EC_Start = AC.EllipseEx_Start
        Dim EC_End = AC.EllipseEx_End
        Dim EC_Split = EC

        'Fill in the Lists with the Arcs to delete/disconnect:
        For Each NA In AC.Arcs
            OldArcsList1.Add(NA)
        Next
        OldACList.Add(AC)

        Dim PC1 As New Media.PointCollection
        Dim EP1_Start, EP1_End As Point
        Dim EN1_Start, EN1_End As Node

        EP1_Start = EC_Start.Point : EN1_Start = EC_Start.Node
        EP1_End = EC_Split.Point : EN1_End = EC_Split.Node


        PC1.Add(EP1_Start)
        PC1.Add(EP1_End)


        NewArcControl1 = AddArcControl(PC1, Colors.PowderBlue, Colors.Black, AC.IsTwoWay, EC_Start, EC_Split, False, False)

        ' If the first arc cannot be made, EC goes back to where it was and no undo state is
        ' registered.
        If IsNothing(NewArcControl1) Then
            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            isSplittingArcs = False
            Exit Sub
        Else
            NewArcControl1.Weight = AC.Weight
            NewArcControl1.DisplayName = AC.DisplayName
            UndoList.Add(New AddRecord(Me, NewArcControl1, NewArcControl1.Arcs))
            NewACList.Add(NewArcControl1)

            EC_Start.AddArcControl(NewArcControl1)
            EC_Split.AddArcControl(NewArcControl1)
        End If

        Dim PC2 As New Media.PointCollection
        Dim EP2_Start, EP2_End As Point

        EP2_Start = EC_Split.Point
        EP2_End = EC_End.Point

        PC2.Add(EP2_Start)
        PC2.Add(EP2_End)


        NewArcControl2 = AddArcControl(PC2, Colors.PowderBlue, Colors.Black, AC.IsTwoWay, EC_Split, EC_End, False, False)

        ' If the second arc fails, the first one is taken off its nodes and the plotter and EC is
        ' moved back. The original AC is still attached at this point.
        If IsNothing(NewArcControl2) Then
            EC_Start.ArcControls.Remove(NewArcControl1)
            EC_End.ArcControls.Remove(NewArcControl1)
            EC_Split.ArcControls.Remove(NewArcControl1)

            For Each na In NewArcControl1.Arcs
                Plotter.RemoveArc(na)
            Next

            EC.X -= Diff.X : EC.Y -= Diff.Y
            EC.UpdateNodePos()
            isSplittingArcs = False
            Exit Sub
        Else
            NewArcControl2.Weight = AC.Weight
            NewArcControl2.DisplayName = AC.DisplayName

            ' AC is detached only after both new arcs exist, so a failed split leaves the original
            ' line connected.
            EC_Start.ArcControls.Remove(AC)
            EC_End.ArcControls.Remove(AC)
            EC_Split.ArcControls.Remove(AC)

            UndoList.Add(New AddRecord(Me, NewArcControl2, NewArcControl2.Arcs))
            NewACList.Add(NewArcControl2)

            EC_Split.AddArcControl(NewArcControl2)
            EC_End.AddArcControl(NewArcControl2)
        End If

        For Each na In OldArcsList1
            Plotter.RemoveArc(na)
        Next

        For Each oldAC In OldACList
            ArcsPanel.Children.Remove(oldAC)
            oldAC.IsDeleted = True
            Dim OldList = New List(Of Arc)
            For Each Arfefe In oldAC.Arcs
                OldList.Add(Arfefe)
            Next
            UndoList.Add(New DeleteRecord(Me, oldAC, OldList))
        Next

        For Each newAC In NewACList
            ArcsPanel.Children.Add(newAC)
        Next

        ' The undo state is registered only after the whole split succeeds.
        UndoRedoManager.SetStateForUndoRedo(New SplitArcsRecord(UndoList))
        isSplittingArcs = False


    End Sub

    Private Function IsThereALineToSplit(ByVal elControl As EllipseControl) As Boolean
        ' Every arc attached to the node is tested before any result is read.
        Dim b_List As New List(Of Boolean)

        For Index = elControl.ArcControls.Count - 1 To 0 Step -1
            b_List.Add(IsThereALineToSplit(elControl.ArcControls(Index)))
        Next

        For Each b In b_List
            If b = True Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Function IsThereALineToSplit(ByVal EllipseControlList As List(Of EllipseControl)) As Boolean
        Dim b_List As New List(Of Boolean)

        For Index = EllipseControlList.Count - 1 To 0 Step -1
            For Index2 = EllipseControlList(Index).ArcControls.Count - 1 To 0 Step -1
                b_List.Add(IsThereALineToSplit(EllipseControlList(Index).ArcControls(Index2)))
            Next

        Next

        For Each b In b_List
            If b = True Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Function IsThereALineToSplit(Optional passedArcControl As ArcControl = Nothing) As Boolean

        If ArcsPanel.Children.Count = 0 Then Return False

        ' With no argument, the last child of ArcsPanel is tested. Every child is cast to
        ' ArcControl.
        Dim AC_B As ArcControl = ArcsPanel.Children(ArcsPanel.Children.Count - 1)

        If Not IsNothing(passedArcControl) Then AC_B = passedArcControl

        If AC_B.IsDeleted = True Then Return False

        Dim AC_A As ArcControl

        For Index = ArcsPanel.Children.Count - 1 To 0 Step -1
            AC_A = ArcsPanel.Children(Index)

            ' Skips the control whose points equal AC_B's, so a line is not tested against itself.
            If AC_A.Points.Equals(AC_B.Points) = False Then
                Dim Pt1 As Point = New Point(Convert.ToInt32(AC_B.Points(0).X), Convert.ToInt32(AC_B.Points(0).Y))
                Dim Pt2 As Point = New Point(Convert.ToInt32(AC_B.Points(1).X), Convert.ToInt32(AC_B.Points(1).Y))
                Dim Pt3 As Point = New Point(Convert.ToInt32(AC_A.Points(0).X), Convert.ToInt32(AC_A.Points(0).Y))
                Dim Pt4 As Point = New Point(Convert.ToInt32(AC_A.Points(1).X), Convert.ToInt32(AC_A.Points(1).Y))

                Dim mua As Double, mub As Double
                Dim denom As Double, numera As Double, numerb As Double
                denom = (Pt4.Y - Pt3.Y) * (Pt2.X - Pt1.X) - (Pt4.X - Pt3.X) * (Pt2.Y - Pt1.Y)
                numera = (Pt4.X - Pt3.X) * (Pt1.Y - Pt3.Y) - (Pt4.Y - Pt3.Y) * (Pt1.X - Pt3.X)
                numerb = (Pt2.X - Pt1.X) * (Pt1.Y - Pt3.Y) - (Pt2.Y - Pt1.Y) * (Pt1.X - Pt3.X)
                mua = numera / denom
                mub = numerb / denom

                Dim x As Double, y As Double, Pt3D As Node
                If mua >= 0.0 AndAlso mua <= 1.0 AndAlso mub >= 0.0 AndAlso mub <= 1.0 Then
                    x = Pt1.X + mua * (Pt2.X - Pt1.X)
                    y = Pt1.Y + mua * (Pt2.Y - Pt1.Y)
                    Pt3D = New Node(x, y, 0)
                    Dim nodeTest = NoeudSousJacent(CInt(Pt3D.X), CInt(Pt3D.Y), 0.5)
                    ' A crossing counts only when no node is already there, so lines that merely
                    ' share an endpoint node are not reported.
                    If Not Plotter.Nodes.Contains(Pt3D) AndAlso IsNothing(nodeTest) Then Return True
                End If
            End If
        Next


        Return False
    End Function
    ''' <summary>
    ''' These ByRef overloads give the same answers as the function overloads, written into result.
    ''' </summary>
    Private Sub IsThereALineToSplit(ByRef result As Boolean, ByVal elControl As EllipseControl)
        Dim b_List As New List(Of Boolean)

        For Index = elControl.ArcControls.Count - 1 To 0 Step -1
            b_List.Add(IsThereALineToSplit(elControl.ArcControls(Index)))
        Next

        For Each b In b_List
            If b = True Then
                result = True
                Exit Sub
            End If
        Next

        result = False

    End Sub

    Private Sub IsThereALineToSplit(ByRef result As Boolean, ByVal EllipseControlList As List(Of EllipseControl))
        Dim b_List As New List(Of Boolean)

        For Index = EllipseControlList.Count - 1 To 0 Step -1
            For Index2 = EllipseControlList(Index).ArcControls.Count - 1 To 0 Step -1
                b_List.Add(IsThereALineToSplit(EllipseControlList(Index).ArcControls(Index2)))
            Next

        Next

        For Each b In b_List
            If b = True Then
                result = True
                Exit Sub
            End If
        Next

        result = False

    End Sub

    Private Sub IsThereALineToSplit(ByRef result As Boolean, Optional passedArcControl As ArcControl = Nothing)


        result = IsThereALineToSplit(passedArcControl)

    End Sub

#End Region

End Class
