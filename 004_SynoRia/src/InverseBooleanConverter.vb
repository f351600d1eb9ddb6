''' <summary>
''' Binding converter that negates a Boolean in both directions, so a two-way binding round-trips.
''' Either direction throws InvalidOperationException unless the target type is Boolean or Nullable
''' Boolean. CBool turns Nothing into False, so a null value yields True, and a value CBool cannot
''' convert throws.
''' </summary>
Public Class InverseBooleanConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If targetType IsNot GetType(Boolean) AndAlso targetType IsNot GetType(Boolean?) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If

        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If targetType IsNot GetType(Boolean) AndAlso targetType IsNot GetType(Boolean?) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If

        Return Not CBool(value)
    End Function

#End Region
End Class
