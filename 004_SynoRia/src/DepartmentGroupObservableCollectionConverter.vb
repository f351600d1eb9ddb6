' Converts an ObservableCollection of DepartmentGroup into an array and converts an array back
' into a collection. When the input has another type, both directions fall back to an empty result
' rather than null or an exception.
Imports System.Collections.ObjectModel

Public Class DepartmentGroupObservableCollectionConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is ObservableCollection(Of DepartmentGroup) Then
            ' ToArray builds a new array, so later changes to the collection do not appear in the
            ' array returned here.
            Return DirectCast(value, ObservableCollection(Of DepartmentGroup)).ToArray()

        Else
            Return New DepartmentGroup() {}
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If TypeOf value Is DepartmentGroup() Then
            ' The array's items go into a fresh collection, so the returned collection is a
            ' separate object from the array.
            Return New ObservableCollection(Of DepartmentGroup)(DirectCast(value, DepartmentGroup()))
        Else
            Return New ObservableCollection(Of DepartmentGroup)()
        End If
    End Function

#End Region
End Class
