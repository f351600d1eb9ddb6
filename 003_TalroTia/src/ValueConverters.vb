Imports System.Windows.Data

Public Class InverseBooleanConverter
    Implements IValueConverter

    ''' <summary>
    ''' Only Boolean or Nullable Boolean targets are allowed; binding this to another property type
    ''' throws.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If Not (targetType Is GetType(Boolean)) AndAlso Not (targetType Is GetType(Boolean?)) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If

        ' CBool turns Nothing into False, so a null value becomes True. ConvertBack applies the
        ' same negation, so a two-way binding round-trips.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        If Not (targetType Is GetType(Boolean)) AndAlso Not (targetType Is GetType(Boolean?)) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If

        Return Not CBool(value)
    End Function
End Class

''' <summary>
''' Class for combining boolean values and converts them into a single true or false value. If all values are provided as true, the converter will generate a true value, else it is false.
''' </summary>
''' <remarks>
''' The converter does not accept any parameters.
''' </remarks>
Public Class CombinedBooleanConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Unlike InverseBooleanConverter, this accepts only Boolean, so a Nullable Boolean target
    ''' throws.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        'We require a single boolean as output type
        If targetType IsNot GetType(Boolean) Then
            Throw New InvalidOperationException("The target must be a boolean")
        End If
        'We start with true and lose veracity as soon as one of the values is false
        Dim result = True
        'Check the input values
        For Each value As Object In values
            ' Every value is checked before any is combined, so a null or non-Boolean anywhere
            ' throws even when an earlier value is False.
            If Not TypeOf value Is Boolean Then
                Throw New InvalidOperationException("Provided values must be boolean")
            End If
        Next

        ' An empty values array gives True.
        result = True
        For Each value As Boolean In values
            result = result AndAlso value
        Next
        Return result
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class
