''' <summary>
''' Stores information on IntermediateNode and FloorNumber that are used or reserved (frozen)
''' </summary>
Public Class UsedId
    Public PID As Integer
    Public ItemType As LockedItemType
    Public ParentID As Integer
    Public ItemID As Integer
    ''' <summary>
    ''' Marks an entry as reserved (frozen) rather than only used.
    ''' </summary>
    Public IsFrozen As Boolean

    Public Sub New()
        'deserialize needs parameterless constructor
    End Sub

    Public Sub New(_PID As Integer, _ItemType As LockedItemType, _ParentID As Integer, _ItemID As Integer, _IsFrozen As Boolean)
        PID = _PID
        ItemType = _ItemType
        ParentID = _ParentID
        ItemID = _ItemID
        IsFrozen = _IsFrozen
    End Sub

    ''' <summary>
    ''' Builds a JSON object from the public fields found through reflection, in the order GetFields
    ''' returns them. Every value is written as a quoted string, so PID 7 becomes "PID":"7" and True
    ''' becomes "True".
    ''' </summary>
    Public Function ToJson() As String
        Dim r As String = "{"
        Dim Fields As System.Reflection.FieldInfo() = Me.GetType.GetFields()
        Dim NumFields = Fields.Length

        For i = 0 To Fields.Length - 1
            Dim field As System.Reflection.FieldInfo = Fields(i)
            ' With Option Strict off, the boxed field value is converted to text on assignment; a
            ' field holding Nothing would leave s as Nothing.
            Dim s As String = field.GetValue(Me)
            ' Double quotes inside a value become single quotes, so the value cannot end its JSON
            ' string early.
            s = s.Replace("""", "'")
            r = r & """" & field.Name & """:""" & s & """"
            ' Adds a comma after every field except the last, so the output has no trailing comma.
            If NumFields > 1 AndAlso i < Fields.Length - 1 Then
                r = r & ","
            End If
        Next

        Return r & "}"
    End Function

End Class

''' <summary>
''' Stores information on IntermediateNode and FloorNumber that are used or reserved (frozen)
''' </summary>
Public Class UsedFloorNumber

    Public PID As Integer
    Public ParentID As Integer
    Public FloorNumber As Integer
    Public IsFrozen As Boolean

    Public Sub New()
        'deserialize needs parameterless constructor
    End Sub

    Public Sub New(_PID As Integer, _ParentID As Integer, _FloorNumber As Integer, _IsFrozen As Boolean)
        PID = _PID
        ParentID = _ParentID
        FloorNumber = _FloorNumber
        IsFrozen = _IsFrozen
    End Sub

    ''' <summary>
    ''' Same reflection-based serializer as UsedId.ToJson. If the fields come back in declaration
    ''' order, the result is {"PID":"3","ParentID":"10","FloorNumber":"2","IsFrozen":"False"} for
    ''' the values 3, 10, 2 and False.
    ''' </summary>
    Public Function ToJson() As String
        Dim r As String = "{"
        Dim Fields As System.Reflection.FieldInfo() = Me.GetType.GetFields()
        Dim NumFields = Fields.Length

        For i = 0 To Fields.Length - 1
            Dim field As System.Reflection.FieldInfo = Fields(i)
            Dim s As String = field.GetValue(Me)
            s = s.Replace("""", "'")
            r = r & """" & field.Name & """:""" & s & """"
            If NumFields > 1 AndAlso i < Fields.Length - 1 Then
                r = r & ","
            End If
        Next

        Return r & "}"
    End Function

End Class

Public Class FrozenIdListRequest
    'Class to submit request to 'fitness-gene' webservice

    Public UID As Integer
    Public PID As Integer
    Public ItemType As LockedItemType

    Public Sub New()
        'deserialize needs parameterless constructor
    End Sub

    Public Sub New(_UID As Integer, _PID As Integer, _ItemType As LockedItemType)
        UID = _UID
        PID = _PID
        ItemType = _ItemType
    End Sub

    ''' <summary>
    ''' Serializes UID, PID and ItemType with the same quoted-string scheme as the other ToJson
    ''' methods.
    ''' </summary>
    Public Function ToJson() As String
        Dim r As String = "{"
        Dim Fields As System.Reflection.FieldInfo() = Me.GetType.GetFields()
        Dim NumFields = Fields.Length

        For i = 0 To Fields.Length - 1
            Dim field As System.Reflection.FieldInfo = Fields(i)
            Dim s As String = field.GetValue(Me)
            s = s.Replace("""", "'")
            r = r & """" & field.Name & """:""" & s & """"
            If NumFields > 1 AndAlso i < Fields.Length - 1 Then
                r = r & ","
            End If
        Next

        Return r & "}"
    End Function
End Class

''' <summary>
''' An id with its used and frozen flags; the one-argument constructor leaves both flags False.
''' </summary>
Public Class IdInfo
    Public id As Integer
    Public used As Boolean
    Public frozen As Boolean

    Public Sub New()
        'deserialize needs parameterless constructor
    End Sub

    Public Sub New(_id As Integer)
        id = _id
    End Sub

End Class

Public Class FloorNumberInfo
    Public number As Integer

    Private _used As Boolean
    Public Property used As Boolean
        Get
            Return _used
        End Get
        Set(value As Boolean)
            ' Assigns only when the value differs, so setting the current value leaves the field
            ' unchanged.
            If value <> _used Then
                _used = value
            End If
        End Set
    End Property

    Private _frozen As Boolean
    Public Property frozen As Boolean
        Get
            Return _frozen
        End Get
        Set(value As Boolean)
            If value <> _frozen Then
                _frozen = value
            End If
        End Set
    End Property

    Public Sub New()
        'deserialize needs parameterless constructor
    End Sub

    Public Sub New(_number As Integer)
        number = _number
    End Sub

    ''' <summary>
    ''' Returns only the number, so a FloorNumberInfo with number 12 shows as "12" wherever it is
    ''' converted to text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return number.ToString
    End Function

End Class
