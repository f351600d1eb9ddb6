' Keeps an undo/redo history of graph edits as id-tagged records on two stacks and replays them
' against the node and arc controls and the plotter. Callers store each finished edit with
' SetStateForUndoRedo, which gives it the next id and empties the redo stack. Undo and Redo then
' move entries between the two stacks and send each one, by record type, to the matching reverse
' or replay routine. Move, delete, add and split-arcs records are handled; a split-arcs record is
' replayed through its sub-records. Listeners hear EnableDisableUndoRedoFeature after every store
' and every undo or redo call that runs, and NodeOrArcDeleted when a delete record is stored.
Imports System.ComponentModel

Public Class UndoRedo
    ''' <summary>
    ''' Id given to the next stored record. It only grows, and ClearStacks does not reset it, so
    ''' records pushed after a clear get ids not used before.
    ''' </summary>
    Private UndoRedoItemId As Integer = 0
    ''' <summary>
    ''' Entries pair that id with the record object; undo and redo move the same pair between the
    ''' stacks, so an entry keeps its id in both directions.
    ''' </summary>
    Private UndoStack As New Stack(Of KeyValuePair(Of Integer, Object))
    Private RedoStack As New Stack(Of KeyValuePair(Of Integer, Object))
    Public Event EnableDisableUndoRedoFeature As EventHandler

    Public Delegate Sub NodeOrArcDeletedEventHandler()
    Public Event NodeOrArcDeleted As NodeOrArcDeletedEventHandler

    ''' <summary>
    ''' Its default {-1, -1} equals what CurrentIds reports when both stacks are empty.
    ''' </summary>
    Public Property LastSavedIds As Integer() = {-1, -1}
    ''' <summary>
    ''' Ids of the top undo and top redo entries, or -1 for an empty stack; ElementAt(0) on a Stack
    ''' enumerates from the top, so it reads the last pushed entry without popping it. Example:
    ''' after three stored edits (ids 0, 1, 2) and one undo it returns {1, 2}.
    ''' </summary>
    Public ReadOnly Property CurrentIds As Integer()
        Get
            Dim undoId As Integer = -1
            Dim redoId As Integer = -1

            If UndoStack.Count > 0 Then
                Dim undo As KeyValuePair(Of Integer, Object) = UndoStack.ElementAt(0)
                undoId = undo.Key
            End If

            If RedoStack.Count > 0 Then
                Dim redo As KeyValuePair(Of Integer, Object) = RedoStack.ElementAt(0)
                redoId = redo.Key
            End If

            Return {undoId, redoId}
        End Get
    End Property

    Public ReadOnly Property UndoCount As Integer
        Get
            Return UndoStack.Count
        End Get
    End Property

    Public ReadOnly Property RedoCount As Integer
        Get
            Return RedoStack.Count
        End Get
    End Property

    ''' <summary>
    ''' Empties both histories but leaves UndoRedoItemId counting; no event is raised here.
    ''' </summary>
    Sub ClearStacks()
        UndoStack.Clear()
        RedoStack.Clear()
    End Sub


#Region "Undo-Redo Function"

    ''' <summary>
    ''' Pops the top entry, pushes it onto the redo stack before it is applied, and returns it boxed
    ''' as Object; on an empty stack it returns Nothing, which the callers turn into an empty pair.
    ''' </summary>
    Private Function getUndoMemento() As Object
        If UndoStack.Count >= 1 Then
            Dim item As Object = UndoStack.Pop()
            RedoStack.Push(item)
            Return item
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirror of getUndoMemento: the entry goes back onto the undo stack so the same edit can be
    ''' undone again.
    ''' </summary>
    Private Function getRedoMemento() As Object
        If RedoStack.Count >= 1 Then
            Dim item As Object = RedoStack.Pop()
            UndoStack.Push(item)
            Return item
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Dispatches by record type; Nothing, or a record of none of the four types, fails every check
    ''' and changes nothing.
    ''' </summary>
    Private Sub ApplyMemento(memento As Object, isUndo As Boolean)
        If TypeOf memento Is MoveRecord Then
            If isUndo = True Then
                UndoMove(memento)
            Else
                RedoMove(memento)
            End If
        End If

        If TypeOf memento Is DeleteRecord Then
            If isUndo = True Then
                UndoDelete(memento)
            Else
                RedoDelete(memento)
            End If
        End If

        If TypeOf memento Is AddRecord Then
            If isUndo = True Then
                UndoAdd(memento)
            Else
                RedoAdd(memento)
            End If
        End If

        If TypeOf memento Is SplitArcsRecord Then
            If isUndo = True Then
                UndoSplitArcs(memento)
            Else
                RedoSplitArcs(memento)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is ignored without using up an id. Any stored edit drops the redo history: after two
    ''' undos, a new edit empties the redo stack and those two edits can no longer be redone.
    ''' </summary>
    Private Sub InsertMementoForUndoRedo(memento As Object)
        If memento Is Nothing Then
            Exit Sub
        End If

        UndoStack.Push(New KeyValuePair(Of Integer, Object)(UndoRedoItemId, memento))
        UndoRedoItemId += 1
        RedoStack.Clear()
    End Sub

    Function IsUndoPossible() As Boolean
        If UndoStack.Count >= 1 Then
            Return True
        End If

        Return False
    End Function

    Function IsRedoPossible() As Boolean
        If RedoStack.Count >= 1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' level is how many entries to undo in one call; the check at the top only stops calls on an
    ''' empty history.
    ''' </summary>
    Sub Undo(ByVal level As Integer)
        If IsUndoPossible() = False Then
            Return
        End If

        ' Each pass moves one entry to the redo stack and applies it. If level is below 1, or
        ' passes outrun the stack, the pair holds no memento and ApplyMemento does nothing. The
        ' event is still raised.
        For UndoCount As Integer = 1 To level
            Dim item As KeyValuePair(Of Integer, Object) = getUndoMemento()
            ApplyMemento(item.Value, True)
        Next

        RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same loop as Undo in the other direction: with level 2 and one redo entry, the second pass
    ''' finds nothing, and the event is still raised.
    ''' </summary>
    Sub Redo(ByVal level As Integer)
        If IsRedoPossible() = False Then
            Return
        End If

        For RedoCount As Integer = 1 To level
            Dim item As KeyValuePair(Of Integer, Object) = getRedoMemento()
            ApplyMemento(item.Value, False)
        Next
        RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The enable/disable event fires even when memento is Nothing and nothing was stored.
    ''' NodeOrArcDeleted fires only for a top-level DeleteRecord, not for deletes inside a
    ''' SplitArcsRecord.
    ''' </summary>
    Sub SetStateForUndoRedo(memento As Object)
        InsertMementoForUndoRedo(memento)
        RaiseEvent EnableDisableUndoRedoFeature(Nothing, Nothing)

        If TypeOf memento Is DeleteRecord Then
            RaiseEvent NodeOrArcDeleted()
        End If
    End Sub

#End Region

#Region "Undo-Redo Move"
    ''' <summary>
    ''' Shifts each moved node back by the recorded drag offset: with DragX 30 and DragY -10, X
    ''' drops by 30 and Y rises by 10. Arrow dashes on every attached arc stay hidden until all
    ''' nodes have moved.
    ''' </summary>
    Private Sub UndoMove(mr As MoveRecord)
        For Each El As EllipseControl In mr.EllipseControlList
            For Each ac As ArcControl In El.ArcControls
                ac.ForceHideArrowDashes = True
            Next

            El.X -= mr.DragX
            El.Y -= mr.DragY

            El.UpdateNodePos()
        Next

        GlobalFunctions.DoEvents()

        ' Arrows come back only when end caps are on globally or the arc's temporary direction
        ' flag is set; an arc joining two moved nodes is visited once for each of them.
        For Each El As EllipseControl In mr.EllipseControlList
            For Each ac As ArcControl In El.ArcControls
                ac.ForceHideArrowDashes = False

                If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap _
                        OrElse ac.ShowDirectionArrowTemp = True Then
                    ac.DrawArrowDashes()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same steps as UndoMove with the offset added, so an undo followed by a redo returns each
    ''' node to its dragged position.
    ''' </summary>
    Private Sub RedoMove(mr As MoveRecord)
        For Each El As EllipseControl In mr.EllipseControlList
            For Each ac As ArcControl In El.ArcControls
                ac.ForceHideArrowDashes = True
            Next

            El.X += mr.DragX
            El.Y += mr.DragY

            El.UpdateNodePos()
        Next

        GlobalFunctions.DoEvents()

        For Each El As EllipseControl In mr.EllipseControlList
            For Each ac As ArcControl In El.ArcControls
                ac.ForceHideArrowDashes = False

                If GlobalFunctions.GlobalDisplaySettings.PathShowEndCap _
                        OrElse ac.ShowDirectionArrowTemp = True Then
                    ac.DrawArrowDashes()
                End If
            Next
        Next
    End Sub
#End Region

#Region "Undo-Redo Delete"
    ''' <summary>
    ''' Restores nodes first, then arcs deleted on their own, then the plotter's arc data. Arc
    ''' controls of deleted nodes are still listed in El.ArcControls, because RedoDelete takes them
    ''' off the panel but not off the node, so here they only need re-parenting and rebinding.
    ''' </summary>
    Private Sub UndoDelete(dr As DeleteRecord)
        Dim result As Boolean

        For Each El As EllipseControl In dr.EllipseControlList
            For Each ac As ArcControl In El.ArcControls
                ' A control can only have one parent panel, so it is detached from any current one
                ' before the Add below.
                If IsNothing(ac.Parent) = False Then
                    CType(ac.Parent, Panel).Children.Remove(ac)
                End If

                dr.GraphPanel.ArcsPanel.Children.Add(ac)
                ac.IsDeleted = False
                ac.Selected = False

                ac.SetBinding(ArcControl.ColorBrushProperty,
                              "BindableDisplaySettings.PathColorBrush")
            Next

            If IsNothing(El.Parent) = False Then
                CType(El.Parent, Panel).Children.Remove(El)
            End If

            dr.GraphPanel.NodesPanel.Children.Add(El)
            El.Selected = False

            El.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

            result = dr.GraphPanel.Plotter.AddNode(El.Node)
        Next

        For Each ac As ArcControl In dr.ArcControlList
            If IsNothing(ac.Parent) = False Then
                CType(ac.Parent, Panel).Children.Remove(ac)
            End If

            dr.GraphPanel.ArcsPanel.Children.Add(ac)
            ac.IsDeleted = False
            ac.Selected = False

            ' Arcs deleted on their own were taken off both end nodes by RedoDelete, so they are
            ' registered with both ends again here.
            ac.EllipseEx_Start.AddArcControl(ac)
            ac.EllipseEx_End.AddArcControl(ac)

            ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        Next

        ' Arc data is re-created last, after every node is back in the plotter; two-way arcs go
        ' through Add2Arcs, the rest through AddArc.
        For Each ar As Arc In dr.ArcsList
            If ar.isTwoWay = True Then
                dr.GraphPanel.Plotter.Add2Arcs(ar.StartNode, ar.EndNode, 3, ar.StreetName, False, ar.Passable, ar.isAccessible)
            Else
                dr.GraphPanel.Plotter.AddArc(ar.StartNode, ar.EndNode, 3, ar.StreetName, False, ar.Passable, ar.isAccessible, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes nodes together with all their arc controls, then the arcs listed on their own,
    ''' removing the plotter data and the controls from their panels and marking each arc control
    ''' deleted.
    ''' </summary>
    Private Sub RedoDelete(dr As DeleteRecord)
        Dim ii As Integer, jj As Integer

        For ii = dr.EllipseControlList.Count - 1 To 0 Step -1
            Dim El As EllipseControl = dr.EllipseControlList(ii)

            ' Arc controls are removed from the panel but left in El.ArcControls, which UndoDelete
            ' reads to bring them back.
            For jj = El.ArcControls.Count - 1 To 0 Step -1
                Dim ac As ArcControl = El.ArcControls(jj)

                For Each ar As Arc In ac.Arcs
                    dr.GraphPanel.Plotter.RemoveArc(ar)
                Next

                dr.GraphPanel.ArcsPanel.Children.Remove(ac)
                ac.IsDeleted = True
            Next

            dr.GraphPanel.Plotter.RemoveNode(El.Node)

            dr.GraphPanel.NodesPanel.Children.Remove(El)
        Next

        ' Arcs deleted on their own are also removed from both end nodes' lists, unlike the arcs
        ' of deleted nodes.
        For Each ac As ArcControl In dr.ArcControlList
            For Each ar As Arc In ac.Arcs
                dr.GraphPanel.Plotter.RemoveArc(ar)
            Next

            ac.EllipseEx_Start.RemoveArcControl(ac)
            ac.EllipseEx_End.RemoveArcControl(ac)

            dr.GraphPanel.ArcsPanel.Children.Remove(ac)
            ac.IsDeleted = True
        Next
    End Sub
#End Region

#Region "Undo-Redo Add"
    ''' <summary>
    ''' A single-node record removes only the first node in the list and returns before any arc is
    ''' touched.
    ''' </summary>
    Private Sub UndoAdd(ar As AddRecord)
        If ar.IsSingleNodeOnlyRecord = True Then
            ar.GraphPanel.Plotter.RemoveNode(ar.EllipseControlList(0).Node)
            ar.GraphPanel.NodesPanel.Children.Remove(ar.EllipseControlList(0))
            Exit Sub
        End If

        ' Other records remove every added node, then detach each added arc control from the
        ' plotter, its end nodes and the arcs panel.
        For ii = ar.EllipseControlList.Count - 1 To 0 Step -1
            Dim El As EllipseControl = ar.EllipseControlList(ii)

            ar.GraphPanel.Plotter.RemoveNode(El.Node)
            ar.GraphPanel.NodesPanel.Children.Remove(El)
        Next

        For Each ac As ArcControl In ar.ArcControlList
            For Each Arc As Arc In ac.Arcs
                ar.GraphPanel.Plotter.RemoveArc(Arc)
            Next

            ac.EllipseEx_Start.RemoveArcControl(ac)
            ac.EllipseEx_End.RemoveArcControl(ac)

            ar.GraphPanel.ArcsPanel.Children.Remove(ac)
            ac.IsDeleted = True
        Next
    End Sub

    ''' <summary>
    ''' Replays an add. Single-node records restore only the first node. Otherwise nodes go back
    ''' into the panel and plotter, arc controls are re-parented and re-attached to both ends, and
    ''' arc data is re-created last, as in UndoDelete.
    ''' </summary>
    Private Sub RedoAdd(ar As AddRecord)
        If ar.IsSingleNodeOnlyRecord = True Then
            Dim result2 As Boolean = ar.GraphPanel.Plotter.AddNode(ar.EllipseControlList(0).Node)

            ar.GraphPanel.NodesPanel.Children.Add(ar.EllipseControlList(0))
            ar.EllipseControlList(0).Selected = False

            ar.EllipseControlList(0).SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

            Exit Sub
        End If


        For Each El As EllipseControl In ar.EllipseControlList
            ar.GraphPanel.NodesPanel.Children.Add(El)
            El.Selected = False

            El.SetBinding(EllipseControl.FillProperty, "BindableDisplaySettings.NodeFillColorBrush")

            Dim result As Boolean = ar.GraphPanel.Plotter.AddNode(El.Node)
        Next

        For Each ac As ArcControl In ar.ArcControlList
            ' Detached from any current parent first, as in UndoDelete.
            If IsNothing(ac.Parent) = False Then
                CType(ac.Parent, Panel).Children.Remove(ac)
            End If

            ar.GraphPanel.ArcsPanel.Children.Add(ac)
            ac.IsDeleted = False
            ac.Selected = False

            ac.EllipseEx_Start.AddArcControl(ac)
            ac.EllipseEx_End.AddArcControl(ac)

            ac.SetBinding(ArcControl.ColorBrushProperty, "BindableDisplaySettings.PathColorBrush")
        Next

        For Each Arc As Arc In ar.ArcsList
            If Arc.isTwoWay = True Then
                ar.GraphPanel.Plotter.Add2Arcs(Arc.StartNode, Arc.EndNode, 3, Arc.StreetName, False, Arc.Passable, Arc.isAccessible)
            Else
                ar.GraphPanel.Plotter.AddArc(Arc.StartNode, Arc.EndNode, 3, Arc.StreetName, False, Arc.Passable, Arc.isAccessible, True)
            End If
        Next
    End Sub
#End Region

#Region "Undo-Redo Split-arcs"
    ''' <summary>
    ''' Reverts the composite's sub-records from last to first, so each step is undone against the
    ''' state it produced. Example: for [Delete, Add] this runs UndoAdd, then UndoDelete;
    ''' sub-records of other types, nested split records included, are skipped.
    ''' </summary>
    Private Sub UndoSplitArcs(sa As SplitArcsRecord)
        For ii = sa.AddDeleteRecords.Count - 1 To 0 Step -1
            Dim rec As Object = sa.AddDeleteRecords(ii)
            If TypeOf rec Is DeleteRecord Then
                UndoDelete(rec)
            End If
            If TypeOf rec Is AddRecord Then
                UndoAdd(rec)
            End If
            If TypeOf rec Is MoveRecord Then
                UndoMove(rec)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replays sub-records in their stored order, the reverse of UndoSplitArcs: [Delete, Add] runs
    ''' RedoDelete, then RedoAdd.
    ''' </summary>
    Private Sub RedoSplitArcs(sa As SplitArcsRecord)
        For ii As Integer = 0 To sa.AddDeleteRecords.Count - 1
            Dim rec As Object = sa.AddDeleteRecords(ii)
            If TypeOf rec Is DeleteRecord Then
                RedoDelete(rec)
            End If
            If TypeOf rec Is AddRecord Then
                RedoAdd(rec)
            End If
            If TypeOf rec Is MoveRecord Then
                RedoMove(rec)
            End If
        Next
    End Sub
#End Region

End Class
