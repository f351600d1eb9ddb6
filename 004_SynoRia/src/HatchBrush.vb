' Builds tiled WPF DrawingBrush patterns from a chosen hatch style and two colours, and exposes
' the current one through a change-notifying Brush property. Each public setter stores its value,
' raises PropertyChanged for itself, and then rebuilds Brush by passing the current style and
' colours to GetHatchBrush. GetHatchBrush picks a tile size and a set of small line, mark or
' rectangle geometries for the style. It lays them over a background rectangle and returns a
' frozen brush that repeats that tile. The helper functions turn integer grid coordinates into
' geometry, and InvertColors swaps the two colours for styles drawn as sparse background marks on
' a foreground fill.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' A new instance has black for both colours, and its Brush stays Nothing until a setter sees a
''' changed value, because only setters call GetHatchBrush.
''' </summary>
Public Class HatchBrush
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Starts at the enum's zero value, so assigning a style equal to that value is treated as no
    ''' change and builds no brush.
    ''' </summary>
    Private _HatchStyle As HatchBrushStyle

    <Category("Common")> _
    Public Property HatchStyle() As HatchBrushStyle
        Get
            Return _HatchStyle
        End Get
        Set(value As HatchBrushStyle)
            ' Skipping equal values avoids a redundant rebuild and a redundant pair of
            ' notifications.
            If value <> _HatchStyle Then
                _HatchStyle = value
                OnPropertyChanged("HatchStyle")
                ' The rebuild reads the other two properties as they are now, so the brush always
                ' reflects all three current values.
                Brush = GetHatchBrush(value, ForeGround, BackGround)
            End If
        End Set
    End Property

    Private _Brush As Brush
    ''' <summary>
    ''' Read-only from outside; every rebuild assigns it through the private setter, which is what
    ''' raises the "Brush" notification.
    ''' </summary>
    Public Property Brush() As Brush
        Get
            Return _Brush
        End Get
        Private Set(ByVal value As Brush)
            ' Compares references, not contents; GetHatchBrush returns a new object on every call,
            ' so any rebuild passes this test and raises "Brush".
            If value IsNot _Brush Then
                _Brush = value
                OnPropertyChanged("Brush")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both colours default to black, so a brush built before either colour is set draws its
    ''' pattern black on black.
    ''' </summary>
    Private _ForeGround As Color = Colors.Black
    <Category("Common")> _
    Public Property ForeGround() As Color
        Get
            Return _ForeGround
        End Get
        Set(value As Color)
            If value <> _ForeGround Then
                _ForeGround = value
                OnPropertyChanged("ForeGround")
                ' Uses the incoming value directly; _ForeGround already holds it, so this gives
                ' the same result as reading ForeGround.
                Brush = GetHatchBrush(HatchStyle, value, BackGround)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same default as the foreground; see ForeGround for how a change rebuilds Brush.
    ''' </summary>
    Private _BackGround As Color = Colors.Black
    <Category("Common")> _
    Public Property BackGround() As Color
        Get
            Return _BackGround
        End Get
        Set(value As Color)
            If value <> _BackGround Then
                _BackGround = value
                OnPropertyChanged("BackGround")
                ' Only a changed background rebuilds here, so passing black to the three-argument
                ' constructor leaves the brush built earlier by the style and foreground setters.
                Brush = GetHatchBrush(HatchStyle, ForeGround, value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Listeners get two events per effective change: the changed property first, then "Brush".
    ''' During the first event Brush still holds the old pattern.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        ' Raised synchronously on the calling thread; with no subscriber, RaiseEvent does nothing.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#Region "Private Functions"
    ''' <summary>
    ''' Returns a new frozen DrawingBrush for the given style and colours. Everything is built from
    ''' the arguments alone, and no field is read or written. A style that matches no case leaves
    ''' the tile at 0 by 0 with an empty foreground group, and the brush is still built and
    ''' returned.
    ''' </summary>
    Private Function GetHatchBrush(ByVal yHatchStyle As HatchBrushStyle, ByVal clrForeColor As Color, ByVal clrBackColor As Color)

        ' CREATE NEW DrawingBrush
        Dim db As New DrawingBrush

        ' CREATE NEW GeometryGroup
        ' WE WILL DRAW OUR GEOMETRY IN THIS OBJECT
        ' THEN WRAP IT IN A DRAWING OBJECT AND
        ' ADD THV THE BACKGROUND AND FOREGROUND DRAWINGS.
        ' THIS DSIGN ALLOWS US TO ONLY DO A SINGLE PASS
        ' ON THE GEOMETRY IN ORDER TO CREATE THE BRUSH
        Dim gg As New GeometryGroup
        ' Extra geometry for some styles. It is stroked or filled with a transparent pen or brush,
        ' and the foreground pattern does not depend on it.
        Dim ggRedHighlight As New GeometryGroup

        ' HATCH BRUSH HAS NUMEROUS WAY OF CREATING PATTERNS.  
        ' THIS EXAMPLE USES THE DEFAULT
        Dim iWidth As Integer = 0
        Dim iHeight As Integer = 0
        ' Selects fill or stroke for the foreground geometry later on. Most cases keep HT_LINE;
        ' only the checkerboards and the solid diamond switch to HT_RECTANGLE.
        Dim T_HatchType As T_HATCHTYPE = T_HATCHTYPE.HT_LINE
        ' When left True, the drawing group is rendered with aliased edges so single-unit marks
        ' stay crisp instead of blurring across neighbouring units.
        Dim bStroke = True   ' IF TRUE, VECTOR OBJECT WILL BE STROKED

        ' ALL IF THIS IS DEPENDENT UPON HOW WE CREATE THE GRAPHIC
        ' IN THE MS PAINT PROGRAM.
        Select Case yHatchStyle
            Case HatchBrushStyle.HS_HORIZONTAL
                iWidth = 8
                iHeight = 8
                ' mp_GLine widens the end by one, so (0,0,7,0) becomes a line from (0,0) to (8,0)
                ' covering the whole tile width.
                gg.Children.Add(mp_GLine(0, 0, 7, 0))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_VERTICAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(0, 0, 0, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' A 16 by 16 tile with four 45-degree segments spaced 8 units apart, so each line
            ' running off an edge continues in the next tile.
            Case HatchBrushStyle.HS_FORWARDDIAGONAL
                iWidth = 16
                iHeight = 16
                ' After mp_GLine extends the end points, this runs (0,12) to (4,16), and the
                ' segment from (4,0) to (16,12) in the tile below continues it without a gap.
                gg.Children.Add(mp_GLine(0, 12, 3, 15))
                gg.Children.Add(mp_GLine(0, 4, 11, 15))
                gg.Children.Add(mp_GLine(4, 0, 15, 11))
                gg.Children.Add(mp_GLine(12, 0, 15, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_BACKWARDDIAGONAL
                iWidth = 16
                iHeight = 16
                gg.Children.Add(mp_GLine(0, 12, 3, 15))
                gg.Children.Add(mp_GLine(0, 4, 11, 15))
                gg.Children.Add(mp_GLine(4, 0, 15, 11))
                gg.Children.Add(mp_GLine(12, 0, 15, 3))
                ' Reuses the forward segments and turns them 90 degrees about the tile centre
                ' (8,8), which flips their slope and keeps the 8-unit spacing.
                gg.Transform = New RotateTransform(90, 8, 8)
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' Lines on the top and left edges of an 8 by 8 tile repeat into a grid of 8-unit
            ' squares; HS_SMALLGRID does the same with 4.
            Case HatchBrushStyle.HS_LARGEGRID
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(0, 0, 7, 0))
                gg.Children.Add(mp_GLine(0, 0, 0, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' A 5 by 5 square turned 45 degrees about (3,3) in a 7 by 7 tile. Because the type
            ' stays HT_LINE, only its outline is stroked.
            Case HatchBrushStyle.HS_DIAGONALCROSS
                iWidth = 7
                iHeight = 7
                gg.Children.Add(mp_GRect(1, 1, 5, 5))
                gg.Transform = New RotateTransform(45, 3, 3)
                T_HatchType = T_HATCHTYPE.HT_LINE
                ' Turning off aliasing lets the rotated outline be antialiased, unlike the
                ' axis-aligned patterns.
                bStroke = False

            ' The percent styles place one-unit diagonal marks from mp_GPoint at grid cells.
            ' Denser percentages use smaller tiles or more marks per tile.
            Case HatchBrushStyle.HS_PERCENT05
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(4, 0))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT10
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(4, 0))
                gg.Children.Add(mp_GPoint(0, 6))
                gg.Children.Add(mp_GPoint(4, 4))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' A 4 by 4 tile with marks at (0,0) and (2,2).
            Case HatchBrushStyle.HS_PERCENT20
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(2, 2))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT25
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(2, 1))
                gg.Children.Add(mp_GPoint(2, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT30
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 3))
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(0, 2))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT40
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(4, 0))
                gg.Children.Add(mp_GPoint(6, 0))

                gg.Children.Add(mp_GPoint(3, 1))
                gg.Children.Add(mp_GPoint(5, 1))
                gg.Children.Add(mp_GPoint(7, 1))

                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(4, 2))
                gg.Children.Add(mp_GPoint(6, 2))

                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(3, 3))
                gg.Children.Add(mp_GPoint(5, 3))
                gg.Children.Add(mp_GPoint(7, 3))

                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(2, 4))
                gg.Children.Add(mp_GPoint(4, 4))
                gg.Children.Add(mp_GPoint(6, 4))

                gg.Children.Add(mp_GPoint(1, 5))
                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(7, 5))

                gg.Children.Add(mp_GPoint(0, 6))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GPoint(4, 6))
                gg.Children.Add(mp_GPoint(6, 6))

                gg.Children.Add(mp_GPoint(1, 7))
                gg.Children.Add(mp_GPoint(3, 7))
                gg.Children.Add(mp_GPoint(5, 7))
                gg.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' The smallest tile here: 2 by 2, with marks in opposite corners, which alternate when
            ' repeated.
            Case HatchBrushStyle.HS_PERCENT50
                iWidth = 2
                iHeight = 2
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT60
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(3, 0))

                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(3, 1))

                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(1, 2))
                gg.Children.Add(mp_GPoint(2, 2))

                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(3, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT70
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(1, 0))
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(3, 0))

                gg.Children.Add(mp_GPoint(0, 1))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(3, 1))

                gg.Children.Add(mp_GPoint(1, 2))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 2))

                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(3, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' Two marks in a 4 by 4 tile, drawn after the colours are swapped, so 2 of the 16
            ' cells show the background colour on a foreground fill.
            Case HatchBrushStyle.HS_PERCENT75
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(0, 2))
                ' Swaps only this method's copies of the colours; the ForeGround and BackGround
                ' properties keep their values.
                InvertColors(clrForeColor, clrBackColor)
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT80
                iWidth = 8
                ' This tile is 8 by 8, so the pattern repeats every 8 units in both directions.
                iHeight = 8
                ' Four marks in background colour on a foreground fill, because of the swap that
                ' follows.
                gg.Children.Add(mp_GPoint(3, 0))
                gg.Children.Add(mp_GPoint(3, 4))
                gg.Children.Add(mp_GPoint(7, 2))
                gg.Children.Add(mp_GPoint(7, 6))
                InvertColors(clrForeColor, clrBackColor)
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PERCENT90
                iWidth = 8
                iHeight = 8
                ' Only two marks in a 64-cell tile, again drawn in background colour after the
                ' swap.
                gg.Children.Add(mp_GPoint(0, 5))
                gg.Children.Add(mp_GPoint(4, 1))
                InvertColors(clrForeColor, clrBackColor)
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' One mark per row stepping down and right across a 4 by 4 tile, so diagonals meet at
            ' the tile edges.
            Case HatchBrushStyle.HS_LIGHTDOWNWARDDIAGONAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_LIGHTUPWARDDIAGONAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(1, 2))
                gg.Children.Add(mp_GPoint(2, 1))
                gg.Children.Add(mp_GPoint(3, 0))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' Two adjacent diagonal runs, one starting at (0,0) and one at (1,0), plus (0,3), give
            ' a diagonal two units thick that wraps across the tile edges.
            Case HatchBrushStyle.HS_DARKDOWNWARDDIAGONAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 3))
                gg.Children.Add(mp_GPoint(1, 0))
                gg.Children.Add(mp_GPoint(2, 1))
                gg.Children.Add(mp_GPoint(3, 2))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DARKUPWARDDIAGONAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(0, 1))
                gg.Children.Add(mp_GPoint(1, 0))

                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 1))

                gg.Children.Add(mp_GPoint(2, 3))
                gg.Children.Add(mp_GPoint(3, 2))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' Three-cell horizontal runs shift right by one per row, wrapping at the edges to form
            ' a wide diagonal band.
            Case HatchBrushStyle.HS_WIDEDOWNWARDDIAGONAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(3, 0, 5, 0))
                gg.Children.Add(mp_GLine(4, 1, 6, 1))
                gg.Children.Add(mp_GLine(5, 2, 7, 2))
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GLine(6, 3, 7, 3))
                gg.Children.Add(mp_GLine(0, 4, 1, 4))
                gg.Children.Add(mp_GPoint(7, 4))
                gg.Children.Add(mp_GLine(0, 5, 2, 5))
                gg.Children.Add(mp_GLine(1, 6, 3, 6))
                gg.Children.Add(mp_GLine(2, 7, 4, 7))

                ' Highlight geometry only; it is stroked with a transparent pen and covered by the
                ' background, so it does not change the visible pattern.
                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_WIDEUPWARDDIAGONAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(4, 0, 6, 0))
                gg.Children.Add(mp_GLine(3, 1, 5, 1))
                gg.Children.Add(mp_GLine(2, 2, 4, 2))
                gg.Children.Add(mp_GLine(1, 3, 3, 3))
                gg.Children.Add(mp_GLine(0, 4, 2, 4))
                gg.Children.Add(mp_GLine(0, 5, 1, 5))
                gg.Children.Add(mp_GPoint(7, 5))
                gg.Children.Add(mp_GPoint(0, 6))
                gg.Children.Add(mp_GLine(6, 6, 7, 6))
                gg.Children.Add(mp_GLine(5, 7, 7, 7))
                ' A full-length highlight diagonal, also transparent and drawn beneath the
                ' background.
                ggRedHighlight.Children.Add(mp_GLine(0, 0, 7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_LIGHTVERTICAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 0, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_LIGHTHORIZONTAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 3, 0))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_NARROWVERTICAL
                iWidth = 2
                iHeight = 2
                gg.Children.Add(mp_GLine(1, 0, 1, 1))
                T_HatchType = T_HATCHTYPE.HT_LINE


            Case HatchBrushStyle.HS_NARROWHORIZONTAL
                iWidth = 2
                iHeight = 2
                gg.Children.Add(mp_GLine(0, 1, 1, 1))
                T_HatchType = T_HATCHTYPE.HT_LINE


            Case HatchBrushStyle.HS_DARKVERTICAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 0, 3))
                gg.Children.Add(mp_GLine(1, 0, 1, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DARKHORIZONTAL
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 3, 0))
                gg.Children.Add(mp_GLine(0, 1, 3, 1))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' Two four-mark diagonal dashes offset 4 units horizontally, with gaps left in rows 0,
            ' 1, 6 and 7.
            Case HatchBrushStyle.HS_DASHEDDOWNWARDDIAGONAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(2, 4))
                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(4, 2))
                gg.Children.Add(mp_GPoint(5, 3))
                gg.Children.Add(mp_GPoint(6, 4))
                gg.Children.Add(mp_GPoint(7, 5))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DASHEDUPWARDDIAGONAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 7))
                gg.Children.Add(mp_GPoint(1, 6))
                gg.Children.Add(mp_GPoint(2, 5))
                gg.Children.Add(mp_GPoint(3, 4))
                gg.Children.Add(mp_GPoint(4, 7))
                gg.Children.Add(mp_GPoint(5, 6))
                gg.Children.Add(mp_GPoint(6, 5))
                gg.Children.Add(mp_GPoint(7, 4))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DASHEDHORIZONTAL
                iWidth = 8
                iHeight = 8
                ' Two 4-unit dashes on rows 0 and 4, offset by half the tile, so dashes alternate
                ' from row to row.
                gg.Children.Add(mp_GLine(4, 0, 7, 0))
                gg.Children.Add(mp_GLine(0, 4, 3, 4))
                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DASHEDVERTICAL
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(0, 0, 0, 1))
                gg.Children.Add(mp_GLine(0, 6, 0, 7))
                gg.Children.Add(mp_GLine(4, 2, 4, 5))
                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' One mark per row in a scattered column order, so the tile has eight isolated marks.
            Case HatchBrushStyle.HS_SMALLCONFETTI
                iWidth = 8
                iHeight = 8

                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(4, 1))
                gg.Children.Add(mp_GPoint(1, 2))
                gg.Children.Add(mp_GPoint(6, 3))
                gg.Children.Add(mp_GPoint(3, 4))
                gg.Children.Add(mp_GPoint(7, 5))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GPoint(5, 7))

                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_LARGECONFETTI
                iWidth = 8
                iHeight = 8

                ' Two-unit vertical strokes placed side by side form larger flecks than the small
                ' confetti.
                gg.Children.Add(mp_GLine(0, 1, 0, 2))
                gg.Children.Add(mp_GLine(0, 6, 0, 7))
                gg.Children.Add(mp_GLine(1, 6, 1, 7))
                gg.Children.Add(mp_GLine(2, 2, 2, 3))
                gg.Children.Add(mp_GLine(3, 2, 3, 3))
                gg.Children.Add(mp_GLine(3, 5, 3, 6))
                gg.Children.Add(mp_GLine(4, 0, 4, 1))
                gg.Children.Add(mp_GLine(4, 5, 4, 6))
                gg.Children.Add(mp_GLine(5, 0, 5, 1))
                gg.Children.Add(mp_GLine(6, 4, 6, 5))
                gg.Children.Add(mp_GLine(7, 1, 7, 2))
                gg.Children.Add(mp_GLine(7, 4, 7, 5))

                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_ZIGZAG
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GLine(3, 3, 4, 3))

                gg.Children.Add(mp_GPoint(5, 2))
                gg.Children.Add(mp_GPoint(6, 1))
                gg.Children.Add(mp_GPoint(7, 0))

                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(1, 5))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GLine(3, 7, 4, 7))

                gg.Children.Add(mp_GPoint(5, 6))
                gg.Children.Add(mp_GPoint(6, 5))
                gg.Children.Add(mp_GPoint(7, 4))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_WAVE
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(2, 0))
                gg.Children.Add(mp_GPoint(5, 0))
                gg.Children.Add(mp_GPoint(7, 0))

                gg.Children.Add(mp_GLine(0, 2, 1, 2))
                gg.Children.Add(mp_GLine(3, 4, 4, 4))

                gg.Children.Add(mp_GPoint(2, 4))
                gg.Children.Add(mp_GPoint(5, 4))
                gg.Children.Add(mp_GPoint(7, 4))

                gg.Children.Add(mp_GLine(0, 6, 1, 6))
                ' y=8 lies on the tile's lower edge, one unit beyond the last row used by the
                ' other marks.
                gg.Children.Add(mp_GLine(3, 8, 4, 8))

                ggRedHighlight.Children.Add(mp_GPoint(0, 0))
                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DIAGONALBRICK
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 7))
                gg.Children.Add(mp_GPoint(1, 6))
                gg.Children.Add(mp_GPoint(2, 5))
                gg.Children.Add(mp_GPoint(3, 4))
                gg.Children.Add(mp_GPoint(4, 3))
                gg.Children.Add(mp_GPoint(5, 2))
                gg.Children.Add(mp_GPoint(6, 1))
                gg.Children.Add(mp_GPoint(7, 0))
                gg.Children.Add(mp_GPoint(4, 4))
                gg.Children.Add(mp_GPoint(5, 5))
                gg.Children.Add(mp_GPoint(6, 6))
                gg.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_HORIZONTALBRICK
                iWidth = 8
                iHeight = 8

                gg.Children.Add(mp_GPoint(4, 0))
                gg.Children.Add(mp_GPoint(4, 1))
                ' The vertical mortar line spans rows 1 to 6 after extension, and the marks at x=4
                ' sit between the two horizontal lines, so alternate courses are offset by half a
                ' brick.
                gg.Children.Add(mp_GLine(0, 1, 0, 5))
                gg.Children.Add(mp_GPoint(4, 6))
                gg.Children.Add(mp_GPoint(4, 7))

                gg.Children.Add(mp_GLine(1, 2, 7, 2))
                gg.Children.Add(mp_GLine(1, 6, 7, 6))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_WEAVE
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(1, 1))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(3, 1))

                gg.Children.Add(mp_GPoint(4, 0))
                gg.Children.Add(mp_GPoint(5, 1))
                gg.Children.Add(mp_GPoint(6, 2))
                gg.Children.Add(mp_GPoint(7, 3))
                gg.Children.Add(mp_GPoint(5, 3))
                gg.Children.Add(mp_GPoint(4, 4))

                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GPoint(1, 7))
                gg.Children.Add(mp_GPoint(3, 7))
                gg.Children.Add(mp_GPoint(5, 5))
                gg.Children.Add(mp_GPoint(6, 6))
                gg.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_PLAID
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GLine(0, 0, 3, 0))
                gg.Children.Add(mp_GLine(0, 1, 3, 1))

                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(4, 2))
                gg.Children.Add(mp_GPoint(6, 2))

                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(3, 3))
                gg.Children.Add(mp_GPoint(5, 3))
                gg.Children.Add(mp_GPoint(7, 3))

                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(2, 4))
                gg.Children.Add(mp_GPoint(4, 4))
                gg.Children.Add(mp_GPoint(6, 4))

                gg.Children.Add(mp_GPoint(1, 5))
                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(5, 5))
                gg.Children.Add(mp_GPoint(7, 5))


                gg.Children.Add(mp_GLine(0, 6, 3, 6))
                gg.Children.Add(mp_GLine(0, 7, 3, 7))

                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DIVOT
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 1))
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(3, 7))
                gg.Children.Add(mp_GPoint(4, 6))
                gg.Children.Add(mp_GPoint(7, 2))

                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DOTTEDGRID
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(1, 6))
                gg.Children.Add(mp_GPoint(3, 6))
                gg.Children.Add(mp_GPoint(5, 6))
                gg.Children.Add(mp_GPoint(7, 6))
                gg.Children.Add(mp_GPoint(7, 4))
                gg.Children.Add(mp_GPoint(7, 2))
                gg.Children.Add(mp_GPoint(7, 0))

                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_DOTTEDDIAMOND
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 0))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(4, 4))
                gg.Children.Add(mp_GPoint(6, 6))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GPoint(6, 2))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_SHINGLE
                iWidth = 8
                iHeight = 8
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(1, 4))
                gg.Children.Add(mp_GPoint(2, 5))
                gg.Children.Add(mp_GPoint(3, 5))
                gg.Children.Add(mp_GPoint(4, 6))
                gg.Children.Add(mp_GPoint(5, 6))
                gg.Children.Add(mp_GPoint(6, 7))
                gg.Children.Add(mp_GPoint(4, 4))
                gg.Children.Add(mp_GPoint(5, 3))
                gg.Children.Add(mp_GPoint(6, 2))
                gg.Children.Add(mp_GPoint(7, 2))
                gg.Children.Add(mp_GPoint(7, 0))
                gg.Children.Add(mp_GPoint(7, 1))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_TRELLIS
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 3, 0))
                gg.Children.Add(mp_GLine(1, 1, 2, 1))
                gg.Children.Add(mp_GLine(0, 2, 3, 2))
                gg.Children.Add(mp_GPoint(0, 3))
                gg.Children.Add(mp_GPoint(3, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            ' The marks are drawn in background colour over a foreground fill, because
            ' InvertColors is called at the end of this case.
            Case HatchBrushStyle.HS_SPHERE
                iWidth = 8
                iHeight = 8

                gg.Children.Add(mp_GLine(1, 0, 3, 0))
                gg.Children.Add(mp_GLine(1, 1, 3, 1))

                gg.Children.Add(mp_GPoint(0, 2))
                gg.Children.Add(mp_GPoint(4, 2))

                gg.Children.Add(mp_GLine(1, 3, 2, 3))

                gg.Children.Add(mp_GPoint(0, 6))
                gg.Children.Add(mp_GPoint(4, 6))

                gg.Children.Add(mp_GLine(1, 7, 3, 7))
                gg.Children.Add(mp_GLine(5, 7, 6, 7))

                gg.Children.Add(mp_GLine(5, 3, 7, 3))
                gg.Children.Add(mp_GLine(5, 4, 7, 4))
                gg.Children.Add(mp_GLine(5, 5, 7, 5))
                ggRedHighlight.Children.Add(mp_GPoint(7, 7))
                InvertColors(clrForeColor, clrBackColor)
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_SMALLGRID
                iWidth = 4
                iHeight = 4
                gg.Children.Add(mp_GLine(0, 0, 3, 0))
                gg.Children.Add(mp_GLine(0, 0, 0, 3))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_SMALLCHECKERBOARD
                iWidth = 4
                iHeight = 4
                ' Two filled 2 by 2 squares in opposite quarters of a 4 by 4 tile repeat into a
                ' checkerboard of 2-unit squares.
                gg.Children.Add(mp_GRect(0, 0, 2, 2))
                gg.Children.Add(mp_GRect(2, 2, 2, 2))
                ' Rectangles are filled, not outlined, so the squares show as solid blocks of
                ' foreground colour.
                T_HatchType = T_HATCHTYPE.HT_RECTANGLE

            Case HatchBrushStyle.HS_LARGECHECKERBOARD
                iWidth = 8
                iHeight = 8
                ' Same layout as the small checkerboard, doubled to 4-unit squares in an 8 by 8
                ' tile.
                gg.Children.Add(mp_GRect(0, 0, 4, 4))
                gg.Children.Add(mp_GRect(4, 4, 4, 4))
                T_HatchType = T_HATCHTYPE.HT_RECTANGLE

            Case HatchBrushStyle.HS_OUTLINEDDIAMOND
                iWidth = 8
                iHeight = 8
                ' Marks trace a diamond touching the midpoint of each tile edge, and neighbouring
                ' tiles share those points.
                gg.Children.Add(mp_GPoint(0, 4))
                gg.Children.Add(mp_GPoint(1, 3))
                gg.Children.Add(mp_GPoint(2, 2))
                gg.Children.Add(mp_GPoint(3, 1))
                gg.Children.Add(mp_GPoint(4, 0))
                gg.Children.Add(mp_GPoint(5, 1))
                gg.Children.Add(mp_GPoint(6, 2))
                gg.Children.Add(mp_GPoint(7, 3))
                gg.Children.Add(mp_GPoint(7, 5))
                gg.Children.Add(mp_GPoint(6, 6))
                gg.Children.Add(mp_GPoint(5, 7))
                gg.Children.Add(mp_GPoint(3, 7))
                gg.Children.Add(mp_GPoint(2, 6))
                gg.Children.Add(mp_GPoint(1, 5))
                T_HatchType = T_HATCHTYPE.HT_LINE

            Case HatchBrushStyle.HS_SOLIDDIAMOND
                iWidth = 7
                iHeight = 7
                ' The same rotated square as HS_DIAGONALCROSS, but filled and drawn with aliased
                ' edges, since bStroke stays True.
                gg.Children.Add(mp_GRect(1, 1, 5, 5))
                gg.Transform = New RotateTransform(45, 3, 3)
                T_HatchType = T_HATCHTYPE.HT_RECTANGLE
        End Select

        ' CREATE FOREGROUND AND BACKGROUND DRAWINGS AND FORCE THEM FROZEN
        ' TO INCREASE PERFORMANCE.
        ' THIS IS CRITICAL BECAUSE THESE OBJECTS ARE DRAWN SO MANY TIMES
        Dim gb As New GeometryDrawing( _
            New SolidColorBrush(clrBackColor), _
            Nothing, _
            New RectangleGeometry(New Rect(0.0, 0.0, iWidth, iHeight)))

        Dim bForeGround As New SolidColorBrush(clrForeColor)
        ' One-unit pen, matching the unit grid used by every case.
        Dim pForeGround As New Pen(bForeGround, 1)
        ' Frozen brushes and pens are read-only, so WPF does not track changes on objects drawn
        ' for every tile.
        bForeGround.Freeze()
        pForeGround.Freeze()

        ' The highlight brush and pen are built on every call, even when no highlight geometry exists.
        Dim bRedHighlight As New SolidColorBrush(Colors.Transparent)
        ' The highlight pen uses the same one-unit width as the foreground pen.
        Dim pRedHighlight As New Pen(bRedHighlight, 1)
        bRedHighlight.Freeze()
        pRedHighlight.Freeze()


        ' Stays Nothing only if T_HatchType held a value outside the enum, which none of the cases
        ' assign.
        Dim gdForeground As GeometryDrawing = Nothing
        Dim gdRedHighlight As GeometryDrawing = Nothing

        ' CREATE FOREGROUND DRAWING USING ON OF THE TWO METHODS ABOVE
        Select Case T_HatchType
            ' Filled shapes take the brush and no pen.
            Case T_HATCHTYPE.HT_RECTANGLE
                gdForeground = New GeometryDrawing(bForeGround, Nothing, gg)
                If (ggRedHighlight.Children.Count > 0) Then
                    gdRedHighlight = New GeometryDrawing(bRedHighlight, Nothing, ggRedHighlight)
                End If
            Case T_HATCHTYPE.HT_LINE
                ' Line styles take only the pen, so the one-unit marks and lines are stroked, not
                ' filled.
                gdForeground = New GeometryDrawing(Nothing, pForeGround, gg)
                ' The highlight drawing is created only when the style added highlight geometry.
                If (ggRedHighlight.Children.Count > 0) Then
                    gdRedHighlight = New GeometryDrawing(Nothing, pRedHighlight, ggRedHighlight)
                End If
        End Select

        ' CREATE DRAWING GROUP TO HOLD THE BACKGROUND AND FOREGROUND DRAWINGS
        Dim dg As New DrawingGroup()
        If (bStroke) Then
            ' Set on the group, so it covers the background and every child drawing.
            dg.SetValue(RenderOptions.EdgeModeProperty, EdgeMode.Aliased)
        End If
        ' The highlight drawing goes in first, so the background rectangle added next is painted
        ' over it. It is transparent, so it never shows through the background.
        If gdRedHighlight IsNot Nothing Then
            dg.Children.Add(gdRedHighlight)
        End If
        ' The background rectangle is drawn before the foreground, so the pattern paints on top of
        ' a full tile of background colour.
        dg.Children.Add(gb)
        dg.Children.Add(gdForeground)

        ' COMPLETE THE BRUSH
        db.Drawing = dg
        ' Content keeps its natural size and is not stretched to fill the viewport.
        db.Stretch = Stretch.None
        ' Absolute units make the tile a fixed size in the painted area's coordinates rather than
        ' a fraction of the area's size.
        db.ViewportUnits = BrushMappingMode.Absolute
        ' Example: HS_PERCENT50 gives a 2 by 2 viewport, so the pattern repeats every 2 units
        ' however large the filled area is.
        db.Viewport = New Rect(0, 0, iWidth, iHeight)
        ' Tile mode repeats the viewport across the whole filled area.
        db.TileMode = TileMode.Tile
        ' Freezing makes the result read-only before it is returned. A new pattern means calling
        ' this again, not editing the old brush.
        db.Freeze()
        Return db
    End Function


    ''' <summary>
    ''' Converts inclusive grid end points to a line that covers the last cell. It assumes X1 &lt;=
    ''' X2 and Y1 &lt;= Y2, because only the end value is increased.
    ''' </summary>
    Private Function mp_GLine(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As System.Windows.Media.LineGeometry
        If X1 <> X2 Then
            ' Example: (0,0,7,0) becomes (0,0) to (8,0), eight units long, covering cells 0
            ' through 7.
            X2 = X2 + 1
        End If
        ' A coordinate that is equal at both ends stays unchanged, so a horizontal line keeps its
        ' row and a vertical line keeps its column.
        If Y1 <> Y2 Then
            Y2 = Y2 + 1
        End If
        Return New LineGeometry(New Point(X1, Y1), New Point(X2, Y2))
    End Function


    ''' <summary>
    ''' Represents a single grid cell as a one-unit diagonal segment from (X1,Y1) to (X1+1,Y1+1).
    ''' Example: (0,4) gives (0,4) to (1,5).
    ''' </summary>
    Private Function mp_GPoint(ByVal X1 As Integer, ByVal Y1 As Integer) As System.Windows.Media.LineGeometry
        Return New LineGeometry(New Point(X1, Y1), New Point(X1 + 1, Y1 + 1))
    End Function


    ''' <summary>
    ''' Builds an axis-aligned rectangle from a corner, width and height. WPF's Rect throws for a
    ''' negative width or height.
    ''' </summary>
    Private Function mp_GRect(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As System.Windows.Media.RectangleGeometry
        Return New RectangleGeometry(New Rect(X, Y, Width, Height))
    End Function

    ''' <summary>
    ''' Swaps the two arguments through ByRef, so the caller's local colour variables trade values.
    ''' Callers use this to draw a sparse mark pattern in the background colour.
    ''' </summary>
    Private Sub InvertColors(ByRef clrForeColor As Color, ByRef clrBackColor As Color)
        Dim clrTemp As Color
        clrTemp = clrBackColor
        clrBackColor = clrForeColor
        clrForeColor = clrTemp
    End Sub
#End Region


    ''' <summary>
    ''' HT_RECTANGLE fills the foreground geometry with the foreground brush; HT_LINE strokes it
    ''' with the one-unit foreground pen.
    ''' </summary>
    Private Enum T_HATCHTYPE
        HT_RECTANGLE = 1
        HT_LINE = 2
    End Enum

    ''' <summary>
    ''' Builds no brush; Brush remains Nothing until a setter receives a changed value.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds the brush with black on black, unless the style equals the field's initial zero
    ''' value, in which case the setter does nothing.
    ''' </summary>
    Public Sub New(ByVal _style As HatchBrushStyle)
        HatchStyle = _style
    End Sub

    ''' <summary>
    ''' Each assignment that changes a value rebuilds Brush, so this can build up to three brushes,
    ''' and only the last is kept.
    ''' </summary>
    Public Sub New(ByVal _style As HatchBrushStyle, ByVal c1 As Color, ByVal c2 As Color)
        HatchStyle = _style
        ForeGround = c1
        BackGround = c2
    End Sub

End Class
