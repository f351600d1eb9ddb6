Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security
Imports System.Windows

Namespace MicrosoftEx.Shell
    ''' <summary>
    ''' Native DLL Imports
    ''' </summary>
    ''' <remarks></remarks>
    <SuppressUnmanagedCodeSecurity()> _
    Friend NotInheritable Class NativeMethods
        ''' <summary>
        ''' Private constructor: the class only holds shared members and is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Raw shell32 call: it returns one memory block holding an array of pointers to Unicode
        ''' strings and sets numArgs to their count; the caller must release the block with
        ''' LocalFree.
        ''' </summary>
        <DllImport("shell32.dll", EntryPoint:="CommandLineToArgvW", CharSet:=CharSet.Unicode)> _
        Private Shared Function _CommandLineToArgvW _
             (<MarshalAs(UnmanagedType.LPWStr)> ByVal cmdLine As String, _
              ByRef numArgs As Integer) As IntPtr
        End Function

        ''' <summary>
        ''' Handling multiple app instance, as per http://msdn.microsoft.com/en-us/library/ms771662.aspx
        ''' </summary>
        ''' <param name="cmdLine"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function CommandLineToArgvW(ByVal cmdLine As String) As String()
            ' Splits a command line into arguments by the shell's quoting rules, copies them into
            ' managed strings and frees the native block.
            Dim argv As IntPtr = IntPtr.Zero
            Try
                Dim numArgs As Integer = 0
                argv = _
                  NativeMethods._CommandLineToArgvW(cmdLine, numArgs)
                If argv = IntPtr.Zero Then
                    Throw New Win32Exception
                End If

                Dim result(numArgs - 1) As String
                For i As Integer = 0 To numArgs - 1
                    Dim p As IntPtr = _
                      Marshal.ReadIntPtr(argv, i * Marshal.SizeOf(GetType(IntPtr)))
                    result(i) = Marshal.PtrToStringUni(p)
                Next i
                Return result
            Finally
                ' Runs on success and on exception, so the native block is freed after its strings
                ' are copied; the return value is not used.
                Dim p As IntPtr = NativeMethods._LocalFree(argv)
            End Try
        End Function

        <DllImport("kernel32.dll", EntryPoint:="LocalFree", SetLastError:=True)> _
        Private Shared Function _LocalFree(ByVal hMem As IntPtr) As IntPtr
        End Function

        Public Delegate Function MessageHandler(ByVal uMsg As WM, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal handled As Boolean) As IntPtr
    End Class
End Namespace
