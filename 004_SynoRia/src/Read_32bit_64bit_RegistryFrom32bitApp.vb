Imports Microsoft.Win32

Public Class Read_32bit_64bit_RegistryFrom32bitApp
    ''' <summary>
    ''' Gets the specified registry value from both 64-bit and 32-bit views of the registry.
    ''' </summary>
    ''' <param name="path">The path of the subkey in the registry.</param>
    ''' <param name="valueName">The name of the value to get.</param>
    ''' <returns>An array containing the 64-bit value at index 0 and the 32-bit value
    ''' at index 1.</returns>
    Public Shared Function GetValues(ByVal path As String, ByVal valueName As String) As String()
        Dim value64 As String = String.Empty
        Dim value32 As String = String.Empty

        'Access 64-Bit View
        Using baseKey64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            Using localMachine64 = baseKey64.OpenSubKey(path)

                If localMachine64 IsNot Nothing Then
                    value64 = localMachine64.GetValue(valueName, String.Empty).ToString()
                End If
            End Using
        End Using

        'Access 32-Bit View
        Using baseKey32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            Using localMachine32 = baseKey32.OpenSubKey(path)

                If localMachine32 IsNot Nothing Then
                    value32 = localMachine32.GetValue(valueName, String.Empty).ToString()
                End If
            End Using
        End Using

        Return New String() {value64, value32}
    End Function
End Class
