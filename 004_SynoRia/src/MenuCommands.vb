' The window's menu commands; HomeWindow2.xaml binds them to the menu handlers.
Public Class MenuCommands
    Public Shared ReadOnly SaveProjectCommand As New RoutedUICommand("Save Project", "SaveProject", GetType(MenuCommands))
    Public Shared ReadOnly SaveProjectAsCommand As New RoutedUICommand("Save Project As", "SaveProjectAs", GetType(MenuCommands))
    Public Shared ReadOnly MenuShowAboutInfoCommand As New RoutedUICommand("About", "MenuShowAboutInfo", GetType(MenuCommands))
    Public Shared ReadOnly MenuExitCommand As New RoutedUICommand("Exit", "MenuExit", GetType(MenuCommands))
End Class
