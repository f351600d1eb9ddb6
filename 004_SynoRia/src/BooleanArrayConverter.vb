''' <summary>
''' Turns a Boolean or Boolean? array into one Boolean for a Boolean or Boolean? binding target, so
''' that WPF can bind to several flags as one. Convert checks the target type, then the value type,
''' then each element, and only after that folds the elements together. ConvertBack throws on every
''' call.
''' </summary>
Public Class BooleanArrayConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"

    ''' <summary>
    ''' ANDs every element of the array. An empty array gives True.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The target type is checked first, so a wrong target throws even when the value is a
        ' valid array.
        If targetType IsNot GetType(Boolean) AndAlso targetType IsNot GetType(Boolean?) Then
            Throw New InvalidOperationException("The target must be a boolean or boolean?")
        End If

        ' A value of Nothing fails both TypeOf tests and throws here.
        If TypeOf value IsNot Boolean() AndAlso TypeOf value IsNot Boolean?() Then
            Throw New InvalidOperationException("The value must be a boolean or boolean? array")
        End If

        ' A Nothing element of a Boolean? array is not boxed as Boolean, so it throws here.
        For Each o As Object In DirectCast(value, System.Collections.IEnumerable)
            If TypeOf o IsNot Boolean Then
                Throw New InvalidOperationException("Provided values must be boolean or boolean?")
            End If
        Next

        Dim result As Boolean = True
        ' This second pass runs only once every element has been confirmed to be a boxed Boolean.
        For Each o As Object In DirectCast(value, System.Collections.IEnumerable)
            ' And does not short-circuit, so every element is visited; for example, {True, False,
            ' True} goes True, False, False.
            result = result And CBool(o)
        Next

        Return result
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Any binding that writes back to the source reaches this line and raises the exception.
        Throw New Exception("Not implemented")
    End Function

#End Region
End Class
