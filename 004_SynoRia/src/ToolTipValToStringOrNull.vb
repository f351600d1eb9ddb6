' Tooltip converter of the destinations list: an empty value gives no tooltip.
Public Class ToolTipValToStringOrNull
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' CStr(Nothing) is "", so both null and empty give no tooltip. CStr is used only for the
        ' test: any other value is returned unchanged, though a value that CStr cannot convert
        ' throws InvalidCastException.
        If String.IsNullOrEmpty(CStr(value)) Then Return Nothing Else Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
