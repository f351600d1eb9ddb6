''' <summary>
''' Keeps a two-stack undo/redo history for a graph editor, where each entry pairs a sequence id
''' with a record of a move, delete, add or arc split. Callers store records through
''' SetStateForUndoRedo. Undo and Redo move entries from one stack onto the other and pass each
''' record to ApplyMemento, which picks a matching pair of methods by the record's type. Those
''' methods change the node and arc controls on the record's graph panel and the matching nodes and
''' arcs in its Plotter together, so the screen and the graph model stay in step. Listeners get
''' EnableDisableUndoRedoFeature after a record is stored or an undo or redo runs, and
''' NodeOrArcDeleted after a delete record is stored.
''' </summary>
Public Class UndoRedo

    ''' <summary>
    ''' Next id to hand out. It grows by one for each stored record and is never reset, not even by
    ''' ClearStacks, so ids stay unique for the life of the instance.
    ''' </summary>
    Dim UndoRedoItemId As Integer = 0

    Public Event EnableDisableUndoRedoFeature As EventHandler
    Public Event NodeOrArcDeleted()

    ''' <summary>
    ''' The top holds the most recent undoable action. Each entry keeps its id as it moves between
    ''' this stack and RedoStack.
    ''' </summary>
    Dim UndoStack As New Stack(Of KeyValuePair(Of Integer, Object))()

    ''' <summary>
    ''' The default {-1, -1} equals what CurrentIds returns when both stacks are empty.
    ''' </summary>
    Public Property LastSavedIds As Integer() = {-1, -1}

    ''' <summary>
    ''' Marks the position in the history by the ids on top of both stacks, with -1 for an empty
    ''' stack; index 0 of a Stack is its most recently pushed entry. Example: after records 0, 1 and
    ''' 2 and one undo, the result is {1, 2}.
    ''' </summary>
    Public ReadOnly Property CurrentIds As Integer()
        Get
            Dim StartId As Integer = -1
            Dim EndtId As Integer = -1
            If UndoStack.Count > 0 Then
                StartId = UndoStack(0).Key
            End If
            If RedoStack.Count > 0 Then
                EndtId = RedoStack(0).Key
            End If
            Return {StartId, EndtId}
        End Get
    End Property


    ReadOnly Property UndoCount As Integer
        Get
            Return UndoStack.Count
        End Get
    End Property

    ReadOnly Property RedoCount As Integer
        Get
            Return RedoStack.Count
        End Get
    End Property

    ''' <summary>
    ''' Clear the undo and redo stakcs
    ''' </summary>
    Public Sub ClearStacks()
        ' Raises no event, unlike Undo, Redo and SetStateForUndoRedo.
        UndoStack.Clear()
        RedoStack.Clear()
    End Sub

    Dim RedoStack As New Stack(Of KeyValuePair(Of Integer, Object))()

    ''' <summary>
    ''' Moves the top entry onto the redo stack and returns it boxed, or returns Nothing when there
    ''' is nothing to undo. The entry is moved before it is applied.
    ''' </summary>
    Private Function getUndoMemento() As Object
        If UndoStack.Count >= 1 Then
            Dim m As Object = UndoStack.Pop()
            RedoStack.Push(m)
            Return m
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Mirror of getUndoMemento: the redo top goes back onto the undo stack so that it can be
    ''' undone again.
    ''' </summary>
    Private Function getRedoMemento() As Object
        If RedoStack.Count >= 1 Then
            Dim m As Object = RedoStack.Pop()
            UndoStack.Push(m)
            Return m
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Chooses the handler by the record's runtime type. A record of any other type, or Nothing,
    ''' changes nothing.
    ''' </summary>
    Private Sub ApplyMemento(memento As Object, isUndo As Boolean)
        If TypeOf memento Is MoveRecord Then
            If isUndo Then
                UndoMove(CType(memento, MoveRecord))
            Else
                RedoMove(CType(memento, MoveRecord))
            End If
        End If

        If TypeOf memento Is DeleteRecord Then
            If isUndo Then
                UndoDelete(CType(memento, DeleteRecord))
            Else
                RedoDelete(CType(memento, DeleteRecord))
            End If
        End If

        If TypeOf memento Is AddRecord Then
            If isUndo Then
                UndoAdd(CType(memento, AddRecord))
            Else
                RedoAdd(CType(memento, AddRecord))
            End If
        End If

        If TypeOf memento Is SplitArcsRecord Then
            If isUndo Then
                UndoSplitArcs(CType(memento, SplitArcsRecord))
            Else
                RedoSplitArcs(CType(memento, SplitArcsRecord))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Nothing is ignored. A new record clears the redo history, so redo only replays actions
    ''' undone since the last new record.
    ''' </summary>
    Private Sub InsertMementoForUndoRedo(memento As Object)
        If Not memento Is Nothing Then
            UndoStack.Push(New KeyValuePair(Of Integer, Object)(UndoRedoItemId, memento))
            UndoRedoItemId += 1
            RedoStack.Clear()
        End If
    End Sub

    Public Function IsUndoPossible() As Boolean
        If UndoStack.Count >= 1 Then Return True
        Return False
    End Function

    Public Function IsRedoPossible() As Boolean
        If RedoStack.Count >= 1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Undoes up to level entries, newest first, and raises the event once at the end. If level is
    ''' larger than the stack depth, the extra passes get Nothing, which converts to an empty pair
    ''' whose Value matches no record type, so they do nothing. Example: with 2 entries and level 3,
    ''' two records are undone. A level of 0 undoes nothing but still raises the event.
    ''' </summary>
    Public Sub Undo(level As Integer)
        If IsUndoPossible() Then
            Dim m As New KeyValuePair(Of Integer, Object)

            For i As Integer = 1 To level
                m = getUndoMemento()
                If Not IsNothing(m) Then
                    ApplyMemento(m.Value, True)
                End If
            Next

            RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Works like Undo in the other direction and replays up to level entries, starting with the
    ''' one undone most recently.
    ''' </summary>
    Public Sub Redo(level As Integer)
        If IsRedoPossible() Then
            Dim m As New KeyValuePair(Of Integer, Object)

            For i = 1 To level
                m = getRedoMemento()
                If Not IsNothing(m) Then
                    ApplyMemento(m.Value, False)
                End If
            Next

            RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Saves the current state onto the Undo/Redo stack so that it is 
    ''' available for Undo/Redo functionality
    ''' </summary>
    ''' <remarks>Do not do a reflist or it will cause a stackoverflow excpetion</remarks>
    Public Sub SetStateForUndoRedo(memento As Object)
        InsertMementoForUndoRedo(memento)
        ' The event is raised even when memento is Nothing and nothing was stored.
        RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)
        ' Only records of type DeleteRecord raise NodeOrArcDeleted.
        If TypeOf memento Is DeleteRecord Then
            RaiseEvent NodeOrArcDeleted()
        End If
    End Sub

    ''' <summary>
    ''' Reverses a drag by subtracting the stored offset from each moved node. Example: a node
    ''' dragged to X 100 with dragX 40 goes back to 60. Arrow dashes on attached arcs stay hidden
    ''' while the nodes move. Afterwards they are redrawn only if end caps are shown globally or the
    ''' arc shows a temporary direction arrow.
    ''' </summary>
    Private Sub UndoMove(mr As MoveRecord)
        For Each ellipse In mr.EllipseControlList
            For Each arc In ellipse.ArcControls
                arc.ForceHideArrowDashes = True
            Next

            ellipse.X -= mr.dragX
            ellipse.Y -= mr.dragY

            ellipse.UpdateNodePos()
        Next

        ' Lets the UI process the position updates before the arrows are redrawn against the new
        ' geometry.
        GlobalFunctions.DoEvents()

        ' An arc that joins two moved nodes is visited once for each node.
        For Each ellipse In mr.EllipseControlList
            For Each arc In ellipse.ArcControls
                arc.ForceHideArrowDashes = False
                If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse arc.ShowDirectionArrowTemp Then arc.DrawArrowDashes()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reapplies the drag by adding the same offset, so an undo followed by a redo puts a node back
    ''' at its dragged position.
    ''' </summary>
    Private Sub RedoMove(mr As MoveRecord)
        For Each ellipse In mr.EllipseControlList
            For Each arc In ellipse.ArcControls
                arc.ForceHideArrowDashes = True
            Next

            ellipse.X += mr.dragX
            ellipse.Y += mr.dragY

            ellipse.UpdateNodePos()
        Next

        GlobalFunctions.DoEvents()

        For Each ellipse In mr.EllipseControlList
            For Each arc In ellipse.ArcControls
                arc.ForceHideArrowDashes = False
                If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap OrElse arc.ShowDirectionArrowTemp Then arc.DrawArrowDashes()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Restores the deleted nodes, then the arcs deleted on their own, then the graph arcs. Arcs
    ''' attached to a deleted node are reached through that node's ArcControls, which RedoDelete
    ''' leaves in place.
    ''' </summary>
    Private Sub UndoDelete(dr As DeleteRecord)
        For Each ellipse In dr.EllipseControlList
            For Each arc In ellipse.ArcControls
                ' A WPF element can have only one parent, so it is detached from its current
                ' parent before it is added.
                If Not IsNothing(arc.Parent) Then CType(arc.Parent, Panel).Children.Remove(arc)
                dr.GraphPanel.ArcsPanel.Children.Add(arc)
                arc.IsDeleted = False
                arc.Selected = False
                arc.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
            Next

            If Not IsNothing(ellipse.Parent) Then CType(ellipse.Parent, Panel).Children.Remove(ellipse)
            dr.GraphPanel.NodesPanel.Children.Add(ellipse)
            ellipse.Selected = False
            ellipse.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

            ' The model node is restored too, so the plotter and the panel agree.
            dr.GraphPanel.Plotter.AddNode(ellipse.Node)

        Next

        ' Arcs deleted on their own are registered again with both end nodes, unlike the arcs
        ' reached through a node above.
        For Each arc In dr.ArcControlList
            If Not IsNothing(arc.Parent) Then CType(arc.Parent, Panel).Children.Remove(arc)
            dr.GraphPanel.ArcsPanel.Children.Add(arc)
            arc.IsDeleted = False
            arc.Selected = False
            arc.EllipseEx_Start.AddArcControl(arc)
            arc.EllipseEx_End.AddArcControl(arc)
            arc.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        Next

        ' Graph arcs are rebuilt from the record's ArcsList, not from each control's Arcs. Two-way
        ' entries go through Add2Arcs.
        For Each a In dr.ArcsList
            If a.isTwoWay Then
                dr.GraphPanel.Plotter.Add2Arcs(a.StartNode, a.EndNode, 3, a.StreetName, False, a.Passable, a.isAccessible)
            Else
                dr.GraphPanel.Plotter.AddArc(a.StartNode, a.EndNode, 3, a.StreetName, False, a.Passable, a.isAccessible, True)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Removes the record's nodes and arcs from the plotter and the panels and marks the arc
    ''' controls deleted. The arcs stay in each node's ArcControls, which is how UndoDelete finds
    ''' them again.
    ''' </summary>
    Private Sub RedoDelete(dr As DeleteRecord)
        For i = dr.EllipseControlList.Count - 1 To 0 Step -1
            Dim ellipse As EllipseControl
            ellipse = dr.EllipseControlList(i)
            For a = ellipse.ArcControls.Count - 1 To 0 Step -1
                Dim arc As ArcControl
                arc = ellipse.ArcControls(a)

                For Each a3 In arc.Arcs
                    dr.GraphPanel.Plotter.RemoveArc(a3, True)
                Next

                dr.GraphPanel.ArcsPanel.Children.Remove(arc)
                arc.IsDeleted = True
            Next

            ' A node leaves the plotter only after all of its graph arcs have been removed.
            dr.GraphPanel.Plotter.RemoveNode(ellipse.Node)
            dr.GraphPanel.NodesPanel.Children.Remove(ellipse)

        Next

        For Each arc In dr.ArcControlList
            For Each a In arc.Arcs
                dr.GraphPanel.Plotter.RemoveArc(a, True)
            Next

            ' Arcs deleted on their own are detached from both end nodes, so the surviving nodes
            ' stop referencing them.
            arc.EllipseEx_Start.RemoveArcControl(arc)
            arc.EllipseEx_End.RemoveArcControl(arc)
            dr.GraphPanel.ArcsPanel.Children.Remove(arc)
            arc.IsDeleted = True
        Next

    End Sub

    ''' <summary>
    ''' Removes what an add created, nodes first and then arcs, each from both the plotter and the
    ''' panels.
    ''' </summary>
    Private Sub UndoAdd(ar As AddRecord)
        If ar.IsSingleNodeOnlyRecord Then
            ' for single nodes we don't want to remove it from the sensor lists just from the drawing layer
            ar.GraphPanel.Plotter.RemoveNode(ar.EllipseControlList(0).Node)
            ar.GraphPanel.NodesPanel.Children.Remove(ar.EllipseControlList(0))
            Exit Sub
        Else
            For i = ar.EllipseControlList.Count - 1 To 0 Step -1
                Dim ellipse As EllipseControl
                ellipse = ar.EllipseControlList(i)
                ar.GraphPanel.Plotter.RemoveNode(ellipse.Node)
                ar.GraphPanel.NodesPanel.Children.Remove(ellipse)
            Next

            For Each arc In ar.ArcControlList
                For Each a In arc.Arcs
                    ar.GraphPanel.Plotter.RemoveArc(a, True)
                Next
                arc.EllipseEx_Start.RemoveArcControl(arc)
                arc.EllipseEx_End.RemoveArcControl(arc)
                ar.GraphPanel.ArcsPanel.Children.Remove(arc)
                arc.IsDeleted = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Restores nodes first, then arc controls, then graph arcs from ArcsList, in the same way
    ''' UndoDelete restores arcs deleted on their own.
    ''' </summary>
    Private Sub RedoAdd(ar As AddRecord)
        If ar.IsSingleNodeOnlyRecord Then
            ' for single nodes we don't want to remove it from the sensor lists just from the drawing layer
            ar.GraphPanel.Plotter.AddNode(ar.EllipseControlList(0).Node)
            ar.GraphPanel.NodesPanel.Children.Add(ar.EllipseControlList(0))
            ar.EllipseControlList(0).Selected = False
            ar.EllipseControlList(0).SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
            Exit Sub
        Else
            For Each ellipse In ar.EllipseControlList
                ar.GraphPanel.NodesPanel.Children.Add(ellipse)
                ellipse.Selected = False
                ellipse.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")
                ar.GraphPanel.Plotter.AddNode(ellipse.Node)
            Next

            For Each arc In ar.ArcControlList
                If Not IsNothing(arc.Parent) Then CType(arc.Parent, Panel).Children.Remove(arc)
                ar.GraphPanel.ArcsPanel.Children.Add(arc)
                arc.IsDeleted = False
                arc.Selected = False
                arc.EllipseEx_Start.AddArcControl(arc)
                arc.EllipseEx_End.AddArcControl(arc)
                arc.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
            Next

            For Each a In ar.ArcsList
                If a.isTwoWay Then
                    ar.GraphPanel.Plotter.Add2Arcs(a.StartNode, a.EndNode, 3, a.StreetName, False, a.Passable, a.isAccessible)
                Else
                    ar.GraphPanel.Plotter.AddArc(a.StartNode, a.EndNode, 3, a.StreetName, False, a.Passable, a.isAccessible, True)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A split is a list of add, delete and move records. Undo replays them from last to first, so
    ''' each step sees the state that came after it. Example: for [Delete, Add, Add], the two adds
    ''' are undone before the delete. Any other record type in the list is skipped.
    ''' </summary>
    Private Sub UndoSplitArcs(sa As SplitArcsRecord)
        For i = sa.AddDeleteRecords.Count - 1 To 0 Step -1
            Dim r = sa.AddDeleteRecords(i)
            If TypeOf r Is DeleteRecord Then
                UndoDelete(r)
            End If

            If TypeOf r Is AddRecord Then
                UndoAdd(r)
            End If

            If TypeOf r Is MoveRecord Then
                UndoMove(r)
            End If
        Next
    End Sub

    Private Sub RedoSplitArcs(sa As SplitArcsRecord)
        ' Redo replays the sub-records in their stored order.
        For i = 0 To sa.AddDeleteRecords.Count - 1
            Dim r = sa.AddDeleteRecords(i)
            If TypeOf r Is DeleteRecord Then
                RedoDelete(r)
            End If

            If TypeOf r Is AddRecord Then
                RedoAdd(r)
            End If

            If TypeOf r Is MoveRecord Then
                RedoMove(r)
            End If
        Next
    End Sub


End Class
