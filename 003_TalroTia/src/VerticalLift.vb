''' <summary>
''' Serializable lift with an id, optional name and per-floor nodes; DisplayName and ToString share
''' one format, and PrintData dumps everything as tab-indented text.
''' </summary>
<Serializable()>
Public Class VerticalLift
    Public ID As Integer = 0
    Public Name As String = ""
    Public Property FloorNodes As New List(Of FloorNode)

    Public ReadOnly Property DisplayName As String
        Get
            ' ID 4 with Name East gives "VerticalLift_4_East"; an empty Name gives
            ' "VerticalLift_4".
            Return "VerticalLift_" & ID & IIf(Name.Length > 0, "_" & Name, "")
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "VerticalLift_" & ID & IIf(Name.Length > 0, "_" & Name, "")
    End Function

    Public Function PrintData(ByVal Indents As Integer) As String
        Dim indent As String = New String(vbTab, Indents)
        Dim output As String = ""
        output &= indent & "ID: " & ID & vbCrLf
        output &= indent & "Name: " & Name & vbCrLf
        Dim counter As Integer = 0

        ' Each floor node is printed one indent level deeper under its index.
        For Each flrNode In FloorNodes
            output &= indent & "FloorNodes(" & counter & "): " & vbCrLf & flrNode.PrintData(Indents + 1) & vbCrLf
            counter += 1
        Next

        Return output
    End Function
End Class
