' Stand-in for WPFExtensions.Converters.IntToBoolConverter: a number other than 0 is True.
Namespace WPFExtensions.Converters

    Public Class IntToBoolConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return value IsNot Nothing AndAlso CInt(value) <> 0
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return If(CBool(value), 1, 0)
        End Function
    End Class

End Namespace
