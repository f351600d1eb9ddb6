' Multi-binding converter that shows an element only when all bound values are True. IsReversed
' inverts that result, and UseHidden chooses Hidden over Collapsed when it is false. Unlike the
' any-true variant, a non-Boolean input does not throw.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

Public NotInheritable Class CombinedBooleanToVisibilityConverter
    Implements System.Windows.Data.IMultiValueConverter

    Private m_IsReversed As Boolean
    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(ByVal value As Boolean)
            m_IsReversed = value
        End Set
    End Property

    Private m_UseHidden As Boolean
    Public Property UseHidden() As Boolean
        Get
            Return m_UseHidden
        End Get
        Set(ByVal value As Boolean)
            m_UseHidden = value
        End Set
    End Property

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        ' Any non-Boolean value, such as a binding that has not yet produced a value, returns
        ' Visible straight away, before IsReversed or UseHidden are considered.
        For Each o As Object In values
            If Not (TypeOf (o) Is Boolean) Then
                Return Visibility.Visible
            End If
        Next

        ' Starts True, so an empty values array ends as Visible, or as not visible when IsReversed
        ' is set; example: {True, False} gives False, so Collapsed.
        Dim val As Boolean = True

        For Each o As Object In values
            val = val And System.Convert.ToBoolean(o, CultureInfo.InvariantCulture)
        Next

        If (IsReversed) Then
            val = Not val
        End If

        If (val) Then
            Return Visibility.Visible
        Else
            If (UseHidden) Then
                Return Visibility.Hidden
            Else
                Return Visibility.Collapsed
            End If
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
