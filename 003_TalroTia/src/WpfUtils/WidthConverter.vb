' Hands a width on to a binding target unchanged (NaN stays automatic); the entrance toolbox sizes its grid with it.
Imports System.Globalization

Namespace WpfUtils
    Public Class WidthConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return value
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value
        End Function
    End Class
End Namespace
