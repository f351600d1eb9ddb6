' What the kiosk knows of the service's project: its id, the destination groups and the chosen start and end.
Module ApiVars
    Public ProjectUniqueId As String = ""
    Public StartingDest As DestinationInfo
    Public EndingDest As DestinationInfo
    Public StartingDestName As String = ""
    Public StartingDestCoords As String = ""
    Public GetPathEndDestNames As New List(Of String)
    Public Groups As New List(Of DestinationGroup)
End Module
