' Multi-binding converter that shows an element when at least one bound value is True. Every value
' is type-checked before any is read, so a single non-Boolean input throws
' InvalidOperationException instead of being skipped. The any-true result can then be inverted by
' IsReversed. UseHidden chooses Hidden over Collapsed for the false outcome. ConvertBack is not
' supported.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

Public NotInheritable Class AnyTrueBooleanToVisibilityVisibleConverter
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

        For Each o As Object In values
            If Not (TypeOf (o) Is Boolean) Then
                Throw New InvalidOperationException("Provided values must be boolean")
            End If
        Next

        ' Starts False, so an empty values array gives False, which means Collapsed normally and
        ' Visible when IsReversed is set.
        Dim val As Boolean = False

        For Each o As Boolean In values
            If (o) Then
                val = True
                Exit For
            End If
        Next

        ' Example: {False, True} gives True, and reversing it gives False, so the result is
        ' Collapsed, or Hidden with UseHidden.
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
