''' <summary>
''' Serializable pairing of a floor number with its Node; DisplayName and PrintData both read
''' FlrNode, so it must be set before either is used.
''' </summary>
<Serializable()>
Public Class FloorNode
    Public FloorNumber As Integer = 0

    Public FlrNode As Node = Nothing

    Public ReadOnly Property DisplayName As String
        Get
            Return FlrNode.ToString()
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal floorNum As Integer, ByVal flrNode As Node)
        Me.FloorNumber = floorNum
        Me.FlrNode = flrNode
    End Sub

    ''' <summary>
    ''' Output starts at Indents tabs and nests the node one level deeper.
    ''' </summary>
    Public Function PrintData(ByVal Indents As Integer) As String
        Dim indent As String = New String(vbTab, Indents)
        Dim output As String = ""
        output &= indent & "FloorNumber: " & FloorNumber & vbCrLf
        output &= indent & "Node: " & vbCrLf & FlrNode.PrintData2(Indents + 1) & vbCrLf
        Return output
    End Function
End Class
