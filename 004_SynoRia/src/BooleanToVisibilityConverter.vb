' Single-value binding converter that maps a Boolean-like value to a Visibility. IsReversed
' inverts the test and UseHidden picks Hidden over Collapsed for the false case; ConvertBack is
' not supported.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

Public NotInheritable Class BooleanToVisibilityConverter
    Implements System.Windows.Data.IValueConverter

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

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' System.Convert.ToBoolean accepts more than Boolean: "True"/"False" strings and numbers
        ' (non-zero is True) also work, a null value gives False, and unconvertible input throws.
        Dim val As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        ' Example: value 0 with IsReversed becomes True, so the element is Visible.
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

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function


End Class
