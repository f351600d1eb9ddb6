' My.Application (the running App) and My.Resources (the tool cursors, embedded from Resources\Cursors).
Namespace My
    ''' <summary>
    ''' HideModuleName lets callers write My.Application without naming the module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MyWpfExtension
        Friend ReadOnly Property Application() As Global.SynoRia.App
            Get
                ' Casts the current WPF Application to the program's App. If a different
                ' Application type is running, the cast throws InvalidCastException. If there is
                ' no application yet, it yields Nothing.
                Return CType(Global.System.Windows.Application.Current, Global.SynoRia.App)
            End Get
        End Property
    End Module
End Namespace

Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private Function CursorBytes(ByVal name As String) As Byte()
            ' The manifest name is built as "Cursors_" & name & ".cur", so CursorBytes("Pan")
            ' looks for "Cursors_Pan.cur". A name with no such resource leaves s as Nothing, and
            ' CopyTo then throws.
            Using s = GetType(Resources).Assembly.GetManifestResourceStream("Cursors_" & name & ".cur"), m As New Global.System.IO.MemoryStream
                s.CopyTo(m)
                ' ToArray copies the buffered bytes out before Using disposes both streams.
                Return m.ToArray
            End Using
        End Function

        ''' <summary>
        ''' Each initializer runs once, during the module's type initialization, so all seventeen
        ''' cursors are read together. A failed read surfaces as TypeInitializationException. Every
        ''' get returns the same array, so changing its bytes affects every caller.
        ''' </summary>
        Friend ReadOnly Property Cursors_Eraser As Byte() = CursorBytes("Eraser")
        Friend ReadOnly Property Cursors_Eraser_Anim As Byte() = CursorBytes("Eraser_Anim")
        Friend ReadOnly Property Cursors_Pan As Byte() = CursorBytes("Pan")
        Friend ReadOnly Property Cursors_Pencil_Crosshair As Byte() = CursorBytes("Pencil_Crosshair")
        Friend ReadOnly Property Cursors_RectangleSelect As Byte() = CursorBytes("RectangleSelect")
        Friend ReadOnly Property Cursors_Zoom As Byte() = CursorBytes("Zoom")
        Friend ReadOnly Property Cursors_Move As Byte() = CursorBytes("Move")
        Friend ReadOnly Property Cursors_RouteTest As Byte() = CursorBytes("RouteTest")
        Friend ReadOnly Property Cursors_Pencil_Target_Anim As Byte() = CursorBytes("Pencil_Target_Anim")
        Friend ReadOnly Property Cursors_Pencil_Target_Anim_2 As Byte() = CursorBytes("Pencil_Target_Anim_2")
        Friend ReadOnly Property Cursors_Star_Pointer As Byte() = CursorBytes("Star_Pointer")
        Friend ReadOnly Property Cursors_Star_Finger As Byte() = CursorBytes("Star_Finger")
        Friend ReadOnly Property Cursors_Pushpin As Byte() = CursorBytes("Pushpin")
        Friend ReadOnly Property Cursors_Pushpin_Target_Anim As Byte() = CursorBytes("Pushpin_Target_Anim")
        Friend ReadOnly Property Cursors_Hand_RouteTest As Byte() = CursorBytes("Hand_RouteTest")
        Friend ReadOnly Property Cursors_StreetSign As Byte() = CursorBytes("StreetSign")
        Friend ReadOnly Property Cursors_Hand_StreetSign As Byte() = CursorBytes("Hand_StreetSign")
    End Module
End Namespace
