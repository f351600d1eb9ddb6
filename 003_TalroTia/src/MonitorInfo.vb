' Groups a monitor rectangle, work-area rectangle, flags and size field.
Imports System.Windows

Friend Structure MonitorInfo

    Public Size As Integer
    Public Monitor As RectStruct
    Public WorkArea As RectStruct
    Public Flags As UInteger

    Public Sub Init()
        ' 40 bytes: four 4-byte fields across Size, two rectangles and Flags.
        Me.Size = 40
    End Sub

End Structure
