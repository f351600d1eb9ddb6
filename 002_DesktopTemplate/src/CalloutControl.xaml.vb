' User control whose constructor only loads its XAML-defined content through InitializeComponent.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Partial Public Class CalloutControl
	Inherits UserControl

	Public Sub New()
		InitializeComponent()
	End Sub
End Class
