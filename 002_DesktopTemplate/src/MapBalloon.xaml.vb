' Balloon-style element whose caption is held in the Text dependency property, which starts as an
' empty string and can be bound or set from markup.
Imports System.ComponentModel
Imports System.Windows

Public Class MapBalloon
    ' Text - Define The Property
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(MapBalloon), New UIPropertyMetadata(String.Empty))

    ' Text - Define The Property Accessors
    <Category("Common")> _
    Public Property Text() As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property


    Sub New()
        InitializeComponent()
    End Sub
End Class
