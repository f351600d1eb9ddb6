Imports Microsoft.Win32
''' <summary>
''' Reads one HKLM value from both the 64-bit and the 32-bit registry views, so a 32-bit process
''' also sees the 64-bit view.
''' </summary>
Public Class Read_32bit_64bit_RegistryFrom32bitApp

    ' Return values.
    ' values(0) The 64-bit value or string.empty if not exists.
    ' values(1) The 32-bit value or string.empty if not exists.
    Public Shared Function GetValues(ByVal path As String, ByVal valueName As String) As String()
        Dim value64 As String = String.Empty
        Dim value32 As String = String.Empty

        ' Look in the 64-bit registry.


        Using x64BaseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            ' A missing path makes OpenSubKey return Nothing, and the value then stays String.Empty.
            Using x64RegistryKey As RegistryKey = x64BaseKey.OpenSubKey(path)
                If x64RegistryKey IsNot Nothing Then
                    ' A missing value name also gives String.Empty.
                    value64 = x64RegistryKey.GetValue(valueName, String.Empty).ToString
                End If
            End Using
        End Using

        ' Look in the 32-bit registry.
        Using x32BaseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            Using x32RegistryKey As RegistryKey = x32BaseKey.OpenSubKey(path)

                If x32RegistryKey IsNot Nothing Then
                    value32 = x32RegistryKey.GetValue(valueName, String.Empty).ToString
                End If
            End Using
        End Using

        Dim values(1) As String
        values(0) = value64
        values(1) = value32
        GetValues = values
    End Function

End Class
