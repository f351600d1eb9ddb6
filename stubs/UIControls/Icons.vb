' Stand-in for UIControls.Icons: the small images and flag sizes the parts' XAML names, drawn as plain shapes.
Namespace UIControls

    Public NotInheritable Class Icons
        Public Shared ReadOnly SMALL_FLAG_GREEN As ImageSource = Glyph("M1,0 H2.5 V16 H1 Z M2.5,1 L14,4.5 L2.5,8 Z", Brushes.ForestGreen)
        Public Shared ReadOnly END_FLAG_RED As ImageSource = Glyph("M1,0 H2.5 V16 H1 Z M2.5,1 L14,4.5 L2.5,8 Z", Brushes.Red)
        Public Shared ReadOnly EDIT_PROPS_BLUE As ImageSource = Glyph("M1,15 L2,11 L11,2 L14,5 L5,14 Z", Brushes.RoyalBlue)
        Public Shared ReadOnly PREV_STATUS_MAJ As ImageSource = Glyph("M0,8 L7,1 V5 H16 V11 H7 V15 Z", Brushes.DarkOrange)
        Public Shared ReadOnly TRANSITION_SLOPES_BLUE As ImageSource = Glyph("M0,16 L16,2 V16 Z", Brushes.RoyalBlue)
        Public Shared ReadOnly TRAV_TIME_OVERRIDES_BLUE As ImageSource = Glyph("F1 M8,0 A8,8 0 1 1 7.99,0 Z M8,2 A6,6 0 1 0 8.01,2 Z M7,3 H9 V7 H12 V9 H7 Z", Brushes.RoyalBlue)
        Public Shared ReadOnly SMALL_FLAG_SIZE As Double = 24
        Public Shared ReadOnly SMALL_FLAG_ANGLE As Double = 0
        Public Shared ReadOnly SMALL_FLAG_CENTER_X As Double = SMALL_FLAG_SIZE / 2
        Public Shared ReadOnly SMALL_FLAG_CENTER_Y As Double = SMALL_FLAG_SIZE / 2

        Private Shared Function Glyph(data As String, brush As Brush) As ImageSource
            Dim image As New DrawingImage(New GeometryDrawing(brush, Nothing, Geometry.Parse(data)))
            image.Freeze()
            Return image
        End Function
    End Class

End Namespace
