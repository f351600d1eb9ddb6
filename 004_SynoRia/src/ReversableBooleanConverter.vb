' Binding converter that passes a Boolean through unchanged or negates it when IsReversed is set.
' It applies the same rule in both directions, so two-way bindings round-trip. The extra
' constructor lets code create a reversing instance directly.
Imports System.Windows.Data
Imports System.Windows
Imports System.Globalization

Public NotInheritable Class ReversableBooleanConverter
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
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' System.Convert.ToBoolean with invariant culture also accepts "True"/"False" strings and
        ' numbers, and it gives False for null.
        Dim val As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        If (IsReversed) Then
            val = Not val
        End If

        Return val
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Negating again undoes Convert: with IsReversed, True reaches the target as False and
        ' False comes back as True.
        Dim val As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)

        If (IsReversed) Then
            val = Not val
        End If

        Return val
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal DoReverse As Boolean)
        IsReversed = DoReverse

    End Sub

End Class
