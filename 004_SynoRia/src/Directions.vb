''' <summary>
''' Turns an ordered path of Node objects into readable step-by-step directions. TextDirections
''' walks each run of three consecutive nodes and gets the headings of the incoming and outgoing
''' legs from getOrientation. getTurn then maps their difference, or in compass mode the outgoing
''' heading against a reference taken from the first leg, to a phrase from the Language instance.
''' Repeated steps are merged into intersection counts or landmarks, street names come from the arc
''' joining two nodes, and with scaling on, distances from getDistance are multiplied, rounded and
''' labelled with a ScaleUnit unit. The public fields must be set before the call, because
''' TextDirections copies them once at its start.
''' </summary>
Public Class Directions

    ''' <summary>
    ''' Multiplier from raw node coordinates to the reported distance, used only when
    ''' UseDirectionsScale is True.
    ''' </summary>
    Public DirectionsScale As Double = 1
    Public UseDirectionsScale As Boolean = False
    Public DirectionsScaleUnit As ScaleUnit.UnitsOfLength = ScaleUnit.UnitsOfLength.foot
    ''' <summary>
    ''' When True, steps are worded as compass headings instead of left and right turns.
    ''' </summary>
    Public UseCardinalDirections As Boolean = False
    Private prevChemin As Node() = Nothing
    Private prevDirections As String = ""


    ''' <summary>
    ''' Returns an empty string for a null or empty path. The roomNumber of the last node and of the
    ''' middle nodes is read with Equals or Length, so it must not be Nothing.
    ''' </summary>
    Public Function TextDirections(ByVal _PathList As Node()) As String
        If IsNothing(_PathList) OrElse _PathList.Length = 0 Then
            Return ""
        End If
        Dim sDirections As String = ""
        Dim currStreet As String = ""
        Dim nextStreet As String = ""
        Dim angle As Double = 0.0
        Dim startPoint As String = ""
        Dim endPoint As String = ""
        ' The settings are copied once, so the whole text uses one consistent scale and wording
        ' mode.
        Dim pathBeforeDirScale As Double = DirectionsScale
        Dim pathAfterDirScale As Double = DirectionsScale
        Dim pathUseDirScale As Boolean = UseDirectionsScale
        Dim pathUseLeftRight As Boolean = Not UseCardinalDirections
        Dim pointBefore As Node = Nothing
        Dim pointCurr As Node = Nothing
        Dim pointNext As Node = Nothing
        Dim angleBefore As Double
        Dim angleNext As Double
        Dim Instruction As String = ""
        Dim distance As String = ""
        Dim PrevInstruction As String = ""
        Dim indent As String = ""
        Dim TotalIntersectionsPassed As Integer = 0
        Dim SpecialLandMark As String = ""
        Dim walked As Double = 0

        angleNext = 0.0
        angleBefore = 0.0
        currStreet = ""
        nextStreet = ""
        ' Reference heading for compass mode: the first leg's heading minus 180. A path with a
        ' single node keeps 0.
        If _PathList.Length > 1 Then
            angle = getOrientation(_PathList(0), _PathList(1)) - 180
        End If
        'set start and end point display
        If String.IsNullOrEmpty(_PathList(0).roomNumber) Then
            startPoint = _CurrentLang.startPoint
        Else
            startPoint = _PathList(0).roomNumber
        End If
        ' A room number takes priority; the node's description replaces the generic start label
        ' only when the room number is missing.
        If startPoint = _CurrentLang.startPoint Then
            If Not String.IsNullOrEmpty(_PathList(0).roomDescription) Then
                startPoint = _PathList(0).roomDescription
            End If
        End If

        If Not _PathList(_PathList.Length - 1).roomNumber.Equals("") Then
            endPoint = _PathList(_PathList.Length - 1).roomNumber
        Else
            endPoint = _CurrentLang.endPoint
        End If
        ' The end label uses the same priority: room number, then description, then the generic
        ' end text.
        If endPoint = _CurrentLang.endPoint Then
            If Not String.IsNullOrEmpty(_PathList(_PathList.Length - 1).roomDescription) Then
                endPoint = _PathList(_PathList.Length - 1).roomDescription
            End If
        End If

        sDirections = _CurrentLang.strExit & " " & startPoint
        ' By construction, the first leg's heading minus angle is 180. getTurn, called with
        ' useTurn False, therefore returns the behind phrase, or the south phrase in compass mode.
        ' The turn-around prefix is added only if that text contains the turnAround phrase.
        If _PathList.Length >= 2 Then
            Dim firstTurn As String = getTurn(getOrientation(_PathList(0), _PathList(1)) - angle, pathUseLeftRight, False)
            If firstTurn.Contains(_CurrentLang.turnAround) Then
                sDirections = firstTurn & " to " & sDirections.Replace(_CurrentLang.strExit, _CurrentLang.strExit.ToLower)
            End If
        End If

        ' Runs once for each middle node, so a path of fewer than three nodes skips the loop and
        ' gets only the start and arrival text.
        For i As Integer = 0 To _PathList.Length - 3
            currStreet = nextStreet
            nextStreet = ""
            pointBefore = _PathList(i)
            pointCurr = _PathList(i + 1)
            pointNext = _PathList(i + 2)
            ' Distance accumulates over every incoming leg, including steps merged below, until a
            ' line carrying a distance is written.
            walked += getDistance(pointBefore, pointCurr)
            indent = ""
            angleBefore = getOrientation(pointBefore, pointCurr)
            angleNext = getOrientation(pointCurr, pointNext)
            ' Street of the incoming leg; NxtStreet holds the street of the outgoing leg.
            nextStreet = getStreetName(pointBefore, pointCurr)
            Dim NxtStreet As String = getStreetName(pointCurr, pointNext)
            ' Left/right mode measures the change between the two legs. Example: heading 90 then 0
            ' gives -90, a left turn, while 350 then 10 gives -340, which getTurn treats as
            ' straight ahead. Compass mode compares the outgoing heading with the reference angle
            ' instead.
            If pathUseLeftRight Then
                Instruction = getTurn(angleNext - angleBefore, True, True)
            Else
                Instruction = getTurn(angleNext - angle, False, True)
            End If
            ' A step equal to the previous one is folded into a count when it is straight ahead,
            ' or always in compass mode. The last passed node with a room number becomes the
            ' landmark. PrevInstruction is stored after the room number is attached, so a step
            ' that ended at a room never matches the next bare phrase.
            If PrevInstruction = Instruction Then
                If PrevInstruction.Equals(_CurrentLang.turnContinue) OrElse Not pathUseLeftRight Then
                    TotalIntersectionsPassed += 1
                    If pointBefore.roomNumber.Length > 0 Then SpecialLandMark = pointBefore.roomNumber
                    Continue For
                End If
            End If
            ' Before a new line starts, the merged steps close the previous line with either the
            ' count or the landmark, never both, and the counters reset.
            If TotalIntersectionsPassed > 0 Then
                If SpecialLandMark.Equals("") Then
                    sDirections &= " and go through " & TotalIntersectionsPassed.ToString & " intersections"
                End If
                If SpecialLandMark.Length > 0 Then
                    sDirections &= " past " & SpecialLandMark
                End If
                TotalIntersectionsPassed = 0
                SpecialLandMark = ""
            End If
            ' A room at the turning node becomes the target of a straight step or the place of a
            ' turn.
            If Not pointCurr.roomNumber.Equals("") Then
                If Instruction.Equals(_CurrentLang.turnContinue) Then
                    Instruction = "Travel to " & pointCurr.roomNumber
                Else
                    Instruction = Instruction & " at " & pointCurr.roomNumber
                End If
            End If
            PrevInstruction = Instruction
            ' The incoming street is added as "past" when continuing and the outgoing street
            ' carries the room's name, or as "on" when the street differs from the room number.
            If Not nextStreet.Equals("") Then
                If NxtStreet.Equals(pointCurr.roomNumber) And Instruction.Contains(_CurrentLang.turnContinue) Then
                    Instruction = Instruction & " past " & nextStreet
                ElseIf Not nextStreet.Equals(pointCurr.roomNumber) Then
                    Instruction = Instruction & " on " & nextStreet
                End If
            End If
            ' The outgoing street is named when it changes and differs from the room number.
            If Not NxtStreet.Equals("") AndAlso (Not nextStreet.Equals(NxtStreet) And Not NxtStreet.Equals(pointCurr.roomNumber)) Then
                Instruction = Instruction & ", and travel to " & NxtStreet
            End If
            If pathUseDirScale Then
                ' The legs walked since the last line (merged steps included) are measured, and the
                ' text is appended before the line break so it closes the previous line. Example:
                ' 12.4 at scale 2 gives 24.8, shown as 25.
                Dim distanceInt As Integer = CType(Math.Round(walked * pathAfterDirScale, 0), Integer)
                walked = 0
                distance = " (" & CType(distanceInt, String) & " " & ScaleUnit.Unit(DirectionsScaleUnit, distanceInt) & ")"
            End If
            nextStreet = currStreet
            If i = 0 AndAlso nextStreet.Length > 0 Then
                sDirections &= " onto " & nextStreet
            End If
            ' The distance text belongs to the line being closed, so it goes before the line
            ' break; with scaling off, distance stays empty. indent is always empty here.
            sDirections &= distance & vbCrLf & indent & Instruction
        Next

        If pathUseDirScale Then
            ' The arrival line adds the final leg (the whole path when it has fewer than three nodes).
            Dim distanceInt As Integer = CType(Math.Round((walked + getDistance(If(pointCurr, _PathList(0)), _PathList(_PathList.Length - 1))) * pathBeforeDirScale, 0), Integer)
            ' Example: two nodes at (0,0) and (3,4) with scale 2 give (0 + 5) x 2 = 10.
            distance = " (" & CType(distanceInt, String) & " " & ScaleUnit.Unit(DirectionsScaleUnit, distanceInt) & ")"
        End If

        ' A landmark left over from steps merged at the end of the path closes the last line.
        If SpecialLandMark.Length > 0 Then
            sDirections &= " past " & SpecialLandMark
        End If

        sDirections &= " to " & _CurrentLang.strArrive & " " & endPoint & distance

        Return sDirections

    End Function

    ''' <summary>
    ''' Returns a text description to help the user determine if he should turn the direction indicated
    ''' </summary>
    ''' <remarks>angle refers to the orientation difference</remarks>
    ''' <param name="angle"></param>
    ''' <param name="isLR"></param>
    ''' <param name="useTurn"></param>
    ''' <returns></returns>
    Private Function getTurn(ByVal angle As Double, Optional ByVal isLR As Boolean = True, Optional ByVal useTurn As Boolean = True) As String
        Dim turn As String = ""
        If isLR Then
            ' The angle is rounded to a whole number and the first matching Case wins, so shared
            ' bounds go to the earlier Case: 40 and -40 count as ahead, 55 as a slight right and
            ' -55 as a slight left. Negative and positive ranges mirror each other because leg
            ' differences span -360 to 360.
            Select Case Math.Round(angle)
                Case -40I To 40I
                    If useTurn Then
                        turn = _CurrentLang.turnContinue
                    Else
                        turn = _CurrentLang.Ahead
                    End If
                Case -55.0R To -40I
                    If useTurn Then
                        turn = _CurrentLang.turnSlLeft
                    Else
                        turn = _CurrentLang.Slight & _CurrentLang.Left
                    End If
                Case -125.0R To -55.0R
                    If useTurn Then
                        turn = _CurrentLang.turnLeft
                    Else
                        turn = _CurrentLang.Left
                    End If
                Case -140.0R To -125.0R
                    If useTurn Then
                        turn = _CurrentLang.turnShLeft
                    Else
                        turn = _CurrentLang.Sharp & _CurrentLang.Left
                    End If
                Case -215.0R To -140.0R
                    If useTurn Then
                        turn = _CurrentLang.turnAround
                    Else
                        turn = _CurrentLang.Behind
                    End If
                Case -230.0R To -215.0R
                    If useTurn Then
                        turn = _CurrentLang.turnShRight
                    Else
                        turn = _CurrentLang.Sharp & _CurrentLang.Right
                    End If
                Case -305.0R To -230.0R
                    If useTurn Then
                        turn = _CurrentLang.turnRight
                    Else
                        turn = _CurrentLang.Right
                    End If
                Case -320.0R To -305.0R
                    If useTurn Then
                        turn = _CurrentLang.turnSlRight
                    Else
                        turn = _CurrentLang.Slight & _CurrentLang.Right
                    End If
                Case -360.0R To -320.0R
                    If useTurn Then
                        turn = _CurrentLang.turnContinue
                    Else
                        turn = _CurrentLang.Ahead
                    End If
                Case 40.0R To 55.0R
                    If useTurn Then
                        turn = _CurrentLang.turnSlRight
                    Else
                        turn = _CurrentLang.Slight & _CurrentLang.Right
                    End If
                Case 55.0R To 125.0R
                    If useTurn Then
                        turn = _CurrentLang.turnRight
                    Else
                        turn = _CurrentLang.Right
                    End If
                Case 125.0R To 140.0R
                    If useTurn Then
                        turn = _CurrentLang.turnShRight
                    Else
                        turn = _CurrentLang.Sharp & _CurrentLang.Right
                    End If
                Case 140.0R To 215.0R
                    If useTurn Then
                        turn = _CurrentLang.turnAround
                    Else
                        turn = _CurrentLang.Behind
                    End If
                Case 215.0R To 230.0R
                    If useTurn Then
                        turn = _CurrentLang.turnShLeft
                    Else
                        turn = _CurrentLang.Sharp & _CurrentLang.Left
                    End If
                Case 230.0R To 305.0R
                    If useTurn Then
                        turn = _CurrentLang.turnLeft
                    Else
                        turn = _CurrentLang.Left
                    End If
                Case 305.0R To 320.0R
                    If useTurn Then
                        turn = _CurrentLang.turnSlLeft
                    Else
                        turn = _CurrentLang.Slight & _CurrentLang.Left
                    End If
                Case Else
                    If useTurn Then
                        turn = _CurrentLang.turnContinue
                    Else
                        turn = _CurrentLang.Ahead
                    End If
            End Select
        Else
            ' Compass ranges form 45-degree sectors around 0 (north), 90 (east), 180 (south) and
            ' 270 (west), with negative angles mirrored; for example, -90 is west.
            Select Case Math.Round(angle)
                Case -22.5R To 22.5R : turn = _CurrentLang.North
                Case -67.5R To -22.6R : turn = _CurrentLang.North & _CurrentLang.West
                Case -112.5R To -67.6R : turn = _CurrentLang.West
                Case -157.5R To -112.6R : turn = _CurrentLang.South & _CurrentLang.West
                Case -202.5R To -157.6R : turn = _CurrentLang.South
                Case -247.5R To -202.6R : turn = _CurrentLang.South & _CurrentLang.East
                Case -292.5R To -247.6R : turn = _CurrentLang.East
                Case -337.5R To -292.6R : turn = _CurrentLang.North & _CurrentLang.East
                Case -360.0R To -337.6R : turn = _CurrentLang.North
                Case 22.6R To 67.5R : turn = _CurrentLang.North & _CurrentLang.East
                Case 67.6R To 112.5R : turn = _CurrentLang.East
                Case 112.6R To 157.5R : turn = _CurrentLang.South & _CurrentLang.East
                Case 157.6R To 202.5R : turn = _CurrentLang.South
                Case 202.6R To 247.5R : turn = _CurrentLang.South & _CurrentLang.West
                Case 247.6R To 292.5R : turn = _CurrentLang.West
                Case 292.6R To 337.5R : turn = _CurrentLang.North & _CurrentLang.West
                Case Else 'problem angle, just travel to that direction
                    turn = _CurrentLang.North
            End Select
            ' In turn mode, the compass word is prefixed with the Turn phrase.
            If useTurn Then turn = _CurrentLang.Turn & turn
        End If
        Return turn
    End Function

    'get the street that connects 2 points
    Private Function getStreetName(ByVal p1 As Node, ByVal p2 As Node) As String
        ' The street is read from the arc that p1 reports toward p2.
        Return p1.ArcGoingTo(p2).StreetName
    End Function

    ''' <summary>
    ''' Builds p2 straight above center (smaller Y) at the same distance as p1, then doubles the
    ''' angle of the chord from p2 to p1. This gives a clockwise heading from up, in the range 0 to
    ''' 360. Example: center (0,0) and p1 (1,0) put p2 at (0,-1), Atan2(1,1) is 45, doubled 90. A p1
    ''' at (-1,0) gives 270, and equal points give 0.
    ''' </summary>
    Public Function getOrientation(ByVal center As Node, ByVal p1 As Node) As Double
        Dim p2 As New Node(center.X, center.Y - Math.Sqrt(Math.Abs(p1.X - center.X) * Math.Abs(p1.X - center.X) + Math.Abs(p1.Y - center.Y) * Math.Abs(p1.Y - center.Y)), 0)
        Return 2 * Math.Atan2(p1.Y - p2.Y, p1.X - p2.X) * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Spells out a compass abbreviation; any other input, lowercase included, returns an empty
    ''' string.
    ''' </summary>
    Public Function toText(ByVal dir As String) As String
        Dim dirstring As String = ""
        Select Case dir
            Case "SW" : dirstring = "South West"
            Case "NE" : dirstring = "North East"
            Case "NW" : dirstring = "North West"
            Case "SE" : dirstring = "South East"
            Case "W" : dirstring = "West"
            Case "S" : dirstring = "South"
            Case "N" : dirstring = "North"
            Case "E" : dirstring = "East"
        End Select
        Return dirstring
    End Function

    ''' <summary>
    ''' Straight-line distance, for example 5 from (0,0) to (3,4); returns -1 if either node is
    ''' Nothing.
    ''' </summary>
    Private Function getDistance(ByVal point1 As Node, ByVal point2 As Node) As Double
        If IsNothing(point1) OrElse IsNothing(point2) Then Return -1
        Return Math.Sqrt(Math.Pow(point2.X - point1.X, 2) + Math.Pow(point2.Y - point1.Y, 2))
    End Function

    ''' <summary>
    ''' Source of every phrase in the generated text, so the output wording follows this instance.
    ''' </summary>
    Private _CurrentLang As New Language

    Public numPixels As Integer = 1
    Public numUnits As Integer = 1

End Class
