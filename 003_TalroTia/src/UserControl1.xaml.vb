' Code-behind for a plain user control that only loads its XAML.
Imports System.Windows.Controls

Public Class UserControl1
    Inherits UserControl

    Public Sub New()

        InitializeComponent()

    End Sub

End Class
