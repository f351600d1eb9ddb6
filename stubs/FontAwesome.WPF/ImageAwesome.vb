' Stand-in for FontAwesome.WPF's ImageAwesome: an image of the chosen icon in the Foreground brush, drawn as a plain shape (no icon font).
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.fontawesome.com/icons/", "FontAwesome.WPF")>

Namespace FontAwesome.WPF

    ''' <summary>
    ''' Only seven icons, unlike FontAwesome.WPF's full set, and they are drawn as fixed paths
    ''' rather than font glyphs. Each value's position picks its path in Shapes.
    ''' </summary>
    Public Enum FontAwesomeIcon
        AreaChart
        Eraser
        Trash
        PlayCircle
        Search
        SearchPlus
        SearchMinus
    End Enum

    Public Class ImageAwesome
        Inherits Image

        Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.Register("Icon", GetType(FontAwesomeIcon), GetType(ImageAwesome), New PropertyMetadata(FontAwesomeIcon.AreaChart, AddressOf OnGlyphChanged))
        Public Shared ReadOnly ForegroundProperty As DependencyProperty = DependencyProperty.Register("Foreground", GetType(Brush), GetType(ImageAwesome), New PropertyMetadata(Brushes.Black, AddressOf OnGlyphChanged))
        Private Const Lens As String = "F1 M6.5,0 A6.5,6.5 0 1 1 6.49,0 Z M6.5,2 A4.5,4.5 0 1 0 6.51,2 Z M10.5,9.5 L16,15 L15,16 L9.5,10.5 Z"
        Private Shared ReadOnly Shapes As String() = {
            "M0,16 V9 L4,5 L8,9 L12,3 L16,6 V16 Z",
            "M1,11 L9,3 L15,9 L9,15 H5 Z",
            "M6,0 H10 V2 H15 V4 H1 V2 H6 Z M2,5 H14 L13,16 H3 Z",
            "F0 M8,0 A8,8 0 1 1 7.99,0 Z M6,4 L12,8 L6,12 Z",
            Lens,
            Lens & " M5.5,3.5 H7.5 V5.5 H9.5 V7.5 H7.5 V9.5 H5.5 V7.5 H3.5 V5.5 H5.5 Z",
            Lens & " M3.5,5.5 H9.5 V7.5 H3.5 Z"}

        Public Sub New()
            Stretch = Stretch.Uniform
            ShowGlyph()
        End Sub

        Public Property Icon As FontAwesomeIcon
            Get
                Return GetValue(IconProperty)
            End Get
            Set(value As FontAwesomeIcon)
                SetValue(IconProperty, value)
            End Set
        End Property

        Public Property Foreground As Brush
            Get
                Return GetValue(ForegroundProperty)
            End Get
            Set(value As Brush)
                SetValue(ForegroundProperty, value)
            End Set
        End Property

        Private Shared Sub OnGlyphChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, ImageAwesome).ShowGlyph()
        End Sub

        Private Sub ShowGlyph()
            Source = New DrawingImage(New GeometryDrawing(Foreground, Nothing, Geometry.Parse(Shapes(Icon))))
        End Sub
    End Class

End Namespace
