' Stand-in for AvalonDock's layout model: the root, panels, document pane groups, document panes and documents that a DockingManager lays out.
Imports System.Windows.Markup

Namespace AvalonDock.Layout

    <ContentProperty("RootPanel")>
    Public Class LayoutRoot
        Public Property RootPanel As LayoutPanel
    End Class

    <ContentProperty("Children")>
    Public Class LayoutPanel
        Public Property Orientation As Orientation
        ''' <summary>
        ''' A plain List, unlike AvalonDock's observable Children, so later edits don't update the
        ''' view.
        ''' </summary>
        Public ReadOnly Property Children As New List(Of Object)
    End Class

    <ContentProperty("Children")>
    Public Class LayoutDocumentPaneGroup
        Public Property Orientation As Orientation
        Public ReadOnly Property Children As New List(Of LayoutDocumentPane)
    End Class

    <ContentProperty("Children")>
    Public Class LayoutDocumentPane
        Public ReadOnly Property Children As New List(Of LayoutDocument)
    End Class

    <ContentProperty("Content")>
    Public Class LayoutDocument
        Public Property Title As String
        Public Property CanClose As Boolean = True
        Public Property Content As Object
    End Class

End Namespace
