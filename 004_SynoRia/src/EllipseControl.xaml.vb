Imports System.Windows
Imports System.Windows.Controls


''' <summary>
''' Picks between two templates that are assigned from outside, typically in XAML.
''' </summary>
Public Class NodeArcTemplateSelector
    Inherits DataTemplateSelector
    ''' <summary>
    ''' Both templates stay Nothing until they are set, and SelectTemplate then returns Nothing.
    ''' </summary>
    Private m_NodeTemplate As DataTemplate
    Private m_ArcTemplate As DataTemplate

    Public Property NodeTemplate() As DataTemplate
        Get
            Return m_NodeTemplate
        End Get
        Set(ByVal value As DataTemplate)
            m_NodeTemplate = value
        End Set
    End Property

    Public Property ArcTemplate() As DataTemplate
        Get
            Return m_ArcTemplate
        End Get
        Set(ByVal value As DataTemplate)
            m_ArcTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Only EllipseControl items get NodeTemplate. Anything else, including Nothing, gets
    ''' ArcTemplate.
    ''' </summary>
    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        ' The TypeOf test also matches subclasses of EllipseControl, so they get NodeTemplate as
        ' well.
        If TypeOf item Is EllipseControl Then
            Return NodeTemplate
        Else
            Return ArcTemplate
        End If
    End Function
End Class
