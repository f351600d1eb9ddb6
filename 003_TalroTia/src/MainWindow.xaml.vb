' Converters for WPF data bindings that turn bound values into what the view shows. They cover
' booleans to integers, text or radio-button state; lists of doubles to sums, differences,
' products, quotients, maxima and Thickness margins; two points to an arrowhead polygon; and
' category names to points of interest or their images. Only BoolToIntConverter holds state, its
' IsReversed flag, so an instance of any other converter can serve many bindings. The POI
' converters read the shared PoiLists, and ArrowHeadConverter reads GlobalDisplaySettings, each
' time they convert, so their output follows whatever those hold when the binding updates. Several
' arithmetic converters skip inputs that are not boxed Double and clamp negative results to zero.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Collections.ObjectModel

Public Class ToolTipValToStringOrNull
    Implements IValueConverter
#Region "IValueConverter Members"
    ''' <summary>
    ''' A null or empty string becomes Nothing, so a binding target such as a ToolTip gets no
    ''' content instead of an empty string. Any other value passes through unchanged.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If String.IsNullOrEmpty(CStr(value)) Then Return Nothing Else Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
#End Region
End Class

Public Class EnumToBooleanConverter
    Implements IValueConverter

    ''' <summary>
    ''' Made for binding a radio button's IsChecked to an enum: the result is True only when the
    ''' bound value equals the ConverterParameter. A parameter written as plain text in XAML is a
    ''' String, and it never equals an enum value, so the parameter must be the enum member itself.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value.Equals(parameter)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Checking a button writes its parameter back to the source. Unchecking returns
        ' Binding.DoNothing, so the button losing its check does not overwrite the value another
        ' button just set.
        If value.Equals(True) Then
            Return parameter
        Else
            Return System.Windows.Data.Binding.DoNothing
        End If
    End Function
End Class

Public Class ArrowHeadConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Builds a three-point polyline shaped like a V, with the tip in the middle. values(0) is the
    ''' line's start point and values(1) its end point; both must be boxed Point.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim StartCoord As Point = DirectCast(values(0), Point)
        Dim X1 = StartCoord.X
        Dim Y1 = StartCoord.Y
        Dim EndCoord As Point = DirectCast(values(1), Point)
        Dim X2 = EndCoord.X
        Dim Y2 = EndCoord.Y

        Dim ArrowSide As Double = GlobalDisplaySettings.PathArrowHeadSize.Width
        Dim ArrowHeight As Double = GlobalDisplaySettings.PathArrowHeadSize.Height

        ' In every mode except MiddleOfLine, the tip becomes the point LineMidpoint returns for
        ' the two ends with argument 0.
        If GlobalDisplaySettings.PathEndCapPosition <> LineEndCapPosition.MiddleOfLine Then
            Dim FullPath = LineMidpoint(New Point(X1, Y1), New Point(X2, Y2), 0)
            X2 = FullPath.X
            Y2 = FullPath.Y
        End If

        ' theta is the direction pointing from the tip back toward the start. The two wing points
        ' are each ArrowSide along that direction and ArrowHeight to either side of it. Example:
        ' start (0,0), tip (10,0), side 4, height 3 gives theta = pi, so the wings are bpt (6,-3)
        ' and cpt (6,3).
        Dim theta As Double = Math.Atan2(Y1 - Y2, X1 - X2)
        Dim sint As Double = Math.Sin(theta)
        Dim cost As Double = Math.Cos(theta)

        Dim apt As Point = New Point(X2, Y2)
        Dim bpt As Point = New Point(X2 + (ArrowSide * cost - ArrowHeight * sint), Y2 + (ArrowSide * sint + ArrowHeight * cost))
        Dim cpt As Point = New Point(X2 + (ArrowSide * cost + ArrowHeight * sint), Y2 - (ArrowHeight * cost - ArrowSide * sint))
        Dim ReturnValue As New PointCollection()
        ' The order wing, tip, wing draws the two strokes of the V, meeting at the tip.
        ReturnValue.Add(bpt)
        ReturnValue.Add(apt)
        ReturnValue.Add(cpt)
        Return ReturnValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class LiftTypeConverter
    Implements IValueConverter
#Region "IValueConverter Members"
    ''' <summary>
    ''' The bound value's content is ignored. Every call returns a new list of the same four lift
    ''' types in this fixed order, for use as an ItemsSource.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim t As Type = value.GetType
        Dim Output As New List(Of Object)
        Output.Add(VerticalLiftTypes.Elevator)
        Output.Add(VerticalLiftTypes.Escalator)
        Output.Add(VerticalLiftTypes.Stairs)
        Output.Add(VerticalLiftTypes.Ramp)
        Return Output
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("Not Implemented")
    End Function
#End Region
End Class

Public Class BoolToIntConverter
    Implements IValueConverter
    ''' <summary>
    ''' When True, the mapping is flipped in both directions. It is set through the constructor or
    ''' the IsReversed property.
    ''' </summary>
    Private m_IsReversed As Boolean

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Convert.ToBoolean turns Nothing into False and any nonzero number into True. Example:
        ' with IsReversed set, True gives 0 and False gives 1.
        Dim B As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        If IsReversed Then
            Return If(B, 0, 1)
        Else
            Return If(B, 1, 0)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack returns a Boolean, not an Integer, so a control that edits the integer
        ' writes a Boolean back. Nonzero means True before any reversal.
        Dim B As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        If IsReversed Then
            Return Not B
        Else
            Return B
        End If
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal DoReverse As Boolean)
        IsReversed = DoReverse
    End Sub

    Public Property IsReversed() As Boolean
        Get
            Return m_IsReversed
        End Get
        Set(value As Boolean)
            m_IsReversed = value
        End Set
    End Property
End Class

Public Class BoolToYesNoConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, ByVal parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing converts to False and therefore shows "No".
        Dim input As Boolean = System.Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        If input = False Then Return "No" Else Return "Yes"
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, ByVal parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class MultiplyConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Multiplies every boxed Double and skips anything else, such as boxed integers or UnsetValue.
    ''' Example: (2.0, "x", 3.0) gives 6. An empty array or no doubles gives 1.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim RunningTotal As Double = 1
        For x As Integer = 0 To values.Length - 1
            If TypeOf values(x) Is Double Then
                RunningTotal *= CDbl(values(x))
            End If
        Next

        Return RunningTotal
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class DivideConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' values(0) is the dividend, and each later Double divides it in turn. If values(0) is not
        ' a Double, the dividend becomes 1. Dividing by 0.0 yields Infinity or NaN rather than an
        ' exception. Example: (12.0, 2.0, 3.0) gives 2.
        Dim RunningTotal As Double = 1
        If TypeOf values(0) Is Double Then
            RunningTotal = CDbl(values(0))
        End If
        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Double Then
                RunningTotal /= CDbl(values(x))
            End If
        Next

        Return RunningTotal
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class DivideBy2Converter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' A non-Double value counts as 0, so it yields 0 rather than an error.
        Dim OutputValue As Double = 0
        If TypeOf value Is Double Then
            OutputValue = CDbl(value)
        End If
        OutputValue /= 2
        Return OutputValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class PoiNameToPoiImageConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"

    ''' <summary>
    ''' Looks up the image of the first POI in the first active PoiList whose category name contains
    ''' the bound text, ignoring case. Because this is a substring match, a short name can match a
    ''' longer category that comes earlier in the list.
    ''' </summary>
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If String.IsNullOrEmpty(CStr(value)) Then Return Nothing
        Dim PoiType As String = CStr(value)
        ' ElementAtOrDefault(0) gives Nothing when no list is active, and the next check then
        ' returns Nothing.
        Dim ActivePoiList As PoiList = (From p In PoiLists Where p.IsActive = True).ElementAtOrDefault(0)
        If Not IsNothing(ActivePoiList) AndAlso ActivePoiList.Count > 0 Then
            Dim OutputPoi = (From p In ActivePoiList Where p.CategoryName.ToLower.Contains(PoiType.ToLower)).ElementAtOrDefault(0)
            If Not IsNothing(OutputPoi) Then
                Return OutputPoi.Image
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Finds the category name by searching the active list for the first POI whose Image
        ' equals the bound bitmap.
        Dim i As BitmapImage = CType(value, BitmapImage)
        Dim ActivePoiList As PoiList = (From p In PoiLists Where p.IsActive = True).ElementAtOrDefault(0)
        Return (From p In ActivePoiList Where p.Image.Equals(i)).ElementAtOrDefault(0).CategoryName
    End Function

#End Region
End Class

Public Class PoiNameToPoiConverter
    Implements System.Windows.Data.IValueConverter

#Region "IValueConverter Members"

    ''' <summary>
    ''' Unlike the image converter, this one needs the category name to match exactly, ignoring
    ''' case. It returns the POI object itself, or Nothing when no POI matches.
    ''' </summary>
    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If String.IsNullOrEmpty(CStr(value)) Then Return Nothing
        Dim PoiType As String = CStr(value)
        Dim ActivePoiList As talrotia.PoiList = (From p In PoiLists Where p.IsActive = True).ElementAtOrDefault(0)
        If Not IsNothing(ActivePoiList) AndAlso ActivePoiList.Count > 0 Then
            Dim OutputPoi = (From p In ActivePoiList Where p.CategoryName.ToLower = PoiType.ToLower).ElementAtOrDefault(0)
            Return OutputPoi
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim Temp As POI = CType(value, POI)
        ' A null POI goes back to the source as an empty string, not Nothing.
        If Not IsNothing(Temp) Then Return Temp.CategoryName Else Return ""
    End Function

#End Region
End Class

Public Class SubtractConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' values(0) minus every later Double. Example: (10.0, 3.0, 4.0) gives 3. A result below
        ' zero, such as (5.0, 8.0), gives 0, so a size bound to it never goes negative.
        Dim RunningTotal As Double = 0
        If TypeOf values(0) Is Double Then
            RunningTotal = CDbl(values(0))
        End If
        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Double Then
                RunningTotal -= CDbl(values(x))
            End If
        Next

        Return If(RunningTotal >= 0, RunningTotal, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class CanvasTopLeftConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        'Set up return values
        Dim RunningTotal As Double = 0
        'Return no top coord if no values are passed: 
        If values.Length = 0 Then Return 0.0
        'Return no top coord if the wrong types are passed: 
        For Each o As Object In values
            ' Any non-Double, including UnsetValue while a binding is still resolving, yields 0.0
            ' instead of throwing.
            If TypeOf o IsNot Double Then Return 0.0
        Next

        Dim NodeCenterX As Double = values(0) 'Coords and sizes for use in subtraction
        Dim NodeCenterY As Double = values(1)
        Dim NodeSize As Double = values(2)
        ' Example: values (100, 20, 40) give 100 - (40 - 20) / 2 = 90. The result is then clamped
        ' at 0.
        RunningTotal = NodeCenterX - ((NodeSize - NodeCenterY) / 2) 'Set up return values from subtraction
        Return If(RunningTotal >= 0, RunningTotal, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class MarginOffsetConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IMultiValueConverter.Convert
        ' Two fixed fallbacks exist: Thickness(7) when no values arrive, and Thickness(5) when any
        ' value is not a Double or is NaN.
        Dim TL As New Thickness(0)
        'Return no margin if no values are passed: 
        If values.Length = 0 Then Return New Thickness(7)
        'Return all defaults if the wrong types are passed: 
        For i As Integer = 0 To values.Length - 1
            If TypeOf values(i) IsNot Double OrElse Double.IsNaN(values(i)) Then Return New Thickness(5)
        Next
        Dim CenterX As Double = values(0) 'Canvas Center should equal original coords supplied by x,y and the parent canvas
        Dim CenterY As Double = values(1)
        Dim Scale As Double = values(2)
        ' Both offsets are negated and divided by Scale twice. Example: (100, 50, 2) gives left
        ' -25 and top -12.5. A Scale of 0 yields infinite or NaN margins, because Double division
        ' does not throw.
        Dim TopMargin As Double = -CenterY / Scale / Scale
        Dim LeftMargin As Double = -CenterX / Scale / Scale
        Return New Thickness(LeftMargin, TopMargin, 0, 0)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() _
                Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class ValuesToCanvasLeftPositionConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Uses the same fallbacks and the same arithmetic as MarginOffsetConverter: (100, 50, 2) gives
    ''' a Thickness of left -25 and top -12.5.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IMultiValueConverter.Convert
        Dim TL As New Thickness(0)
        'Return no margin if no values are passed: 
        If values.Length = 0 Then Return New Thickness(7)
        'Return all defaults if the wrong types are passed: 
        For i As Integer = 0 To values.Length - 1
            If TypeOf values(i) IsNot Double OrElse Double.IsNaN(values(i)) Then Return New Thickness(5)
        Next
        Dim CenterX As Double = values(0) 'Canvas Center should equal original coords supplied by x,y and the parent canvas
        Dim CenterY As Double = values(1)
        Dim Scale As Double = values(2)
        Dim TopMargin As Double = -CenterY / Scale / Scale
        Dim LeftMargin As Double = -CenterX / Scale / Scale
        Return New Thickness(LeftMargin, TopMargin, 0, 0)
    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() _
                Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class ValuesToNodeIconCanvasTopConverter
    Implements IMultiValueConverter

#Region "IMultiValueConverter Members"

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim NodeSize, NodeIconSize, CenterX, CenterY As Double
        ' The fallback here is a boxed Integer 0, not a Thickness, both when no values arrive and
        ' when any value is a non-Double or NaN.
        If values.Length = 0 Then Return 0
        If values.Any(Function(j As Object) TypeOf j IsNot Double OrElse Double.IsNaN(CDbl(j))) Then Return 0
        NodeSize = values(0) / 2
        NodeIconSize = values(1) / 2
        ' The margins come from values(0), values(1) and values(2) with the same formula as
        ' MarginOffsetConverter. Example: (100, 50, 2) gives left -25 and top -12.5.
        CenterX = CDbl(values(0)) 'Canvas Center should equal original coords supplied by x,y and the parent canvas
        CenterY = CDbl(values(1))
        Dim Scale As Double = CDbl(values(2)) 'Figure out zoom level of the page
        Dim TopMargin As Double = -CenterY / Scale / Scale 'Apply dynamic top offset to layout based on current scale
        Dim LeftMargin As Double = -CenterX / Scale / Scale
        Return New Thickness(LeftMargin, TopMargin, 0, 0)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
#End Region
End Class


Public Class ValuesToThicknessConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IMultiValueConverter.Convert

        'Return all defaults if the wrong types are passed: 
        For Each o As Object In values
            ' The check runs before the count is examined, so an empty array passes it and reaches
            ' Case Else.
            If TypeOf o IsNot Double Then Return New Thickness(0)
        Next

        ' The count picks the layout. One value gives a uniform thickness. Two values give
        ' left/right and top/bottom; for example, (4, 8) gives left 4, top 8, right 4, bottom 8.
        ' Four values give left, top, right, bottom. Any other count gives zero.
        Select Case values.Length
            Case 1
                Return New Thickness(CDbl(values(0)))
            Case 2
                Return New Thickness(CDbl(values(0)), CDbl(values(1)), CDbl(values(0)), CDbl(values(1)))
            Case 4
                Return New Thickness(CDbl(values(0)), CDbl(values(1)), CDbl(values(2)), CDbl(values(3)))
            Case Else
                Return New Thickness(0)
        End Select
    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() _
                Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class AddConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' Sums values(0) and every later Double, skipping anything else. A negative total, such as
        ' (3.0, -5.0), gives 0.
        Dim RunningTotal As Double = 0
        If TypeOf values(0) Is Double Then
            RunningTotal = CDbl(values(0))
        End If
        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Double Then
                RunningTotal += CDbl(values(x))
            End If
        Next
        Return If(RunningTotal >= 0, RunningTotal, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class AddImageHeightConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' Adds up the ActualHeight of every Image passed in and skips non-Image values. An image not
    ''' yet laid out reports an ActualHeight of 0 and adds nothing.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim RunningTotal As Double = 0
        If TypeOf values(0) Is Image Then
            RunningTotal = CDbl(CType(values(0), Image).ActualHeight)
        End If
        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Image Then
                RunningTotal += CDbl(CType(values(x), Image).ActualHeight)
            End If
        Next
        Return If(RunningTotal >= 0, RunningTotal, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class MaxValueConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' The starting value is values(0), or 0 if values(0) is not a Double, so a negative
        ' largest value comes out as 0 either way. Example: (3.0, 7.5, 2.0) gives 7.5.
        Dim LargestVal As Double = 0
        If TypeOf values(0) Is Double Then
            LargestVal = CDbl(values(0))
        End If
        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Double AndAlso CDbl(values(x)) > LargestVal Then
                LargestVal = CDbl(values(x))
            End If
        Next

        Return If(LargestVal >= 0, LargestVal, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class BuildingsAndFloorsWidthCalculator
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        ' values(0) minus every later Double. A Visibility value is not a Double, so the
        ' subtraction skips it.
        Dim RunningSum As Double = 0

        If TypeOf values(0) Is Double Then
            RunningSum = CDbl(values(0))
        End If

        For x As Integer = 1 To values.Length - 1
            If TypeOf values(x) Is Double Then
                RunningSum -= CDbl(values(x))
            End If
        Next

        ' With exactly three values and a third that is Collapsed or Hidden, the subtraction is
        ' discarded and values(0) is used alone. Example: (800, 200, Collapsed) gives 800, while
        ' (800, 200, Visible) gives 600.
        If values.Length = 3 AndAlso TypeOf values(2) Is Visibility AndAlso values(2) <> Visibility.Visible Then RunningSum = CDbl(values(0))

        Return If(RunningSum >= 0, RunningSum, 0)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function
End Class

Public Class ColorPickersAreOpenConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IMultiValueConverter.Convert
        ' True when any of the first six values is true, so at least six bindings must be
        ' supplied. CBool treats Nothing as False.
        If CBool(values(0)) OrElse CBool(values(1)) OrElse CBool(values(2)) OrElse CBool(values(3)) OrElse CBool(values(4)) OrElse CBool(values(5)) _
            Then Return True Else Return False
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() _
                Implements IMultiValueConverter.ConvertBack
        Return {}
    End Function
End Class

Public Class DepartmentGroupObservableCollectionConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IValueConverter.Convert
        ' Hands the target an array copy of the collection. Changes made to the collection later
        ' reach the target only when the binding converts again. Any other input gives an empty
        ' array.
        If TypeOf value Is ObservableCollection(Of DepartmentGroup) Then Return DirectCast(value, ObservableCollection(Of DepartmentGroup)).ToArray Else Return New DepartmentGroup() {}
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
                Implements IValueConverter.ConvertBack
        ' Wraps the edited array in a new ObservableCollection, so the source receives a different
        ' collection instance each time. Any other input gives an empty collection.
        If TypeOf value Is DepartmentGroup() Then Return New ObservableCollection(Of DepartmentGroup)(DirectCast(value, DepartmentGroup())) Else Return New ObservableCollection(Of DepartmentGroup)
    End Function
End Class
