''' <summary>
''' Models a vertical lift as an ID, an optional name and a list of floor nodes, each pairing a
''' floor number with a Node. Both types are Serializable, and PrintData builds an indented text
''' dump by going from the lift into each floor node and from there into the node's PrintData2,
''' adding one tab per level.
''' </summary>
<Serializable> _
Public Class VerticalLift

    Public ID As Integer = 0
    Public Name As String = ""
    Public Property FloorNodes As New List(Of FloorNode)

    Public ReadOnly Property DisplayName() As String
        Get
            ' The suffix appears only when Name is non-empty: ID 3 with Name East gives
            ' VerticalLift_3_East, and an empty Name gives VerticalLift_3.
            Return "VerticalLift_" & ID & IIf(Name.Length > 0, "_" & Name, "")
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "VerticalLift_" & ID & IIf(Name.Length > 0, "_" & Name, "")
    End Function

    Public Function PrintData(ByVal Indents As Integer) As String
        Dim spacing As String = New String(vbTab, Indents)
        Dim returnedString As String = ""

        returnedString &= spacing & "ID: " & ID & vbCrLf
        returnedString &= spacing & "Name: " & Name & vbCrLf
        Dim index As Integer = 0
        For Each vls As FloorNode In FloorNodes
            ' Each floor node is printed one level deeper and labelled with its position in
            ' FloorNodes.
            returnedString &= spacing & "FloorNodes(" & index & "): " & vbCrLf & vls.PrintData(Indents + 1) & vbCrLf
            index += 1
        Next
        Return returnedString
    End Function
End Class

<Serializable> _
Public Class FloorNode
    Public FloorNumber As Integer = 0
    Public fd As Node = Nothing

    Public ReadOnly Property DisplayName() As String
        Get
            Return fd.ToString
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal floorNum As Integer, ByVal flrNode As Node)
        FloorNumber = floorNum
        fd = flrNode
    End Sub

    Public Function PrintData(ByVal Indents As Integer) As String
        Dim spacing As String = New String(vbTab, Indents)
        Dim returnedString As String = ""

        returnedString &= spacing & "FloorNumber: " & FloorNumber & vbCrLf
        returnedString &= spacing & "Node: " & vbCrLf & fd.PrintData2(Indents + 1) & vbCrLf
        Return returnedString
    End Function
End Class
