' Reads monitor geometry from the Win32 user32 API and wraps it in DisplayInfo objects and
' RectStruct rectangles for WPF code. GetDisplays hands MonitorEnumProc to EnumDisplayMonitors,
' which calls it once per monitor. Each call queries GetMonitorInfo and appends a DisplayInfo to
' the instance list col, which GetDisplays then returns. The shared methods instead locate the
' single monitor nearest a WPF Window or a rectangle through MonitorFromWindow or MonitorFromRect,
' and fill one DisplayInfo or work-area rectangle the same way. Every GetMonitorInfo call needs
' MonitorInfo.Size set to the structure's marshalled size first.
Imports System.Runtime.InteropServices
Imports System.Windows

Public Class ScreensClass

#Region "create collection of screens"
#Region "declarations"
    ''' <summary>
    ''' Created once per instance and appended to by every GetDisplays call, so entries from earlier
    ''' calls on the same instance remain in it.
    ''' </summary>
    Private col As New DisplayInfoCollection

    ''' <summary>
    ''' One monitor's data as filled by MonitorEnumProc or NearestMonitor: width and height as text,
    ''' the full monitor and work-area rectangles, and the GetMonitorInfo flags as text.
    ''' </summary>
    Public Class DisplayInfo
        Private m_Availability As String
        Private m_ScreenHeight As String
        Private m_ScreenWidth As String
        Private m_MonitorArea As RectStruct
        Private m_WorkArea As RectStruct

#Region "Properties"
        ''' <summary>
        ''' Holds MonitorInfo.Flags as a decimal string; Win32 sets value 1 for the primary monitor,
        ''' so this reads "1" there and "0" on other monitors.
        ''' </summary>
        Public Property Availability() As String
            Get
                Return m_Availability
            End Get
            Set(ByVal value As String)
                m_Availability = value
            End Set
        End Property

        Public Property ScreenHeight() As String
            Get
                Return m_ScreenHeight
            End Get
            Set(ByVal value As String)
                m_ScreenHeight = value
            End Set
        End Property


        ''' <summary>
        ''' Width and height are computed from the monitor rectangle's edges, so a monitor with Left
        ''' 1920 and Right 3840 gives ScreenWidth "1920".
        ''' </summary>
        Public Property ScreenWidth() As String
            Get
                Return m_ScreenWidth
            End Get
            Set(ByVal value As String)
                m_ScreenWidth = value
            End Set
        End Property


        ''' <summary>
        ''' ExpandableObject lets the Xceed PropertyGrid expand the rectangle into its own
        ''' properties instead of showing only its ToString text.
        ''' </summary>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.ExpandableObject()> _
        Public Property MonitorArea() As RectStruct
            Get
                Return m_MonitorArea
            End Get
            Set(ByVal value As RectStruct)
                m_MonitorArea = value
            End Set
        End Property

        ''' <summary>
        ''' As reported by GetMonitorInfo, the work area is the monitor area minus the taskbar and
        ''' docked app bars.
        ''' </summary>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.ExpandableObject()> _
        Public Property WorkArea As RectStruct
            Get
                Return m_WorkArea
            End Get
            Set(value As RectStruct)
                m_WorkArea = value
            End Set
        End Property

#End Region
    End Class
    ''' <summary>
    ''' Adds nothing to List(Of DisplayInfo); it gives GetDisplays a named return type.
    ''' </summary>
    Public Class DisplayInfoCollection
        Inherits List(Of DisplayInfo)
    End Class


    ''' <summary>
    ''' With a null device context and a null clip rectangle, every display monitor is enumerated,
    ''' and the callback is invoked synchronously before the call returns.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="EnumDisplayMonitors")> _
    Private Shared Function EnumDisplayMonitors(hdc As IntPtr, lprcClip As IntPtr, lpfnEnum As EnumMonitorsDelegate, dwData As IntPtr) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="GetMonitorInfo")> _
    Private Shared Function GetMonitorInfo(hMonitor As IntPtr, ByRef lpmi As MonitorInfo) As Boolean
    End Function
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> _
    Private Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RectStruct) As Boolean
    End Function
#End Region


#Region "Getters"


    Public Function GetDisplays() As DisplayInfoCollection
        ' The Boolean result is ignored, so if enumeration fails, col is returned with whatever it
        ' already held.
        EnumDisplayMonitors(IntPtr.Zero, IntPtr.Zero, AddressOf MonitorEnumProc, IntPtr.Zero)
        Return col
    End Function

    ''' <summary>
    ''' The Long -1 is converted to True by the relaxed delegate conversion to EnumMonitorsDelegate,
    ''' and True tells EnumDisplayMonitors to go on to the next monitor.
    ''' </summary>
    Public Function MonitorEnumProc(hMonitor As IntPtr, hdcMonitor As IntPtr, ByRef lprcMonitor As RectStruct, dwData As IntPtr) As Long
        Dim oMi As New MonitorInfo
        ' Marshal.SizeOf gives 40 here: a 4-byte size, two 16-byte rectangles and 4-byte flags.
        oMi.Size = CUInt(Marshal.SizeOf(oMi))
        If GetMonitorInfo(hMonitor, oMi) Then
            Dim oData As New DisplayInfo
            oData.ScreenWidth = (oMi.Monitor.Right - oMi.Monitor.Left).ToString()
            oData.ScreenHeight = (oMi.Monitor.Bottom - oMi.Monitor.Top).ToString()
            oData.MonitorArea = oMi.Monitor
            oData.WorkArea = oMi.WorkArea
            oData.Availability = oMi.Flags.ToString()

            ' Only monitors whose GetMonitorInfo call succeeds are added.
            col.Add(oData)
        End If

        Return -1
    End Function

#Region "Delegate Declaration"
    ''' <summary>
    ''' Matches the Win32 enumeration callback; returning False stops the enumeration early.
    ''' </summary>
    Public Delegate Function EnumMonitorsDelegate(hMonitor As IntPtr, hdcMonitor As IntPtr, ByRef lprcMonitor As RectStruct, dwData As IntPtr) As Boolean
#End Region

#End Region

#End Region

#Region "Form window class"

    ''' <summary>
    ''' The API's success flag is discarded, so a failed call yields an all-zero RectStruct.
    ''' </summary>
    Private Shared Function GetWindowRect(hWnd As IntPtr) As RectStruct

        Dim rct As New RectStruct
        GetWindowRect(hWnd, rct)

        Return rct

    End Function
#End Region


#Region "Window at hand"

    ''' <summary>
    ''' If anything throws, the result is Nothing, which for a structure is an all-zero RectStruct.
    ''' A failed GetMonitorInfo is not checked either, and also leaves the zeroed work area.
    ''' </summary>
    Public Shared Function WorkAreaBoundsForNearestMonitor(_Window As Window) As RectStruct
        Try

            ' WindowInteropHelper.Handle is IntPtr.Zero until the window's native handle has been
            ' created.
            Dim _Handle As IntPtr = New System.Windows.Interop.WindowInteropHelper(_Window).Handle

            ' Window whose monitor will be found. 
            Dim hMonitor As IntPtr = MonitorFromWindow(_Handle, ScreensClass.MONITOR_DEFAULTTONEAREST)

            ' Fill MonitorInfo.cbSize with the size of MonitorInfo. 
            Dim info As New MonitorInfo()
            info.Size = CUInt(Marshal.SizeOf(info))
            GetMonitorInfo(hMonitor, info)

            ' ... Return work area only 
            Return info.WorkArea


        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' On an exception or a failed GetMonitorInfo, the result is a DisplayInfo with Nothing strings
    ''' and all-zero rectangles.
    ''' </summary>
    Public Shared Function NearestMonitor(_Window As Window) As DisplayInfo
        Dim oData As New DisplayInfo

        Try

            Dim _Handle As IntPtr = New System.Windows.Interop.WindowInteropHelper(_Window).Handle

            ' Window whose monitor will be found. 
            Dim hMonitor As IntPtr = MonitorFromWindow(_Handle, ScreensClass.MONITOR_DEFAULTTONEAREST)

            ' Fill MonitorInfo.cbSize with the size of MonitorInfo. 
            Dim oMi As New MonitorInfo()
            oMi.Size = CUInt(Marshal.SizeOf(oMi))
            If GetMonitorInfo(hMonitor, oMi) Then
                oData.ScreenWidth = (oMi.Monitor.Right - oMi.Monitor.Left).ToString()
                oData.ScreenHeight = (oMi.Monitor.Bottom - oMi.Monitor.Top).ToString()
                oData.MonitorArea = oMi.Monitor
                oData.WorkArea = oMi.WorkArea
                oData.Availability = oMi.Flags.ToString()
            End If

            'return nearest monitor to window
            Return oData
        Catch ex As Exception
        End Try

        Return oData
    End Function

    ''' <summary>
    ''' MonitorFromRect with the nearest flag picks the monitor that intersects the rectangle most,
    ''' or the closest one if none intersects.
    ''' </summary>
    Public Shared Function NearestMonitor(_Rect As RectStruct) As DisplayInfo
        Dim oData As New DisplayInfo

        Try
            ' Rectangle whose monitor will be found. 
            Dim hMonitor As IntPtr = MonitorFromRect(_Rect, ScreensClass.MONITOR_DEFAULTTONEAREST)

            If hMonitor <> IntPtr.Zero Then
                ' Fill MonitorInfo.cbSize with the size of MonitorInfo. 
                Dim oMi As New MonitorInfo()
                oMi.Size = CUInt(Marshal.SizeOf(oMi))
                If GetMonitorInfo(hMonitor, oMi) Then
                    oData.ScreenWidth = (oMi.Monitor.Right - oMi.Monitor.Left).ToString()
                    oData.ScreenHeight = (oMi.Monitor.Bottom - oMi.Monitor.Top).ToString()
                    oData.MonitorArea = oMi.Monitor
                    oData.WorkArea = oMi.WorkArea
                    oData.Availability = oMi.Flags.ToString()
                End If
            End If

            'return nearest monitor to rectangle
            Return oData
        Catch ex As Exception
        End Try

        Return oData
    End Function
#End Region


#Region "window position"
    ''' <summary>
    ''' Returns the window's outer bounds in screen pixels, or an all-zero RectStruct on an
    ''' exception.
    ''' </summary>
    Public Shared Function GetWindowBounds(_Window As Window) As RectStruct
        Try

            Dim _Handle As IntPtr = New System.Windows.Interop.WindowInteropHelper(_Window).Handle
            Return GetWindowRect(_Handle)


        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "public methods"

    <DllImport("user32.dll", EntryPoint:="MonitorFromWindow")> _
    Public Shared Function MonitorFromWindow(hwnd As IntPtr, dwFlags As UInt32) As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="MonitorFromRect")> _
    Public Shared Function MonitorFromRect(<[In]()> ByRef lprc As RectStruct, dwFlags As UInt32) As IntPtr
    End Function
    ''' <summary>
    ''' Win32 flag value 2 makes MonitorFromWindow and MonitorFromRect return the nearest monitor
    ''' instead of a null handle.
    ''' </summary>
    Private Shared MONITOR_DEFAULTTONEAREST As UInt32 = &H2UI
    Private Shared MONITOR_DEFAULTTONULL As UInt32 = &H0UI
#End Region


End Class

#Region "Structures"



#Region "Monitor information listed in 'MonitorInfoEnum'"
''' <summary>
''' Field order and 4-byte packing mirror the Win32 MONITORINFO layout that GetMonitorInfo writes
''' into.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto, Pack:=4)> _
Friend Structure MonitorInfo
    Public Size As Integer
    Public Monitor As RectStruct
    Public WorkArea As RectStruct
    Public Flags As UInt32

    ''' <summary>
    ''' 40 equals Marshal.SizeOf for this layout: 4 + 16 + 16 + 4 bytes.
    ''' </summary>
    Public Sub Init()
        Me.Size = 40
    End Sub
End Structure
#End Region


#Region "Window rect structure"
''' <summary>
''' Same memory layout as a Win32 RECT, four 32-bit edges, so it can be passed ByRef to user32
''' functions.
''' </summary>
<Serializable, StructLayout(LayoutKind.Sequential)> _
Public Structure RectStruct
    Public Sub New(left_ As Integer, top_ As Integer, right_ As Integer, bottom_ As Integer)
        Me.Left = left_
        Me.Top = top_
        Me.Right = right_
        Me.Bottom = bottom_
    End Sub

    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer

    Public ReadOnly Property Height() As Integer
        Get
            Return Bottom - Top
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return Right - Left
        End Get
    End Property

    Public ReadOnly Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
    End Property

    Public ReadOnly Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
    End Property

    ' Handy method for converting to a Rectangle
    Public Function ToRectangle() As Rect
        ' Converts edges to origin plus size, so edges {10,20,110,70} become Rect(10,20,100,50).
        Return New Rect(Left, Top, Width, Height)
    End Function
    ' Handy method for converting from a Rectangle
    Public Shared Function FromRectangle(rectangle As Rect) As RectStruct
        ' Rect.Empty has infinite position and negative infinite size, which CInt cannot convert,
        ' so it maps to an all-zero RectStruct instead.
        If rectangle = Rect.Empty Then Return New RectStruct()
        ' CInt rounds to the nearest integer with ties to even, so 10.5 becomes 10 and 11.5
        ' becomes 12.
        Return New RectStruct(CInt(rectangle.Left), CInt(rectangle.Top), CInt(rectangle.Right), CInt(rectangle.Bottom))
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Left is XORed with shifted copies of Top, Width and Height; for Left 0, Top 1, Width 0
        ' and Height 0 the result is 1 << 13 = 8192.
        Return Left Xor ((Top << 13) Or (Top >> 19)) Xor ((Width << 26) Or (Width >> 6)) Xor ((Height << 7) Or (Height >> 25))
    End Function

    ''' <summary>
    ''' Widening lets a RectStruct be used wherever a WPF Rect is expected without an explicit cast.
    ''' </summary>
    Public Shared Widening Operator CType(rect As RectStruct) As Rect
        Return rect.ToRectangle()
    End Operator


    Public Shared Widening Operator CType(rect As Rect) As RectStruct
        Return RectStruct.FromRectangle(rect)
    End Operator

    Public Overrides Function ToString() As String
        ' Prints origin and size, not the far edges: edges 0,0,1920,1080 print as
        ' "{0,0,1920,1080}", and edges 10,20,110,70 print as "{10,20,100,50}".
        Return "{" & Left & "," & Top & "," & Width & "," & Height & "}"
    End Function

End Structure

#End Region

#End Region
