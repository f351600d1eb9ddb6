' Holds a department group's name and description and raises PropertyChanged only when either
' value actually changes, so data-bound views refresh; IsMatch and ToString work as in the plain
' department type.
Imports System.ComponentModel

Public Class DepartmentGroup
    Implements INotifyPropertyChanged

    'A name for Department Group
    Private _Name As String = ""
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' An equal value returns before raising PropertyChanged, so bindings get no notice of
            ' writes that change nothing.
            If _Name = value Then Exit Property

            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    'A description for Department Group
    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            If _Description = value Then Exit Property

            _Description = value
            OnPropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' Goes through the Name setter, so a non-empty name raises PropertyChanged during
    ''' construction.
    ''' </summary>
    Public Sub New(ByVal newName As String)
        Name = newName
    End Sub

    Public Sub New()

    End Sub

    Public Function IsMatch(ByVal Value As String) As Boolean
        ' Both sides are lowercased, so "Sales" matches "SALES".
        Return Name.ToLower = Value.ToLower
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
