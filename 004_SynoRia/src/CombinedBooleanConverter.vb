''' <summary>
''' Multi-binding converter that ANDs its bound values into one Boolean. It throws
''' InvalidOperationException unless the binding target is exactly Boolean and every value is a
''' Boolean, and it checks all values before combining any. A Nullable Boolean target is rejected.
''' An empty values array yields True because the fold starts at True. ConvertBack always throws.
''' </summary>
Public Class CombinedBooleanConverter
    Implements System.Windows.Data.IMultiValueConverter

#Region "IMultiValueConverter Members"

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        If targetType IsNot GetType(Boolean) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If

        For Each o As Object In values
            If TypeOf o IsNot Boolean Then
                Throw New InvalidOperationException("Provided values must be boolean")
            End If
        Next

        Dim result As Boolean = True
        For Each value As Object In values
            result = result And CBool(value)
        Next

        Return result
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function

#End Region
End Class
