' Holds one map destination, plus a named grouping of destinations, for display. Coordinates,
' building and floor are kept as strings. Description is base64-decoded on assignment when it
' passes the base64 check, and is otherwise kept as given. Both classes override ToString so they
' display by name, and DestinationInfo also appends its description.
Imports System.Text

Public Class DestinationInfo
    Public Property x As String = ""
    Public Property y As String = ""
    Public Property name As String = ""
    Public Property isDestination As Boolean = False
    Public Property visible As Boolean = True
    Public Property ParentType As String = ""
    Public Property BuildingID As String = ""
    Public Property FloorNumber As String = ""
    Private _Description As String = ""
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            ' Reading this property back returns the decoded text rather than the value that was
            ' assigned.
            _Description = base64_decode(value)
        End Set
    End Property

    Public Property Category As String = ""
    Public Property IsKiosk As String = ""
    Public Property Path As PathInfo = Nothing

    Public Property IsFakeDest As Boolean = False

    ''' <summary>
    ''' After this call, name and ToString show the category in place of the earlier name.
    ''' </summary>
    Public Sub SetFakeDestTrue()
        name = Category
        IsFakeDest = True
    End Sub
    Public Sub New()

    End Sub
    Public Sub New(ByVal PositionX As Double, ByVal PositionY As Double)

        ' The doubles are converted to their string form using the current culture.
        x = PositionX
        y = PositionY

    End Sub

    ''' <summary>
    ''' Returns the input unchanged when it is null or empty, fails GlobalVars.IsBase64String, or
    ''' makes decoding throw, so plain text passes through as is.
    ''' </summary>
    Public Function base64_decode(ByVal input As String) As String
        Try
            If (String.IsNullOrEmpty(input)) Then
                Return input
            End If

            If Not GlobalVars.IsBase64String(input) Then
                Return input
            End If
            Dim Utf8EncodedBytes = Convert.FromBase64String(input)
            Return Encoding.UTF8.GetString(Utf8EncodedBytes)
        Catch ex As Exception
            Return input
        End Try
    End Function

    Public Overrides Function toString() As String
        ' For example, name "Lobby" and description "Main door" give "Lobby : Main door", while an
        ' empty description gives just "Lobby".
        Return name & IIf((String.IsNullOrEmpty(Description)), "", " : " & Description)
    End Function

End Class

Public Class DestinationGroup
    Public Property Name As String = ""
    Public Property Dests As List(Of DestinationInfo)
    Public Sub New()

    End Sub
    Public Sub New(ByVal _name As String, ByVal _dests As List(Of DestinationInfo))
        Name = _name
        Dests = _dests
    End Sub

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
