' Provides unit-of-length names in singular or plural, parsing of a unit name back to the enum,
' and English phrase fields for direction text.
Imports SynoRia.StaticClasses

Public Class ScaleUnit

  Public Enum UnitsOfLength
    inch
    foot
    yard
    mile
    centimeter
    meter
    kilometer
  End Enum
  ''' <summary>
  ''' Must keep the same member order as UnitsOfLength, because Unit maps between the two by numeric
  ''' value.
  ''' </summary>
  Enum UnitsOfLengthPlural
    inches
    feet
    yards
    miles
    centimeters
    meters
    kilometers
  End Enum
  ''' <summary>
  ''' A count of 1 or less, including 0 and negatives, gives the singular name; otherwise the same
  ''' value is named from the plural enum, so Unit(foot, 3) returns "feet".
  ''' </summary>
  Public Shared Function Unit(UnitType As UnitsOfLength,
                              Optional Number As Integer = 1) As String
    If Number <= 1 Then
      Return [Enum].GetName(GetType(UnitsOfLength), UnitType)
    Else
      Return [Enum].GetName(GetType(UnitsOfLengthPlural), UnitType)
    End If
  End Function
  ''' <summary>
  ''' Case-insensitive match on singular names only: "METER" gives meter, while "feet" or an unknown
  ''' word falls back to foot.
  ''' </summary>
  Public Shared Function StringToUnitsOfLength(str As String) As UnitsOfLength
    For Each e As Integer In [Enum].GetValues(GetType(UnitsOfLength))
      If [Enum].GetName(GetType(UnitsOfLength), e).ToLower = str.ToLower Then Return e
    Next
    Return UnitsOfLength.foot
  End Function
End Class

Public Class Language
  Public turnLeft As String = "Turn Left"
  Public turnRight As String = "Turn Right"
  Public turnSlRight As String = "Take a Slight Right"
  Public turnSlLeft As String = "Take a Slight Left"
  Public turnShLeft As String = "Take a Sharp Left"
  Public turnShRight As String = "Take a Sharp Right"
  Public turnContinue As String = "Continue"
  Public turnAround As String = "Turn Around"
  Public startPoint As String = "Starting Point"
  Public endPoint As String = "Destination"
  Public strExit As String = "Exit"
  Public strArrive As String = "arrive at"
  Public strCross As String = "Cross"
  Public Left As String = "Left"
  Public Right As String = "Right"
  ''' <summary>
  ''' Trailing spaces let these join a following word directly, e.g. Slight plus Left gives "Slight
  ''' Left".
  ''' </summary>
  Public Slight As String = "Slight "
  Public Sharp As String = "Sharp "
  Public Behind As String = "rear"
  Public Ahead As String = "front"
  Public North = "North"
  Public South = "South"
  Public West = "West"
  Public East = "East"
  Public Turn = "Turn "


End Class
