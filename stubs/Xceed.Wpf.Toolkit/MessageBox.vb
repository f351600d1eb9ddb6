' Stand-in for the Extended WPF Toolkit's MessageBox: Show hands on to the standard WPF message box; the MessageBoxButtonEx choices map onto its buttons (Yes = update, No = exit or later).
Namespace Xceed.Wpf.Toolkit

    Public Enum MessageBoxButtonEx
        OK = MessageBoxButton.OK
        YesNoCancel = MessageBoxButton.YesNoCancel
        YesNo = MessageBoxButton.YesNo
        UpdateExit
        UpdateLater
    End Enum

    Public NotInheritable Class MessageBox

        Public Shared Function Show(messageText As String, Optional caption As String = "", Optional button As MessageBoxButton = MessageBoxButton.OK, Optional icon As MessageBoxImage = MessageBoxImage.None, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            Return System.Windows.MessageBox.Show(messageText, caption, button, icon, defaultResult)
        End Function

        Public Shared Function Show(messageText As String, caption As String, button As MessageBoxButtonEx, Optional icon As MessageBoxImage = MessageBoxImage.None, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            If button = MessageBoxButtonEx.UpdateExit Then messageText &= vbCrLf & vbCrLf & "Yes: update now.  No: exit."
            If button = MessageBoxButtonEx.UpdateLater Then messageText &= vbCrLf & vbCrLf & "Yes: update now.  No: later."
            Return Show(messageText, caption, If(button > MessageBoxButtonEx.YesNo, MessageBoxButton.YesNo, CType(button, MessageBoxButton)), icon, defaultResult)
        End Function

    End Class

End Namespace
