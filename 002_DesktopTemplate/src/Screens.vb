' Wraps user32 monitor and window queries for WPF windows. RectStruct has the Win32 RECT layout of
' four edges and converts implicitly to and from a WPF Rect, and MonitorInfo has the MONITORINFO
' layout that GetMonitorInfo fills. GetDisplays asks EnumDisplayMonitors to call MonitorEnumProc
' once per monitor, and each call appends a DisplayInfo to the instance list col. The shared
' helpers locate the monitor nearest a window or rectangle and return its work area, its details
' or the window's bounds, swallowing exceptions and returning an empty result.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Windows
Imports System.Windows.Interop

''' <summary>
''' Sequential layout keeps the four Int32 edges in Win32 RECT order so the struct can be passed by
''' reference to user32.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
<Serializable()>
Public Structure RectStruct
	Public Left As Int32
	Public Top As Int32
	Public Right As Int32
	Public Bottom As Int32

	Public Sub New(left_ As Int32, top_ As Int32, right_ As Int32, bottom_ As Int32)
		Left = left_
		Top = top_
		Right = right_
		Bottom = bottom_
	End Sub

	''' <summary>
	''' Height and Width are edge differences, e.g. edges (10, 20, 110, 70) give Width 100 and
	''' Height 50.
	''' </summary>
	Public ReadOnly Property Height() As Int32
		Get
			Return Bottom - Top
		End Get
	End Property

	Public ReadOnly Property Width() As Int32
		Get
			Return Right - Left
		End Get
	End Property

	Public ReadOnly Property Size() As System.Windows.Size
		Get
			Return New System.Windows.Size(Width, Height)
		End Get
	End Property

	Public ReadOnly Property Location() As System.Windows.Point
		Get
			Return New System.Windows.Point(Left, Top)
		End Get
	End Property


	' Handy method for converting to a System.Windows.Rect
	Public Function ToRectangle() As Windows.Rect
		Return New Rect(Left, Top, Width, Height)
	End Function

	' Handy method for converting from a System.Windows.Rect
	Public Shared Function FromRectangle(ByVal rectangle As Windows.Rect) As RectStruct
		' Rect.Empty maps to an all-zero struct; other values round each edge with CInt, which
		' rounds halves to even (10.5 becomes 10, 11.5 becomes 12).
		If rectangle = Rect.Empty Then
			Return New RectStruct()
		Else
			Return New RectStruct(CInt(rectangle.Left), CInt(rectangle.Top), CInt(rectangle.Right), _
			  CInt(rectangle.Bottom))
		End If
	End Function

	Public Overrides Function GetHashCode() As Int32
		' Mixes Left with shifted copies of Top, Width and Height (by 13/19, 26/6 and 7/25 bits)
		' so rectangles differing only in one dimension tend to hash differently.
		Return Left Xor (Top << 13 Or Top >> 19) Xor (Width << 26 Or Width >> 6) Xor (Height << 7 Or Height >> 25)
	End Function

	Public Shared Widening Operator CType(rect As RectStruct) As Rect
		Return rect.ToRectangle()
	End Operator

	Public Shared Widening Operator CType(rect As Rect) As RectStruct
		Return FromRectangle(rect)
	End Operator

	Public Overrides Function ToString() As String
		' Prints position and size rather than edges, e.g. edges (10, 20, 110, 70) give
		' "{10,20,100,50}".
		Return "{" & Left.ToString() & "," & Top.ToString() & "," & Width.ToString() & "," & Height.ToString() & "}"
	End Function
End Structure

Structure MonitorInfo
	''' <summary>
	''' Win32 requires this byte count to be set before GetMonitorInfo; 4 + 16 + 16 + 4 gives the 40
	''' that Init writes and that Marshal.SizeOf returns.
	''' </summary>
	Public Size As Int32
	Public Monitor As RectStruct
	Public WorkArea As RectStruct
	Public Flags As UInt32

	Public Sub Init()
		Size = 40
	End Sub
End Structure

Public Class ScreensClass
    ''' <summary>
    ''' Tells MonitorFromWindow and MonitorFromRect to return the closest monitor even when the
    ''' window or rectangle lies on none.
    ''' </summary>
    Private Shared MONITOR_DEFAULTTONEAREST As UInt32 = &H2
    Private Shared MONITOR_DEFAULTTONULL As UInt32 = &H0

    ''' <summary>
    ''' Filled only by MonitorEnumProc and never cleared, so each GetDisplays call on the same
    ''' instance appends another entry per monitor to the list it returns.
    ''' </summary>
    Dim col As New DisplayInfoCollection()

    Public Class DisplayInfo
        ''' <summary>
        ''' Holds the numeric MONITORINFO flags as text; 1 marks the primary monitor.
        ''' </summary>
        Public Property Availability As String

        Public Property ScreenHeight As String

        Public Property ScreenWidth As String

        Public Property MonitorArea As RectStruct

        Public Property WorkArea As RectStruct

    End Class

    Public Class DisplayInfoCollection
        Inherits List(Of DisplayInfo)
    End Class

    ''' <summary>
    ''' Wraps the ByRef user32 overload so callers get the rectangle as a return value; the success
    ''' flag is discarded.
    ''' </summary>
    Private Shared Function GetWindowRect(hWnd As IntPtr) As RectStruct
        Dim rect As New RectStruct()
        GetWindowRect(hWnd, rect)
        Return rect
    End Function

	<DllImport("user32.dll")> _
	Private Shared Function EnumDisplayMonitors(hdc As IntPtr, lprcClip As IntPtr, lpfnEnum As EnumMonitorsDelegate, dwData As IntPtr) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Private Shared Function GetMonitorInfo(hMonitor As IntPtr, ByRef lpmi As MonitorInfo) As Boolean
	End Function

	<DllImport("user32.dll")> _
	Private Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RectStruct) As Boolean
	End Function

	Public Function GetDisplays() As DisplayInfoCollection
		EnumDisplayMonitors(IntPtr.Zero, IntPtr.Zero, AddressOf MonitorEnumProc, IntPtr.Zero)

		Return col
	End Function

    Public Delegate Function EnumMonitorsDelegate(hMonitor As IntPtr, hdcMonitor As IntPtr, ByRef lprcMonitor As RectStruct, dwData As IntPtr) As Boolean

    ''' <summary>
    ''' Monitor size comes from the full monitor rectangle, not the work area; a nonzero result
    ''' tells EnumDisplayMonitors to continue with the next monitor.
    ''' </summary>
    Public Function MonitorEnumProc(hMonitor As IntPtr, hdcMonitor As IntPtr, ByRef lprcMonitor As RectStruct, dwData As IntPtr) As Long
        Dim info As New MonitorInfo()
        info.Size = CType(Marshal.SizeOf(info), UInt32)
        If GetMonitorInfo(hMonitor, info) Then
            Dim displayInfo As New DisplayInfo()

            displayInfo.ScreenWidth = (info.Monitor.Right - info.Monitor.Left).ToString()
            displayInfo.ScreenHeight = (info.Monitor.Bottom - info.Monitor.Top).ToString()
            displayInfo.MonitorArea = info.Monitor
            displayInfo.WorkArea = info.WorkArea
            displayInfo.Availability = info.Flags.ToString()

            col.Add(displayInfo)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' The work area excludes the taskbar and docked bars; if GetMonitorInfo fails the zeroed
    ''' struct is returned, and an exception gives a default RectStruct.
    ''' </summary>
    Public Shared Function WorkAreaBoundsForNearestMonitor(_Window As Window) As RectStruct
        Try
            Dim _Handle As System.IntPtr = New WindowInteropHelper(_Window).Handle
            Dim screen As IntPtr = ScreensClass.MonitorFromWindow(New HandleRef(_Window, _Handle), MONITOR_DEFAULTTONEAREST)
            Dim info As New MonitorInfo()
            info.Size = CType(Marshal.SizeOf(info), UInt32)
            GetMonitorInfo(screen, info)
            Return info.WorkArea
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Always returns a DisplayInfo, whose properties stay unset when the lookup fails.
    ''' </summary>
    Public Shared Function NearestMonitor(_Window As Window) As DisplayInfo
        Dim displayInfo As New DisplayInfo()
        Try
            Dim _Handle As System.IntPtr = New WindowInteropHelper(_Window).Handle
            Dim screen As IntPtr = ScreensClass.MonitorFromWindow(New HandleRef(_Window, _Handle), MONITOR_DEFAULTTONEAREST)
            Dim info As New MonitorInfo()
            info.Size = CType(Marshal.SizeOf(info), UInt32)
            If GetMonitorInfo(screen, info) Then

                displayInfo.ScreenWidth = (info.Monitor.Right - info.Monitor.Left).ToString()
                displayInfo.ScreenHeight = (info.Monitor.Bottom - info.Monitor.Top).ToString()
                displayInfo.MonitorArea = info.Monitor
                displayInfo.WorkArea = info.WorkArea
                displayInfo.Availability = info.Flags.ToString()

            End If
        Catch ex As Exception

        End Try

        Return displayInfo
    End Function
    Public Shared Function NearestMonitor(_Rect As RectStruct) As DisplayInfo
        Dim displayInfo As New DisplayInfo()
        Try
            Dim screen As IntPtr = ScreensClass.MonitorFromRect(_Rect, MONITOR_DEFAULTTONEAREST)
            ' A zero handle means no monitor was found, leaving the returned DisplayInfo empty.
            If screen <> IntPtr.Zero Then
                Dim info As New MonitorInfo()
                info.Size = CType(Marshal.SizeOf(info), UInt32)
                If GetMonitorInfo(screen, info) Then

                    displayInfo.ScreenWidth = (info.Monitor.Right - info.Monitor.Left).ToString()
                    displayInfo.ScreenHeight = (info.Monitor.Bottom - info.Monitor.Top).ToString()
                    displayInfo.MonitorArea = info.Monitor
                    displayInfo.WorkArea = info.WorkArea
                    displayInfo.Availability = info.Flags.ToString()
                End If
            End If
        Catch ex As Exception
        End Try

        Return displayInfo
    End Function

    ''' <summary>
    ''' Returns the outer window rectangle in screen coordinates, or a default RectStruct if an
    ''' exception occurs.
    ''' </summary>
    Public Shared Function GetWindowBounds(_Window As Window) As RectStruct
        Try
            Dim _Handle As System.IntPtr = New WindowInteropHelper(_Window).Handle
            Return GetWindowRect(_Handle)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    <DllImport("user32.dll")> _
		Public Shared Function MonitorFromRect(<[In]()> ByRef lprc As RectStruct, dwFlags As UInt32) As IntPtr
    End Function

	<DllImport("user32.dll")> _
	Public Shared Function MonitorFromWindow(hwnd As IntPtr, dwFlags As UInt32) As IntPtr
	End Function
End Class
