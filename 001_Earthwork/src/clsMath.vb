''' <summary>
''' Supplies stateless planar and spatial geometry, unit, angle-text and trigonometric helpers built
''' around two point structures, a side-of-line enum, fixed angle constants and the shared tolerance
''' ZERO. The class keeps no instance fields, so an instance holds no state and its methods may be
''' called in any order. Higher routines are layered on lower ones. Polyline distance calls
''' point-to-segment distance and the side test. The side and containment tests all reduce to the
''' private cross-product helper. Bearing and DMS text pass through degree-radian conversion and
''' RoundToNearestNumber. Array routines read bounds with LBound and UBound and walk consecutive
''' vertex pairs; apart from PerimeterPolygon they do not wrap from last to first, so a ring must
''' repeat its first point, which IsPointArrayClosed can append.
''' </summary>
Public Class clsMath

    ''' <summary>
    ''' Planar point or vector; as a structure it is copied on assignment and when passed ByVal, and
    ''' a declared but unset value has X and Y of 0.
    ''' </summary>
    Public Structure pt2D
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' Spatial point or vector; the overloads whose names end in 2D compute their results from X
    ''' and Y alone, so Z plays no part there.
    ''' </summary>
    Public Structure pt3D
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    ''' <summary>
    ''' Values follow the sign of PointSideTest: a positive cross product maps to Left (1), a
    ''' negative one to Right (-1) and one within ZERO of 0 to OnLine, so the enum value can stand
    ''' for that sign.
    ''' </summary>
    Public Enum LineSide
        OnLine = 0
        Right = -1
        Left = 1
    End Enum

    ''' <summary>
    ''' Literal approximations of pi multiples to about 14 significant digits; they agree with
    ''' Math.PI only to within roughly 1e-14, and PIx1 is what the circle, sphere and cone formulas
    ''' use.
    ''' </summary>
    Public Const PId2 As Double = 1.5707963267949   ' pi / 2
    Public Const PIx1 As Double = 3.14159265358979   ' pi
    Public Const PIx2 As Double = 6.28318530717959   ' 2 * pi

    ' Denominator based
    Public Const OneThird As Double = 0.33333333
    ''' <summary>
    ''' Like OneThird above, these are rounded to eight decimals, so the sphere and cone volumes
    ''' built on them carry a relative error near 1e-8; VolumeCone(9, 4) returns 11.99999988 rather
    ''' than 12.
    ''' </summary>
    Public Const TwoThirds As Double = 0.66666667
    Public Const FourThirds As Double = 1.33333333

#Region " Radian Circle Positions "
    ''' <summary>
    ''' Quadrant boundaries that GetBearing and AzimuthBetweenPoints2D compare against, in radians
    ''' clockwise from north; RAD_180 carries one digit fewer than PIx1, so the two are not
    ''' bit-for-bit equal.
    ''' </summary>
    Public Const RAD_90 As Double = 1.5707963267949
    Public Const RAD_180 As Double = 3.1415926535898
    Public Const RAD_270 As Double = 4.71238898038469
    Public Const RAD_360 As Double = 6.28318530717959
#End Region

#Region " Float Constants "
    ''' <summary>
    ''' Absolute tolerance used as the default by FloatEqual and IsZero and applied directly to
    ''' coordinates, cross products and segment lengths; because it does not scale with magnitude, a
    ''' difference of 0.000004 counts as equal whether the values are near 1 or near 1,000,000.
    ''' </summary>
    Public Const ZERO As Double = 0.00001               ' If VB thinks something's zero, but I say otherwise
#End Region

#Region " Functions "

    ' Conversion functions
    Public Function AcresToSquareFeet(ByVal inValue As Double) As Double
        ' One acre is 43,560 square feet, so 2 acres give 87,120; SquareFeetToAcres divides by the
        ' same factor, making the pair inverse up to floating-point rounding.
        Return inValue * 43560.0
    End Function

    Public Function SquareFeetToAcres(ByVal inValue As Double) As Double
        Return inValue / 43560.0
    End Function


    ' Equality functions
    Public Function PointsAreEqual(ByVal pt1 As pt2D, ByVal pt2 As pt2D) As Boolean
        ' Equality is tested per axis, each within ZERO, not by Euclidean distance: points
        ' differing by 0.000009 in both X and Y count as equal though they lie about 0.0000127
        ' apart.
        PointsAreEqual = FloatEqual(pt1.X, pt2.X, clsMath.ZERO) And FloatEqual(pt1.Y, pt2.Y, clsMath.ZERO)
    End Function

    Public Function PointsAreEqual(ByVal pt1 As pt3D, ByVal pt2 As pt3D) As Boolean
        ' All three axes must each lie within ZERO; a Z difference alone makes the points unequal,
        ' unlike PointsAreEqualXY.
        PointsAreEqual = FloatEqual(pt1.X, pt2.X, clsMath.ZERO) And FloatEqual(pt1.Y, pt2.Y, clsMath.ZERO) And FloatEqual(pt1.Z, pt2.Z, clsMath.ZERO)
    End Function

    Public Function PointsAreEqualXY(ByVal pt1 As pt3D, ByVal pt2 As pt3D) As Boolean
        ' Ignores Z, so two points stacked at different elevations over the same plan position
        ' compare equal.
        PointsAreEqualXY = FloatEqual(pt1.X, pt2.X, clsMath.ZERO) And FloatEqual(pt1.Y, pt2.Y, clsMath.ZERO)
    End Function

    Public Function FloatEqual(ByVal inValue1 As Double, ByVal inValue2 As Double, Optional ByVal fltPrecision As Double = ZERO) As Boolean
        ' The comparison is strict, so a difference exactly equal to fltPrecision is unequal; 2.0
        ' and 2.000004 differ by 0.000004, below the default 0.00001, and compare equal.
        FloatEqual = Math.Abs(inValue2 - inValue1) < fltPrecision
    End Function


    ''' <summary>
    ''' Chosen when both values are Single; the Double default ZERO is narrowed to Single for the
    ''' precision.
    ''' </summary>
    Public Function FloatEqual(ByVal inValue1 As Single, ByVal inValue2 As Single, Optional ByVal fltPrecision As Single = ZERO) As Boolean
        FloatEqual = Math.Abs(inValue2 - inValue1) < fltPrecision
    End Function

    Public Function IsZero(ByVal inValue As Double, Optional ByVal fltPrecision As Double = ZERO) As Boolean
        ' Same strict test as FloatEqual against 0, so -0.000009 is zero under the default
        ' tolerance while 0.00001 is not.
        IsZero = Math.Abs(inValue) < fltPrecision
    End Function


    Public Function IsZero(ByVal inValue As Single, Optional ByVal fltPrecision As Single = ZERO) As Boolean
        IsZero = Math.Abs(inValue) < fltPrecision
    End Function

    ' number rounding function
    Public Function RoundToNearestNumber(ByVal inValue As Double, ByVal RoundToNumber As Double, Optional ByVal ForceRoundUp As Boolean = False, Optional ByVal ForceRoundDown As Boolean = False) As Double
        ' Divides by the step, rounds the quotient to a whole count of steps and multiplies back.
        ' Math.Round without a mode rounds midpoints to the even integer, so 12.5 on a step of 5
        ' (2.5 steps) gives 10. 17 on a step of 5 (3.4 steps) gives 15, or 20 with ForceRoundUp
        ' (3.9 steps) and 15 with ForceRoundDown (2.9 steps).
        Dim dblTempValue As Double
        Dim dblIntegralRoundToNumber As Integer
        Dim dblFraction As Integer

        ' An input equal to the step is returned unchanged before either force flag is applied.
        If inValue = RoundToNumber Then
            Return inValue
        Else

            dblTempValue = inValue / RoundToNumber
            If ForceRoundUp Then
                dblTempValue = dblTempValue + 0.5
                ' ForceRoundDown is a ByVal copy, so clearing it here makes ForceRoundUp win when
                ' both are set without touching the caller's value.
                ForceRoundDown = False
            End If
            If ForceRoundDown Then
                dblTempValue = dblTempValue - 0.5
            End If

            ' CInt raises OverflowException when the quotient falls outside the Integer range,
            ' which includes a zero step with a nonzero input, where the quotient is infinite.
            dblIntegralRoundToNumber = CInt(Math.Round(dblTempValue, 0))
            dblFraction = CInt(dblTempValue - dblIntegralRoundToNumber)
            dblTempValue = dblIntegralRoundToNumber + dblFraction

            RoundToNearestNumber = dblTempValue * RoundToNumber
        End If
    End Function

    ' Conversion functions
    Public Function RadiansToDMS(ByVal inValue As Double) As String
        ' The angle passes through RadiansToDegrees and is formatted with the default degree
        ' symbol.
        RadiansToDMS = DecimalDegreesToDMS(RadiansToDegrees(inValue))
    End Function

    ''' <summary>
    ''' Splits the magnitude into whole degrees, whole minutes and seconds rounded to two decimals,
    ''' then puts the input's sign on the degrees alone. For 12.5125 the degrees are 12; the
    ''' remaining 0.5125 degree is 30.75 minutes, giving 30 minutes and 45 seconds, so the text is
    ''' 12° 30' 45". Number text follows the current culture, so the decimal separator may be a
    ''' comma.
    ''' </summary>
    Public Function DecimalDegreesToDMS(ByVal inValue As Double, Optional ByVal UseDegreeSymbol As Boolean = True) As String
        Dim intDegrees As Double
        Dim intMinutes As Double
        Dim dblSeconds As Double

        ' A half-step ForceRoundDown on a step of 1 keeps the whole degrees of any value with a
        ' fractional part, 12.5125 giving 12. An exact whole number such as 13 can come out as 12,
        ' with the shortfall reappearing as 60 minutes that the carries below fold back into 13°
        ' 0' 0".
        intDegrees = RoundToNearestNumber(Math.Abs(inValue), 1.0, False, True)
        intMinutes = RoundToNearestNumber((Math.Abs(inValue) - intDegrees) * 60.0, 1.0, False, True)
        dblSeconds = Math.Round(((((Math.Abs(inValue) - intDegrees) * 60.0) - intMinutes)) * 60.0, 2)

        ' Rounding to two decimals can turn 59.996 seconds into 60, and the whole-minute step can
        ' leave 60 minutes, so each overflow is carried into the next unit; the seconds carry runs
        ' first so it can cascade into degrees.
        If dblSeconds >= 60.0 Then
            dblSeconds = dblSeconds - 60.0
            intMinutes = intMinutes + 1
        End If
        If intMinutes >= 60.0 Then
            intMinutes = intMinutes - 60.0
            intDegrees = intDegrees + 1
        End If

        ' Only the degrees are negated, so -12.5125 reads -12° 30' 45".
        If inValue < 0.0 Then
            intDegrees = intDegrees * -1.0
        End If

        If UseDegreeSymbol Then
            ' Chr(176) maps through the current ANSI code page, where in Latin-1 style pages it is
            ' the degree sign; the doubled quote inside the literal emits one quote character for
            ' seconds.
            DecimalDegreesToDMS = intDegrees & Chr(176) & " " & intMinutes & "' " & dblSeconds & """"
        Else
            ' A caret replaces the degree sign, so this text does not depend on the code page.
            DecimalDegreesToDMS = intDegrees & "^ " & intMinutes & "' " & dblSeconds & """"
        End If
    End Function

    ''' <summary>
    ''' Works in radians clockwise from north. It folds outAngle into its quadrant, writes the N/S
    ''' and E/W letters, and replaces outAngle with the acute angle measured from the north or south
    ''' axis. Results reach the caller only through the ByRef arguments.
    ''' </summary>
    Private Sub GetBearing(ByRef outAngle As Double, ByRef bearingLabel_NorthSouth As String, ByRef bearingLabel_EastWest As String)
        ' Subtracting whole turns brings angles of 2π or more below one full turn before the
        ' quadrant tests.
        While outAngle >= PIx2
            outAngle = outAngle - PIx2
        End While

        Dim angleType As Boolean = True

        ' Comparing True against each condition makes the chain an ordinary If/ElseIf on upper
        ' bounds; bounds are inclusive, so exactly 90° is labelled N…E and exactly 180° S…E.
        If angleType = (outAngle <= RAD_90) Then
            ' NE
            bearingLabel_NorthSouth = "N"
            bearingLabel_EastWest = "E"
        ElseIf angleType = (outAngle <= RAD_180) Then
            ' SE
            bearingLabel_NorthSouth = "S"
            bearingLabel_EastWest = "E"
            ' Reflects about south: 120° becomes 60°, read S 60 E.
            outAngle = RAD_180 - outAngle
        ElseIf angleType = (outAngle <= RAD_270) Then
            ' SW
            bearingLabel_NorthSouth = "S"
            bearingLabel_EastWest = "W"
            ' Algebraically outAngle minus 180°, the angle west of south: 200° gives 90 + (200 -
            ' 270) = 20, read S 20 W.
            outAngle = RAD_90 - ((outAngle - RAD_270) * -1)
        Else
            ' NW
            bearingLabel_NorthSouth = "N"
            bearingLabel_EastWest = "W"
            ' Measured back from north: 300° gives 360 - 300 = 60, read N 60 W.
            outAngle = PIx2 - outAngle
        End If
    End Sub

    Public Function DecimalDegreesToBearingDMS(ByVal inValue As Double, Optional ByVal UseDegreeSymbol As Boolean = True) As String
        ' GetBearing works in radians, so the degrees go in converted and the reduced angle
        ' returns to degrees before DMS formatting.
        Dim asDblReference As Double = DegreesToRadians(inValue)
        Dim strCompassDirection As String = ""
        Dim strUpDown As String = ""
        GetBearing(asDblReference, strUpDown, strCompassDirection)
        asDblReference = RadiansToDegrees(asDblReference)
        DecimalDegreesToBearingDMS = strUpDown & " " & DecimalDegreesToDMS(asDblReference, UseDegreeSymbol) & " " & strCompassDirection
    End Function

    Public Function DecimalDegreesToBearing(ByVal inValue As Double) As String
        Dim asDblReference As Double = inValue
        Dim strCompassDirection As String = ""
        Dim strUpDown As String = ""
        GetBearing(asDblReference, strUpDown, strCompassDirection)
        Return strUpDown & " " & asDblReference.ToString & " " & strCompassDirection
    End Function

    Public Function DegreesToRadians(ByVal inValue As Double) As Double
        ' 57.29578 is 180/π to seven significant figures, so conversions carry a relative error of
        ' about 1e-8; RadiansToDegrees multiplies by the same factor, so a round trip returns the
        ' input up to floating-point rounding.
        DegreesToRadians = inValue / 57.29578
    End Function

    Public Function RadiansToDegrees(ByVal inValue As Double) As Double
        RadiansToDegrees = inValue * 57.29578
    End Function

    '  Azimuth
    Public Function AzimuthBetweenPoints2D(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        ' Packs the raw coordinates into pt2D values and defers to the pt2D overload.
        Dim pt1 As pt2D
        Dim pt2 As pt2D

        pt1.X = x1
        pt1.Y = y1

        pt2.X = x2
        pt2.Y = y2

        Return AzimuthBetweenPoints2D(pt1, pt2)
    End Function

    ''' <summary>
    ''' Drops Z and defers to the pt2D overload, so elevation never affects the azimuth.
    ''' </summary>
    Public Function AzimuthBetweenPoints2D(ByVal pt1 As pt3D, ByVal pt2 As pt3D) As Double
        Dim pta As pt2D
        Dim ptb As pt2D

        pta.X = pt1.X
        pta.Y = pt1.Y

        ptb.X = pt2.X
        ptb.Y = pt2.Y

        Return AzimuthBetweenPoints2D(pta, ptb)
    End Function

    ''' <summary>
    ''' Returns the direction from pt1 to pt2 in radians clockwise from the +Y axis, from 0 up to
    ''' 2π: east is π/2, south π, west RAD_270. Axis-aligned and coincident cases are settled by
    ''' exact comparisons before the arctangent, which keeps a zero dlta_x out of the division.
    ''' </summary>
    Public Function AzimuthBetweenPoints2D(ByVal pt1 As pt2D, ByVal pt2 As pt2D) As Double
        ' longitude is the x axis, latitude is the y axis
        Dim dlta_y As Double
        Dim dlta_x As Double

        dlta_y = pt2.Y - pt1.Y
        dlta_x = pt2.X - pt1.X

        ' Coincident points return 0, the same value as due north, so the result alone cannot tell
        ' the two apart.
        If dlta_x = 0.0 And dlta_y = 0.0 Then
            AzimuthBetweenPoints2D = 0.0
            Exit Function
        End If

        If dlta_y = 0.0 Then
            If dlta_x > 0.0 Then
                AzimuthBetweenPoints2D = Math.PI / 2.0
            Else
                AzimuthBetweenPoints2D = RAD_270
            End If
            Exit Function
        End If
        If dlta_x = 0.0 Then
            If dlta_y > 0.0 Then
                AzimuthBetweenPoints2D = 0
            Else
                AzimuthBetweenPoints2D = Math.PI
            End If
            Exit Function
        End If

        ' The arctangent of |dy/dx| is the acute angle from the X axis, and each quadrant branch
        ' turns it into a clockwise bearing from north. For dx = 1 and dy = √3 it is 60°, and the
        ' NE fall-through gives 90 - 60 = 30°. For dx = -1, dy = 1 the NW branch gives 270 + 45 =
        ' 315°.
        AzimuthBetweenPoints2D = Math.Atan(Math.Abs(dlta_y / dlta_x))
        If (dlta_y > 0.0) And (dlta_x < 0.0) Then
            AzimuthBetweenPoints2D = RAD_270 + AzimuthBetweenPoints2D
            Exit Function
        End If
        If (dlta_y < 0.0) And (dlta_x < 0.0) Then
            ' SW: dx = -1, dy = -1 gives 270 - 45 = 225°.
            AzimuthBetweenPoints2D = RAD_270 - AzimuthBetweenPoints2D
            Exit Function
        End If
        If (dlta_y < 0.0) And (dlta_x > 0.0) Then
            ' SE: dx = 1, dy = -1 gives 90 + 45 = 135°.
            AzimuthBetweenPoints2D = Math.PI / 2.0 + AzimuthBetweenPoints2D
            Exit Function
        End If
        AzimuthBetweenPoints2D = Math.PI / 2.0 - AzimuthBetweenPoints2D
    End Function


    ' Given two segments, see if they overlap, touch, or are collinear.
    Public Function SegmentsIntersect(ByVal Segment1_X1 As Double, ByVal Segment1_Y1 As Double, ByVal Segment1_X2 As Double, ByVal Segment1_Y2 As Double, ByVal Segment2_X1 As Double, ByVal Segment2_Y1 As Double, ByVal Segment2_X2 As Double, ByVal Segment2_Y2 As Double, ByRef Intersection_X As Double, ByRef Intersection_Y As Double) As Boolean

        ' Each segment is written as its start plus a parameter times its direction; solving for a
        ' common point gives one parameter per segment, and the segments meet only when both lie
        ' in [0, 1]. For (0,0)-(2,2) against (0,2)-(2,0) the direction cross product is 8, both
        ' parameters are 0.5 and the crossing is (1,1). Outputs are set to (0,0) on every miss, so
        ' read the Boolean, since (0,0) can also be a real crossing.
        Dim fltMid_X1 As Double        ' Start Point of Segment 1
        Dim fltMid_Y1 As Double
        Dim fltMid_X2 As Double        ' Start Point of Segment 2
        Dim fltMid_Y2 As Double
        Dim fltSeg_Dx_1 As Double      ' Directions
        Dim fltSeg_Dy_1 As Double
        Dim fltSeg_Dx_2 As Double      ' Directions
        Dim fltSeg_Dy_2 As Double
        Dim fltCross As Double      'Cross products

        Dim fltT1 As Double         'Parameters
        Dim fltT2 As Double

        ' Get the segments' parameters.
        fltMid_X1 = Segment1_X1
        fltMid_Y1 = Segment1_Y1
        fltMid_X2 = Segment2_X1
        fltMid_Y2 = Segment2_Y1
        fltSeg_Dx_1 = Segment1_X2 - Segment1_X1
        fltSeg_Dy_1 = Segment1_Y2 - Segment1_Y1
        fltSeg_Dx_2 = Segment2_X2 - Segment2_X1
        fltSeg_Dy_2 = Segment2_Y2 - Segment2_Y1

        ' Zero only when the directions are parallel or a segment has zero length; the comparison
        ' is exact, with no tolerance.
        fltCross = fltSeg_Dx_2 * fltSeg_Dy_1 - fltSeg_Dy_2 * fltSeg_Dx_1

        ' See if the lines are parallel or collinear.
        If (fltCross = 0.0) Then
            ' The lines are parallel or collinear.
            SegmentsIntersect = False
            ' Parallel and collinear segments, overlapping or not, both end here, so a collinear
            ' overlap reports no intersection.
            Intersection_X = 0.0
            Intersection_Y = 0.0
        Else
            ' Solve for fltT1 and fltT2
            fltT1 = (fltSeg_Dx_1 * (fltMid_Y2 - fltMid_Y1) + fltSeg_Dy_1 * (fltMid_X1 - fltMid_X2)) / (fltSeg_Dx_2 * fltSeg_Dy_1 - fltSeg_Dy_2 * fltSeg_Dx_1)
            ' fltT1 is the parameter along segment 2 and fltT2 the parameter along segment 1; the
            ' second divisor is the first one negated, as the swapped roles require.
            fltT2 = (fltSeg_Dx_2 * (fltMid_Y1 - fltMid_Y2) + fltSeg_Dy_2 * (fltMid_X2 - fltMid_X1)) / (fltSeg_Dx_1 * fltSeg_Dy_2 - fltSeg_Dy_1 * fltSeg_Dx_2)

            ' If the parameters are between 0 and 1, the segments intersect
            ' If fltT = 0 or 1, the intersection point is an endpoint
            ' (or both) of the segments.  If 0 < t < 1.0, the intersection
            ' point is in the "middle" of the segments.
            ' If t < 0 or t > 1, the point isn't part of either segment.

            If fltT1 >= 0.0 And fltT1 <= 1.0 And fltT2 >= 0.0 And fltT2 <= 1.0 Then
                ' The range is inclusive, so segments that only touch at an endpoint count as
                ' intersecting.
                SegmentsIntersect = True
                ' Because fltT2 belongs to segment 1, the point is built from segment 1's start
                ' and direction.
                Intersection_X = fltMid_X1 + fltT2 * fltSeg_Dx_1
                Intersection_Y = fltMid_Y1 + fltT2 * fltSeg_Dy_1
            Else
                SegmentsIntersect = False  ' The segments don't intersect.
                Intersection_X = 0.0
                Intersection_Y = 0.0
            End If
        End If

    End Function

    '  Cateti
    Public Function LengthHypotenuse(ByVal Side1 As Double, ByVal Side2 As Double) As Double
        ' Pythagoras: sides 3 and 4 give 5.
        LengthHypotenuse = Math.Sqrt(Side1 ^ 2 + Side2 ^ 2)
    End Function

    '  Distances
    Public Function ConvertPt3dToPt2d(ByVal inPt As pt3D) As pt2D
        Dim tmpPt As pt2D

        tmpPt.X = inPt.X
        tmpPt.Y = inPt.Y

        Return tmpPt
    End Function

    ''' <summary>
    ''' Z defaults to 0 when not given, so points converted without a zValue sit at zero elevation.
    ''' </summary>
    Public Function ConvertPt2dToPt3d(ByVal inPt As pt2D, Optional ByVal zValue As Double = 0) As pt3D
        Dim tmpPt As pt3D

        tmpPt.X = inPt.X
        tmpPt.Y = inPt.Y
        tmpPt.Z = zValue

        Return tmpPt
    End Function

    ''' <summary>
    ''' Measures in the XY plane only; every overload, including those taking pt3D, ignores Z, so
    ''' points at different elevations over the same position are 0 apart.
    ''' </summary>
    Public Function DistanceBetweenPoints2D(ByVal Pt1 As pt2D, ByVal Pt2 As pt2D) As Double
        DistanceBetweenPoints2D = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2)
    End Function

    Public Function DistanceBetweenPoints2D(ByVal Pt1 As pt3D, ByVal Pt2 As pt3D) As Double
        DistanceBetweenPoints2D = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2)
    End Function

    Public Function DistanceBetweenPoints2D(ByVal Pt1 As pt2D, ByVal Pt2 As pt3D) As Double
        DistanceBetweenPoints2D = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2)
    End Function

    Public Function DistanceBetweenPoints2D(ByVal Pt1 As pt3D, ByVal Pt2 As pt2D) As Double
        DistanceBetweenPoints2D = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2)
    End Function

    Public Function DistanceBetweenPoints3D(ByVal Pt1 As pt3D, ByVal Pt2 As pt3D) As Double
        ' Full spatial distance: (0,0,0) to (1,2,2) is √9 = 3.
        DistanceBetweenPoints3D = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2 + (Pt2.Z - Pt1.Z) ^ 2)
    End Function

    Public Function Point2dZero() As pt2D
        Dim tmpPoint2d As pt2D
        tmpPoint2d.X = 0
        tmpPoint2d.Y = 0
        Return tmpPoint2d
    End Function

    Public Function Point3dZero() As pt3D
        Dim tmpPoint3d As pt3D
        tmpPoint3d.X = 0
        tmpPoint3d.Y = 0
        tmpPoint3d.Z = 0
        Return tmpPoint3d
    End Function

    ' Distance from point to line group
    Public Function DistancePointToLineString2D(ByVal TestPt As pt2D, ByVal LinePts() As pt2D, ByRef intPoint As pt2D, ByRef WhatSide As LineSide) As Double
        ' Finds which of the consecutive segments LinePts(i)-LinePts(i+1) lies nearest TestPt. It
        ' returns that distance and hands back the nearest point and side through the ByRef
        ' outputs. The first segment is read at fixed indexes 0 and 1, so at least two points are
        ' needed; with exactly two the loop does not run.
        Dim i As Integer
        Dim last_i As Integer
        Dim distMin As Double
        Dim dist As Double
        Dim TempintPoint As pt2D

        last_i = UBound(LinePts) - 1

        distMin = DistancePointToLine2D(TestPt, LinePts(0), LinePts(0 + 1), intPoint)
        WhatSide = WhatSideIsPointOn(LinePts(0), LinePts(0 + 1), TestPt)

        For i = 0 + 1 To last_i
            ' Math.Min leaves dist below distMin only when this segment is strictly nearer, so on
            ' a tie the earlier segment is kept.
            dist = Math.Min(distMin, DistancePointToLine2D(TestPt, LinePts(i), LinePts(i + 1), TempintPoint))
            If dist < distMin Then
                distMin = dist
                intPoint = TempintPoint
                WhatSide = WhatSideIsPointOn(LinePts(i), LinePts(i + 1), TestPt)
            End If
        Next i

        DistancePointToLineString2D = distMin
    End Function

    ''' <summary>
    ''' Flattens every vertex and the test point to XY and runs the same nearest-segment search as
    ''' the pt2D overload, so the distance is horizontal. intPoint gets Z = 0 from ConvertPt2dToPt3d
    ''' rather than an elevation taken from the line.
    ''' </summary>
    Public Function DistancePointToLineString2D(ByVal TestPt As pt3D, ByVal LinePts() As pt3D, ByRef intPoint As pt3D, ByRef WhatSide As LineSide) As Double
        Dim i As Integer
        Dim first_i As Integer
        Dim last_i As Integer
        Dim distMin As Double
        Dim dist As Double
        Dim TempintPoint As pt2D

        first_i = LBound(LinePts)
        last_i = UBound(LinePts)

        ' VB.NET arrays start at index 0, so sizing by the upper bound gives the copy the same
        ' indexes as LinePts.
        Dim LinePts2D(last_i) As pt2D

        For i = first_i To last_i
            LinePts2D(i) = ConvertPt3dToPt2d(LinePts(i))
        Next i

        ' From here last_i is the start index of the final segment, which runs to last_i + 1.
        last_i = last_i - 1

        Dim P2D As pt2D = ConvertPt3dToPt2d(TestPt)

        distMin = DistancePointToLine2D(P2D, LinePts2D(first_i), LinePts2D(first_i + 1), TempintPoint)
        intPoint = ConvertPt2dToPt3d(TempintPoint)
        WhatSide = WhatSideIsPointOn(LinePts2D(first_i), LinePts2D(first_i + 1), P2D)

        For i = first_i + 1 To last_i
            dist = Math.Min(distMin, DistancePointToLine2D(P2D, LinePts2D(i), LinePts2D(i + 1), TempintPoint))
            If dist < distMin Then
                distMin = dist
                intPoint = ConvertPt2dToPt3d(TempintPoint)
                WhatSide = WhatSideIsPointOn(LinePts2D(i), LinePts2D(i + 1), P2D)
            End If
        Next i

        DistancePointToLineString2D = distMin
    End Function


    ' Distance from point to line
    Public Overloads Function DistancePointToLine2D(ByVal TestPt As pt2D, ByVal LinePt1 As pt2D, ByVal LinePt2 As pt2D, ByRef IntPt As pt2D) As Double
        ' Projects TestPt onto the line through LinePt1 and LinePt2 as the fraction HortPos of the
        ' way from LinePt1. Inside [ZERO, 1] the foot of the perpendicular is the nearest point;
        ' otherwise the nearer endpoint is. With LinePt1 (0,0), LinePt2 (10,0) and TestPt (4,3)
        ' the fraction is 40 / 100 = 0.4, the foot is (4,0) and the distance 3.
        Dim LineLength As Double
        Dim HortPos As Double

        LineLength = DistanceBetweenPoints2D(LinePt1, LinePt2)
        ' A segment shorter than ZERO returns -1 as a flag and leaves IntPt untouched, so a
        ' negative result means IntPt holds nothing new.
        If LineLength < clsMath.ZERO Then
            DistancePointToLine2D = -1
            Exit Function
        End If

        HortPos = ((TestPt.X - LinePt1.X) * (LinePt2.X - LinePt1.X)) + ((TestPt.Y - LinePt1.Y) * (LinePt2.Y - LinePt1.Y))
        ' Dividing the dot product by the squared length yields the fraction directly, with no
        ' square root.
        HortPos = HortPos / (LineLength * LineLength)

        ' TestPt (-2,3) on the same line gives a fraction of -0.2; the endpoint distances are √13
        ' ≈ 3.606 and √153 ≈ 12.37, so 3.606 is returned with IntPt = LinePt1. Fractions between 0
        ' and ZERO also come here, where the foot lies within ZERO times the length of LinePt1.
        If HortPos < clsMath.ZERO Or HortPos > 1 Then
            ' IntPt's X and Y briefly hold the two endpoint distances before the nearer endpoint
            ' overwrites the whole of IntPt.
            IntPt.X = DistanceBetweenPoints2D(TestPt, LinePt1)
            IntPt.Y = DistanceBetweenPoints2D(TestPt, LinePt2)
            ' Equal distances fall to the Else branch and pick LinePt1.
            If IntPt.X > IntPt.Y Then
                DistancePointToLine2D = IntPt.Y
                IntPt = LinePt2
            Else
                DistancePointToLine2D = IntPt.X
                IntPt = LinePt1
            End If
        Else
            IntPt.X = LinePt1.X + HortPos * (LinePt2.X - LinePt1.X)
            IntPt.Y = LinePt1.Y + HortPos * (LinePt2.Y - LinePt1.Y)
            DistancePointToLine2D = DistanceBetweenPoints2D(TestPt, IntPt)
        End If

    End Function


    ''' <summary>
    ''' Same projection on X and Y only, so the distance is horizontal. In the projection branch
    ''' only X and Y of IntPt are written, so its Z keeps whatever the caller passed; the endpoint
    ''' branch copies the whole endpoint, Z included.
    ''' </summary>
    Public Overloads Function DistancePointToLine2D(ByVal TestPt As pt3D, ByVal LinePt1 As pt3D, ByVal LinePt2 As pt3D, ByRef IntPt As pt3D) As Double
        Dim LineLength As Double
        Dim HortPos As Double

        LineLength = DistanceBetweenPoints2D(LinePt1, LinePt2)
        If LineLength < ZERO Then
            DistancePointToLine2D = -1
            Exit Function
        End If

        HortPos = ((TestPt.X - LinePt1.X) * (LinePt2.X - LinePt1.X)) + ((TestPt.Y - LinePt1.Y) * (LinePt2.Y - LinePt1.Y))
        HortPos = HortPos / (LineLength * LineLength)

        If HortPos < ZERO Or HortPos > 1 Then
            IntPt.X = DistanceBetweenPoints2D(TestPt, LinePt1)
            IntPt.Y = DistanceBetweenPoints2D(TestPt, LinePt2)
            If IntPt.X > IntPt.Y Then
                DistancePointToLine2D = IntPt.Y
                IntPt = LinePt2
            Else
                DistancePointToLine2D = IntPt.X
                IntPt = LinePt1
            End If
        Else
            IntPt.X = LinePt1.X + HortPos * (LinePt2.X - LinePt1.X)
            IntPt.Y = LinePt1.Y + HortPos * (LinePt2.Y - LinePt1.Y)
            DistancePointToLine2D = DistanceBetweenPoints2D(TestPt, IntPt)
        End If

    End Function

    ''' <summary>
    ''' Distance from TestPt to the unbounded line through LineStart and LineEnd, by Pythagoras: the
    ''' squared offset along the line is taken off the squared distance to LineStart. With LineStart
    ''' at the origin, LineEnd (2,0,0) and TestPt (1,2,2): A = 2, B = 1, and √(9 - 1) ≈ 2.83.
    ''' Coincident LineStart and LineEnd make A and the root both 0, and 0/0 gives NaN.
    ''' </summary>
    Public Function DistancePointToLine3D(ByVal TestPt As pt3D, ByVal LineStart As pt3D, ByVal LineEnd As pt3D) As Double
        Dim RX As Double
        Dim RY As Double
        Dim RZ As Double
        Dim A As Double
        Dim B As Double
        Dim LineMagnitude As Double

        RX = LineEnd.X - LineStart.X
        RY = LineEnd.Y - LineStart.Y
        RZ = LineEnd.Z - LineStart.Z

        LineMagnitude = (RX * RX) + (RY * RY) + (RZ * RZ)

        ' B is the length of the point's offset from LineStart along the line, so the distance is
        ' the other side of the right triangle whose hypotenuse is that offset.
        A = (RX * (TestPt.X - LineStart.X)) + (RY * (TestPt.Y - LineStart.Y)) + (RZ * (TestPt.Z - LineStart.Z))

        B = A / Math.Sqrt(LineMagnitude)

        DistancePointToLine3D = Math.Sqrt((DistanceBetweenPoints3D(TestPt, LineStart) ^ 2) - (B * B))
    End Function

    ''' <summary>
    ''' Projects the vector from (X1,Y1,z1) to (X2,Y2,z2) onto the normal (nx2,ny2,nz2) and divides
    ''' by the normal's length. That gives the distance of either point from the plane through the
    ''' other with that normal. With (0,0,0), (0,0,5) and normal (0,0,2): DD = 10, m = 2, result 5.
    ''' A zero normal gives 0/0, NaN.
    ''' </summary>
    Public Function DistancePointToPlane(ByVal X1 As Double, ByVal Y1 As Double, ByVal z1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal z2 As Double, ByVal nx2 As Double, ByVal ny2 As Double, ByVal nz2 As Double) As Double
        Dim DD As Double
        Dim x3 As Double
        Dim y3 As Double
        Dim z3 As Double

        x3 = X2 - X1
        y3 = Y2 - Y1
        z3 = z2 - z1

        DD = x3 * nx2 + y3 * ny2 + z3 * nz2

        Dim m As Double
        m = Math.Sqrt(nx2 * nx2 + ny2 * ny2 + nz2 * nz2)

        DistancePointToPlane = Math.Abs(DD / m)
    End Function

    Public Function DistanceLineToLine(ByVal Line1_Start As pt3D, ByVal Line1_End As pt3D, ByVal Line2_Start As pt3D, ByVal Line2_End As pt3D) As Double
        Dim DotProd As Double
        Dim LenLine1 As Double
        Dim LenLine2 As Double
        Dim xa As Double
        Dim ya As Double
        Dim za As Double
        ' The directions of the two lines, from each start to its end.
        Dim Dir1 As pt3D = VectorSubtract3D(Line1_Start, Line1_End)
        Dim Dir2 As pt3D = VectorSubtract3D(Line2_Start, Line2_End)

        LenLine1 = Math.Sqrt((Dir1.X * Dir1.X) + (Dir1.Y * Dir1.Y) + (Dir1.Z * Dir1.Z))
        LenLine2 = Math.Sqrt((Dir2.X * Dir2.X) + (Dir2.Y * Dir2.Y) + (Dir2.Z * Dir2.Z))

        DotProd = ((Dir1.X * Dir2.X) + (Dir1.Y * Dir2.Y) + (Dir1.Z * Dir2.Z))

        ' |d1·d2| equals |d1||d2| only when the directions are parallel or opposite; the test is
        ' exact, with no tolerance.
        If (Math.Abs(DotProd) = (LenLine1 * LenLine2)) Then 'The Lines are parallel
            DistanceLineToLine = DistancePointToLine3D(Line2_End, Line1_Start, Line1_End)
        Else 'The Lines aren't parallel
            '    to find the distance we need to find the line
            '    that is perpendicular to both

            Call VectorCrossProduct(xa, ya, za, Dir1.X, Dir1.Y, Dir1.Z, Dir2.X, Dir2.Y, Dir2.Z)

            ' The distance from line 2 to the plane through line 1 that is parallel to both.
            DistanceLineToLine = DistancePointToPlane(Line1_Start.X, Line1_Start.Y, Line1_Start.Z, Line2_Start.X, Line2_Start.Y, Line2_Start.Z, xa, ya, za)

        End If

    End Function

    ' ----------------------------------------------------------------------------
    ' ' Routine     : PointOnLineAtDistance2D
    ' ' Purpose     : Computes the coordnates of a point on an existin line at a given offset
    ' '                 from another point
    ' ' Arguments   : ByVal pt1 As pt2D        First input point
    '                ByVal pt2 As pt2D        Second input point
    '                ByVal dDist As Double        Offset distance
    ' ' Returns     : A pt2D structure
    ' '
    Public Function PointOnLineAtDistance2D(ByVal pt1 As pt2D, ByVal pt2 As pt2D, ByVal dDist As Double) As pt2D
        Dim tmpPoint As pt2D

        Return tmpPoint
    End Function

    '  Vectorial calculus
    Public Function VectorAdd2D(ByVal Vector1 As pt2D, ByVal Vector2 As pt2D) As pt2D
        ' Assigning to fields of the function name builds the result in VB's implicit return
        ' variable, which starts as a zero pt2D.
        VectorAdd2D.X = Vector1.X + Vector2.X
        VectorAdd2D.Y = Vector1.Y + Vector2.Y
    End Function

    Public Function VectorAdd3D(ByVal Vector1 As pt3D, ByVal Vector2 As pt3D) As pt3D
        VectorAdd3D.X = Vector1.X + Vector2.X
        VectorAdd3D.Y = Vector1.Y + Vector2.Y
        VectorAdd3D.Z = Vector1.Z + Vector2.Z

    End Function

    Public Function VectorSubtract2D(ByVal Vector1 As pt2D, ByVal Vector2 As pt2D) As pt2D
        ' Returns Vector2 minus Vector1, the vector from the first argument to the second;
        ' DistanceLineToLine and AreaPolygon3D rely on this order for start-to-end directions.
        VectorSubtract2D.X = Vector2.X - Vector1.X
        VectorSubtract2D.Y = Vector2.Y - Vector1.Y
    End Function

    Public Function VectorSubtract3D(ByVal Vector1 As pt3D, ByVal Vector2 As pt3D) As pt3D
        VectorSubtract3D.X = Vector2.X - Vector1.X
        VectorSubtract3D.Y = Vector2.Y - Vector1.Y
        VectorSubtract3D.Z = Vector2.Z - Vector1.Z
    End Function

    ''' <summary>
    ''' Writes the cross product of (x1,y1,z1) and (x2,y2,z2) into the ByRef X, Y, Z: (1,0,0) ×
    ''' (0,1,0) gives (0,0,1).
    ''' </summary>
    Public Sub VectorCrossProduct(ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        X = (y1 * z2) - (z1 * y2)
        Y = (z1 * x2) - (x1 * z2)
        Z = (x1 * y2) - (y1 * x2)
    End Sub

    Public Function VectorCrossProduct2D(ByVal Vector1 As pt2D, ByVal Vector2 As pt2D) As pt2D
        ' Returns (dy, -dx) of the direction from Vector1 to Vector2, that direction turned a
        ' quarter turn clockwise: (0,0) to (1,0) gives (0,-1).
        VectorCrossProduct2D.X = Vector2.Y - Vector1.Y
        VectorCrossProduct2D.Y = (Vector2.X - Vector1.X) * -1
    End Function

    Public Function VectorCrossProduct3D(ByVal Vector1 As pt3D, ByVal Vector2 As pt3D) As pt3D
        ' Same component formula as VectorCrossProduct, returned as a pt3D perpendicular to both
        ' inputs.
        VectorCrossProduct3D.X = (Vector1.Y * Vector2.Z) - (Vector1.Z * Vector2.Y)
        VectorCrossProduct3D.Y = (Vector1.Z * Vector2.X) - (Vector1.X * Vector2.Z)
        VectorCrossProduct3D.Z = (Vector1.X * Vector2.Y) - (Vector1.Y * Vector2.X)
    End Function

    ''' <summary>
    ''' L is ByVal, so it is reused as the scale factor without touching the caller's value. For
    ''' (3,0,4) and L = 10 the factor is 10 / 5 = 2 and the vector becomes (6,0,8). A zero vector
    ''' makes the factor infinite or NaN, leaving NaN components.
    ''' </summary>
    Public Sub VectorSetLength(ByVal L As Double, ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        L = L / Math.Sqrt((X * X) + (Y * Y) + (Z * Z))
        X = X * L
        Y = Y * L
        Z = Z * L
    End Sub

    '  Vectorial calculus
    Public Function SlopeOfLine3D(ByVal LinePt1 As pt3D, ByVal LinePt2 As pt3D) As Double
        ' Rise over horizontal run: (0,0,0) to (3,4,1) gives 1 / 5 = 0.2. Points sharing X and Y
        ' give a zero run, and Double division then returns an infinity or NaN rather than
        ' raising.
        SlopeOfLine3D = ((LinePt2.Z - LinePt1.Z) / DistanceBetweenPoints2D(LinePt1, LinePt2))
    End Function

    '  Vectorial calculus
    Public Function SlopeOfLine2D(ByVal LinePt1 As pt2D, ByVal LinePt2 As pt2D) As Double
        ' dy over dx; a vertical line has dx = 0, which yields an infinity, or NaN for coincident
        ' points, instead of an exception. The overloads below take X and Y from pt3D arguments
        ' and ignore Z.
        SlopeOfLine2D = ((LinePt2.Y - LinePt1.Y) / (LinePt2.X - LinePt1.X))
    End Function

    Public Function SlopeOfLine2D(ByVal LinePt1 As pt3D, ByVal LinePt2 As pt3D) As Double
        SlopeOfLine2D = ((LinePt2.Y - LinePt1.Y) / (LinePt2.X - LinePt1.X))
    End Function

    Public Function SlopeOfLine2D(ByVal LinePt1 As pt2D, ByVal LinePt2 As pt3D) As Double
        SlopeOfLine2D = ((LinePt2.Y - LinePt1.Y) / (LinePt2.X - LinePt1.X))
    End Function

    Public Function SlopeOfLine2D(ByVal LinePt1 As pt3D, ByVal LinePt2 As pt2D) As Double
        SlopeOfLine2D = ((LinePt2.Y - LinePt1.Y) / (LinePt2.X - LinePt1.X))
    End Function

    Public Function AreaTriangle(ByVal Base As Double, ByVal Height As Double) As Double
        AreaTriangle = (Base * 0.5) * Height
    End Function

    Public Function AreaRectangle(ByVal Base As Double, ByVal Height As Double) As Double
        AreaRectangle = Base * Height
    End Function

    Public Function AreaTrapezoid(ByVal Base1 As Double, ByVal Base2 As Double, ByVal Height As Double) As Double
        ' Mean of the parallel sides times the height: bases 4 and 6 with height 2 give 10.
        AreaTrapezoid = (0.5 * (Base1 + Base2)) * Height
    End Function

    ' Note that for a "strange" polygon, this doesn't work.
    Public Function AreaPolygon3D(ByVal points() As pt3D) As Double
        ' Takes the plane normal from the first three points and projects the polygon onto the
        ' coordinate plane across the chosen axis. It sums the projected area with the trapezoid
        ' rule and rescales by NormLength over the normal's component on that axis, since
        ' projection shrinks area by exactly that ratio. The loop does not wrap, so the ring must
        ' repeat its first point. The result is signed by winding, and three collinear leading
        ' points give a zero normal.
        Dim i As Integer            'Counter
        Dim TotalArea As Double     'Total Area
        Dim NormVector As pt3D     'Normal
        Dim NormLength As Double    'Normal Length
        Dim ProjectionA As Double   'ABS Normal value
        Dim ProjectionB As Double   'ABS Normal value
        Dim ProjectionC As Double   'ABS Normal value
        Dim Coord As Integer        'Coord
        Dim Min As Integer
        Dim Max As Integer

        ' The normal is the cross product of the first two edges, so it holds wherever the
        ' polygon's plane lies.
        NormVector = VectorCrossProduct3D(VectorSubtract3D(points(0), points(0 + 1)), VectorSubtract3D(points(0 + 1), points(0 + 2)))
        ProjectionA = Math.Abs(NormVector.X)
        ProjectionB = Math.Abs(NormVector.Y)
        ProjectionC = Math.Abs(NormVector.Z)

        Select Case True
            Case ProjectionA > ProjectionB : Coord = 1
            Case ProjectionB > ProjectionC : Coord = 2
            Case Else : Coord = 3
        End Select

        NormLength = Math.Sqrt(ProjectionA ^ 2 + ProjectionB ^ 2 + ProjectionC ^ 2)
        TotalArea = 0.0

        ' Add the individual triangle areas to the total.
        Min = LBound(points)
        Max = UBound(points) - 1

        For i = Min To Max
            Select Case Coord
                Case 1  'X axis
                    TotalArea = TotalArea + ((((points(i + 1).Y - points(i).Y) * (points(i + 1).Z + points(i).Z)) / 2.0))
                Case 2  'Y axis
                    TotalArea = TotalArea + ((((points(i + 1).X - points(i).X) * (points(i + 1).Z + points(i).Z)) / 2.0))
                Case Else  'Z axis
                    TotalArea = TotalArea + ((((points(i + 1).X - points(i).X) * (points(i + 1).Y + points(i).Y)) / 2.0))
            End Select
        Next i

        'Compute the area
        Select Case Coord
            Case 1  'X axis
                TotalArea = TotalArea * (NormLength / ProjectionA)
            Case 2  'Y axis
                TotalArea = TotalArea * (NormLength / ProjectionB)
            Case Else  'Z axis
                TotalArea = TotalArea * (NormLength / ProjectionC)
        End Select

        AreaPolygon3D = TotalArea

    End Function

    ' Note that for a "strange" polygon, this doesn't work.
    Public Function AreaPolygon2D(ByVal points() As pt3D) As Double
        ' Trapezoid sum over consecutive pairs using X and Y only; the ring must repeat its first
        ' point because the loop does not wrap. The sign follows winding: the counterclockwise
        ' unit square (0,0),(1,0),(1,1),(0,1),(0,0) sums to -1, and the same square clockwise
        ' gives +1.
        Dim i As Integer            'Counter
        Dim TotalArea As Double     'Total Area
        Dim Min As Integer
        Dim Max As Integer

        TotalArea = 0.0

        ' Add the individual triangle areas to the total.
        Min = LBound(points)
        Max = UBound(points) - 1

        For i = Min To Max
            TotalArea = TotalArea + ((((points(i + 1).X - points(i).X) * (points(i + 1).Y + points(i).Y)) / 2.0))
        Next i

        AreaPolygon2D = TotalArea

    End Function

    ' Note that for a "strange" polygon, this doesn't work.
    Public Function AreaPolygon2D(ByVal points() As pt2D) As Double
        ' Same signed trapezoid sum for planar points; take Math.Abs of the result when only the
        ' size matters.
        Dim i As Integer            'Counter
        Dim TotalArea As Double     'Total Area
        Dim Min As Integer
        Dim Max As Integer

        TotalArea = 0.0

        ' Add the individual triangle areas to the total.
        Min = LBound(points)
        Max = UBound(points) - 1

        For i = Min To Max
            TotalArea = TotalArea + ((((points(i + 1).X - points(i).X) * (points(i + 1).Y + points(i).Y)) / 2.0))
        Next i

        AreaPolygon2D = TotalArea

    End Function


    ' closes a point array by duplicating the first point at the end of the array.
    ' Optionally, the boolean return value can tell if the point array was checked
    ' a pre-existing condition or not.
    Public Function IsPointArrayClosed(ByRef points() As pt2D, Optional ByVal CloseIt As Boolean = False) As Boolean
        ' points is ByRef, so when CloseIt is set and the ring is open, ReDim Preserve replaces
        ' the caller's array with a copy one element longer whose last point repeats the first.
        ' The result reports the state found on entry: False with CloseIt set still leaves the
        ' array closed, so a four-corner square comes back with five points.
        Dim min As Integer
        Dim max As Integer

        min = LBound(points)
        max = UBound(points)

        ' First and last points are compared per axis within ZERO, the same rule as
        ' PointsAreEqual.
        IsPointArrayClosed = ((FloatEqual(points(min).X, points(max).X, clsMath.ZERO)) And (FloatEqual(points(min).Y, points(max).Y, clsMath.ZERO)))

        If CloseIt And Not IsPointArrayClosed Then
            ReDim Preserve points(max + 1)
            With points(max + 1)
                .X = points(min).X
                .Y = points(min).Y
            End With
        End If
    End Function

    ''' <summary>
    ''' Sums consecutive edges, then adds the closing edge only when the last point does not already
    ''' repeat the first, so a unit square gives 4 whether passed with four points or five. With
    ''' CloseIt False the check leaves points unchanged.
    ''' </summary>
    Public Function PerimeterPolygon(ByVal points() As pt2D) As Double
        Dim i As Integer
        Dim min As Integer
        Dim max As Integer

        min = LBound(points)
        max = UBound(points) - 1

        PerimeterPolygon = 0.0
        For i = min To max
            PerimeterPolygon = PerimeterPolygon + DistanceBetweenPoints2D(points(i), points(i + 1))
        Next i
        ' Close the polygon
        If Not IsPointArrayClosed(points, False) Then
            ' max + 1 is the last index, since max was set one below the upper bound.
            PerimeterPolygon = PerimeterPolygon + DistanceBetweenPoints2D(points(max + 1), points(min))
        End If
    End Function

    ''' <summary>
    ''' Plain sum of side lengths; an empty array has upper bound -1, so the loop does not run and
    ''' the result is 0.
    ''' </summary>
    Public Function PerimeterPolygon(ByVal Sides() As Double) As Double
        Dim i As Long
        Dim min As Long
        Dim max As Long

        min = LBound(Sides)
        max = UBound(Sides)

        PerimeterPolygon = 0.0
        For i = min To max
            PerimeterPolygon = PerimeterPolygon + Sides(i)
        Next i

    End Function

    '  Solids
    Public Function VolumeSolid(ByVal Length As Double, ByVal Width As Double, ByVal Height As Double) As Double
        VolumeSolid = Length * Width * Height
    End Function


    '  Circle
    Public Function AreaCircle(ByVal Radius As Double) As Double
        ' π r²: radius 2 gives about 12.566.
        AreaCircle = PIx1 * Math.Pow(Radius, 2)
    End Function

    Public Function CircumferenceCircle(ByVal Radius As Double) As Double
        CircumferenceCircle = 6.28318530717958 * Radius
    End Function


    '  Sfera
    Public Function AreaSphere(ByVal Radius As Double) As Double
        ' 4π r², four times the area of a great circle.
        AreaSphere = 4 * PIx1 * Math.Pow(Radius, 2)
    End Function

    Public Function VolumeSphere(ByVal Radius As Double) As Double
        ' (4/3)π r³ with the rounded FourThirds: radius 3 gives about 113.097.
        VolumeSphere = FourThirds * PIx1 * Math.Pow(Radius, 3)
    End Function

    ' VolumeRightCircleCone = 1/3 (pi R^2 h)
    Public Function VolumeRightCircleCone(ByVal Radius As Double, ByVal Height As Double) As Double
        ' OneThird × π r² × h; radius 3 and height 4 give about 37.699.
        VolumeRightCircleCone = OneThird * PIx1 * Math.Pow(Radius, 2) * Height
    End Function

    Public Function VolumeCone(ByVal Base As Double, ByVal Height As Double) As Double
        ' Base is the base area, not a length, so the same rule covers any cone or pyramid.
        VolumeCone = OneThird * Base * Height
    End Function

    Public Function volumeCylinder(ByVal Base As Double, ByVal Height As Double) As Double
        ' Base is again an area: base area 5 and height 2 give 10.
        volumeCylinder = Base * Height
    End Function

    '  Trigonometrix functions
    Public Function Cot(ByVal radians As Double) As Double
        ' Math.Tan(0) is 0 and Double division by 0 gives infinity, so Cot(0) returns positive
        ' infinity rather than raising.
        Cot = 1 / Math.Tan(radians)
    End Function

    Public Function Sec(ByVal radians As Double) As Double
        Sec = 1 / Math.Cos(radians)
    End Function

    Public Function Csc(ByVal radians As Double) As Double
        Csc = 1 / Math.Sin(radians)
    End Function


    '  Inverse Trigonometrix functions

    Public Function ACot(ByVal Value As Double) As Double
        ' 1 / 0 is positive infinity for a Double, so ACot(0) returns π/2; negative inputs give
        ' negative angles, within (-π/2, π/2).
        ACot = Math.Atan(1 / Value)
    End Function

    Public Function ASec(ByVal Value As Double) As Double
        If Math.Abs(Value) <> 1 Then
            ' (1/Value) over √(1 - 1/Value²) is the tangent of arcsin(1/Value), so this equals π/2
            ' - arcsin(1/Value): ASec(2) = π/2 - π/6 = π/3. For |Value| < 1 the root's argument is
            ' negative and the result NaN.
            ASec = PId2 - Math.Atan((1 / Value) / Math.Sqrt(1 - (1 / (Value * Value))))
        Else
            ' At ±1 the divisor would be 0, so this branch returns 0 for 1 and π for -1 directly.
            ASec = PId2 * (1 - Math.Sign(Value))
        End If
    End Function

    Public Function ACsc(ByVal Value As Double) As Double
        If Math.Abs(Value) <> 1 Then
            ' Same arcsine form without the subtraction: ACsc(2) = π/6, and ±1 map to ±π/2.
            ACsc = Math.Atan((1 / Value) / Math.Sqrt(1 - (1 / (Value * Value))))
        Else
            ACsc = PId2 * Math.Sign(Value)
        End If
    End Function

    '  Hyperbolic functions
    Public Function ASinH(ByVal Value As Double) As Double
        ' Closed form log(x + √(x² + 1)); ASinH(0) = 0.
        ASinH = Math.Log(Value + Math.Sqrt(Value * Value + 1))
    End Function

    Public Function ACosH(ByVal Value As Double) As Double
        ' Defined for Value ≥ 1; smaller values make the root's argument negative and give NaN.
        ACosH = Math.Log(Value + Math.Sqrt(Value * Value - 1))
    End Function

    Public Function ATanH(ByVal Value As Double) As Double
        ' (1/x + 1)/(1/x - 1) equals (1 + x)/(1 - x), giving the inverse tanh for 0 < |x| < 1:
        ' ATanH(0.5) = ln 3 / 2 ≈ 0.5493.
        ATanH = Math.Log((1 / Value + 1) / (1 / Value - 1)) / 2
    End Function

    Public Function ACotH(ByVal Value As Double) As Double
        ' Valid for |Value| > 1: ACotH(2) = ln 3 / 2 ≈ 0.5493, equal to ATanH(0.5).
        ACotH = Math.Log((Value + 1) / (Value - 1)) / 2
    End Function

    Public Function ASecH(ByVal Value As Double) As Double
        ' Valid for 0 < Value ≤ 1; ASecH(1) = log 1 = 0.
        ASecH = Math.Log((Math.Sqrt(1 - (Value * Value)) + 1) / Value)
    End Function

    Public Function ACscH(ByVal Value As Double) As Double
        ' Multiplying the root by the sign of Value keeps the logarithm's argument positive for
        ' negative inputs, matching log(1/x + √(1/x² + 1)) on both sides of 0.
        ACscH = Math.Log(((Math.Sign(Value) * Math.Sqrt(1 + (Value * Value))) + 1) / Value)
    End Function

    Public Function CotH(ByVal Value As Double) As Double
        Dim I As Double
        I = Math.Exp(Value)
        ' With I = e^x, I + 1/I and I - 1/I are twice cosh and sinh, so the ratio is the
        ' hyperbolic cotangent; at 0 the divisor is 0 and the result is infinite.
        CotH = (I + 1 / I) / (I - 1 / I)
    End Function

    Public Function SecH(ByVal Value As Double) As Double
        Dim I As Double
        I = Math.Exp(Value)
        ' 2 / (e^x + e^-x), the reciprocal of cosh; SecH(0) = 1.
        SecH = 2 / (I + 1 / I)
    End Function

    Public Function CscH(ByVal Value As Double) As Double
        Dim I As Double
        I = Math.Exp(Value)
        ' 2 / (e^x - e^-x), the reciprocal of sinh; infinite at 0.
        CscH = 2 / (I - 1 / I)
    End Function


    '  Triangles
    Public Function GetAngle2D(ByVal pt1 As pt2D, ByVal pt2 As pt2D, ByVal pt3 As pt2D) As Double
        ' Law of cosines for the angle at pt2: fLine2 is the side opposite pt2, and fLine1 and
        ' fLine3 are the sides meeting there. For pt1 (1,0), pt2 (0,0), pt3 (0,1) the sides are 1,
        ' √2 and 1, the cosine is 0 and the angle π/2. If pt2 coincides with pt1 or pt3, the
        ' Double division yields NaN rather than an exception, and Math.Acos of NaN is NaN.
        Try
            Dim fLine1 As Double
            Dim fLine2 As Double
            Dim fLine3 As Double

            fLine1 = Math.Sqrt(((pt2.X - pt3.X) ^ 2) + ((pt2.Y - pt3.Y) ^ 2))
            fLine2 = Math.Sqrt(((pt1.X - pt3.X) ^ 2) + ((pt1.Y - pt3.Y) ^ 2))
            fLine3 = Math.Sqrt(((pt1.X - pt2.X) ^ 2) + ((pt1.Y - pt2.Y) ^ 2))

            Return Math.Acos((fLine2 ^ 2 - fLine1 ^ 2 - fLine3 ^ 2) / (-2 * fLine1 * fLine3))
        Catch ex As Exception
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Same law-of-cosines angle at pt2, with the sides measured in three dimensions.
    ''' </summary>
    Public Function GetAngle3D(ByVal pt1 As pt3D, ByVal pt2 As pt3D, ByVal pt3 As pt3D) As Double
        Try
            Dim fLine1 As Double
            Dim fLine2 As Double
            Dim fLine3 As Double

            fLine1 = Math.Sqrt(((pt2.X - pt3.X) ^ 2) + ((pt2.Y - pt3.Y) ^ 2) + ((pt2.Z - pt3.Z) ^ 2))
            fLine2 = Math.Sqrt(((pt1.X - pt3.X) ^ 2) + ((pt1.Y - pt3.Y) ^ 2) + ((pt1.Z - pt3.Z) ^ 2))
            fLine3 = Math.Sqrt(((pt1.X - pt2.X) ^ 2) + ((pt1.Y - pt2.Y) ^ 2) + ((pt1.Z - pt2.Z) ^ 2))

            Return Math.Acos((fLine2 ^ 2 - fLine1 ^ 2 - fLine3 ^ 2) / (-2 * fLine1 * fLine3))
        Catch ex As Exception
            Return 0.0
        End Try
    End Function

    ' Point containment

    ' Returns the side that the testPt is on compared to the line. It
    ' could be ON line, RIGHT of line, or LEFT of line.
    Public Function WhatSideIsPointOn(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal ptTest As pt2D) As LineSide
        'is pt right or left of the line
        'line must be defined by points running in a clockwise direction 
        'for left or right to be determined properly

        Dim pointDirection As Double

        pointDirection = PointSideTest(linePt1, linePt2, ptTest)

        Select Case True
            Case IsZero(pointDirection, clsMath.ZERO)
                Return clsMath.LineSide.OnLine
            Case pointDirection > 0.0
                Return clsMath.LineSide.Left
            Case Else
                Return clsMath.LineSide.Right
        End Select
    End Function

    ' Return the side that the testPt is on compared to the line. It
    ' could be ON line, RIGHT of line, or LEFT of line.
    Public Function WhatSideIsPointOn(ByVal linePt1 As pt3D, ByVal linePt2 As pt3D, ByVal ptTest As pt3D) As LineSide
        'is pt right or left of the line
        'line must be defined by points running in a clockwise direction 
        'for left or right to be determined properly

        Dim pointDirection As Double

        ' Same classification from X and Y only; Z plays no part.
        pointDirection = PointSideTest(linePt1, linePt2, ptTest)

        Select Case True
            Case IsZero(pointDirection, clsMath.ZERO)
                Return clsMath.LineSide.OnLine
            Case pointDirection > 0.0
                Return clsMath.LineSide.Left
            Case Else
                Return clsMath.LineSide.Right
        End Select
    End Function

    ' Return WHETHER or NOT the ptTest is on the Left side of the line.
    Public Function IsPointLeftOfLine(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal ptTest As pt2D) As Boolean
        'is pt left of the line
        'line must be defined by points running in a clockwise direction for left or right to be determined properly

        Dim pointDirection As Double

        ' Strict sign test with no tolerance, so a point WhatSideIsPointOn would call OnLine can
        ' still be Left here.
        pointDirection = PointSideTest(linePt1, linePt2, ptTest)
        Return pointDirection > 0.0


    End Function

    ' Return WHETHER or NOT the ptTest is on the Right side of the line.
    Public Function IsPointRightOfLine(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal ptTest As pt2D) As Boolean
        'is pt right of the line
        'line must be defined by points running in a clockwise direction for left or right to be determined properly

        Dim pointDirection As Double

        ' Strict negative test, again without the ZERO band.
        pointDirection = PointSideTest(linePt1, linePt2, ptTest)
        Return pointDirection < 0.0

    End Function

    ' Return WHETHER or NOT the ptTest is on the line.
    Public Function IsPointOnLine(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal ptTest As pt2D) As Boolean
        'is pt on the line
        'line must be defined by points running in a clockwise direction for left or right to be determined properly

        Dim pointDirection As Double

        ' Exact comparison with 0.0, far stricter than WhatSideIsPointOn's band; it tests the
        ' unbounded line, so a collinear point beyond either end returns True.
        pointDirection = PointSideTest(linePt1, linePt2, ptTest)
        Return pointDirection = 0.0


    End Function

    ' Cross product of the line direction and the vector to the test point:
    ' positive on the left, negative on the right, zero on the line.
    Private Function PointSideTest(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal ptTest As pt2D) As Double
        ' The result is twice the signed area of the triangle linePt1, linePt2, ptTest, and it
        ' describes the unbounded line, not the segment between the points.
        Dim crossA As Double = (linePt2.X - linePt1.X) * (ptTest.Y - linePt1.Y)
        Dim crossB As Double = (ptTest.X - linePt1.X) * (linePt2.Y - linePt1.Y)
        Dim result As Double = crossA - crossB
        Return result
    End Function

    ''' <summary>
    ''' XY-only counterpart of the pt2D version; Z of every argument is ignored.
    ''' </summary>
    Private Function PointSideTest(ByVal linePt1 As pt3D, ByVal linePt2 As pt3D, ByVal ptTest As pt3D) As Double
        Dim crossA As Double = (linePt2.X - linePt1.X) * (ptTest.Y - linePt1.Y)
        Dim crossB As Double = (ptTest.X - linePt1.X) * (linePt2.Y - linePt1.Y)
        Dim result As Double = crossA - crossB
        Return result
    End Function

    ' Return WHETHER or NOT the ptTest is in the polygon.
    Public Function IsPointInPolygon2D(ByVal ptPoly() As pt2D, ByVal ptTest As pt2D) As Boolean

        ' Counts a winding number. An edge crossing upward past ptTest's height with the point on
        ' its left adds 1, and one crossing downward with the point on its right subtracts 1. Any
        ' nonzero total means inside, so either winding direction works. The loop does not wrap,
        ' so the ring must repeat its first point.
        Dim i As Integer
        Dim result As Integer
        Dim min As Integer      'minimum array bound
        Dim max As Integer      'Maximum array bound

        min = LBound(ptPoly)
        max = UBound(ptPoly)

        'make sure we have at least 3 points, if not get out
        If (max - min) + 1 < 3 Then
            ' Fewer than three points cannot enclose an area.
            Return False
        End If

        result = 0
        ' Lowered by one so the last edge runs from max - 1 to the final point.
        max = max - 1
        'look at all the sides
        For i = min To max
            ' Edges are half-open in Y, counting their lower end but not their upper one, so a
            ' vertex exactly at ptTest's height is counted by only one of the two edges meeting
            ' there.
            If (ptPoly(i).Y <= ptTest.Y) Then
                If (ptPoly(i + 1).Y > ptTest.Y) Then         'is it within the vertices?
                    If (IsPointLeftOfLine(ptPoly(i), ptPoly(i + 1), ptTest)) Then 'is it within the line's x bounds?
                        result = result + 1 'increment the counter
                    End If
                End If
            Else
                ' Take the counterclockwise unit square and ptTest (0.5,0.5). The upward edge
                ' (1,0)-(1,1) has the point on its left and adds 1. The downward edge (0,1)-(0,0)
                ' also has it on its left, so nothing is subtracted, and the total 1 means inside.
                If ((ptPoly(i + 1).Y <= ptTest.Y) AndAlso (IsPointRightOfLine(ptPoly(i), ptPoly(i + 1), ptTest))) Then
                    result = result - 1 'decrement the counter
                End If
            End If
        Next i

        'return true(within polygon) or false(outside polygon)
        Return result <> 0

    End Function

    ''' <summary>
    ''' Atan2 gives the direction counterclockwise from +X in (-π, π], unlike
    ''' AzimuthBetweenPoints2D, which measures clockwise from +Y: (0,0) to (0,1) gives π/2 here and
    ''' 0 there.
    ''' </summary>
    Public Function AngleOfLine(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D) As Double
        ' Returns the angle from linePt1 to LinePt2
        Return Math.Atan2((linePt2.Y - linePt1.Y), (linePt2.X - linePt1.X))
    End Function


    ''' <summary>
    ''' Starts from the line's own direction, adds dAngle counterclockwise and steps dDist from
    ''' linePt1, so positive angles turn left: line (0,0)-(1,0), angle π/2 and distance 2 give about
    ''' (0,2).
    ''' </summary>
    Public Function PointAtAngleAndDistanceFromLine2D(ByVal linePt1 As pt2D, ByVal linePt2 As pt2D, ByVal dAngle As Double, ByVal dDist As Double) As pt2D
        Dim dAzimuth As Double
        Dim tmpPoint As pt2D

        dAzimuth = Math.Atan2((linePt2.Y - linePt1.Y), (linePt2.X - linePt1.X)) + dAngle
        tmpPoint.X = linePt1.X + (dDist * Math.Cos(dAzimuth))
        tmpPoint.Y = linePt1.Y + (dDist * Math.Sin(dAzimuth))
        Return tmpPoint

    End Function

    ' Routine     : GetIntersectionPoint2D
    '  Purpose     : Computes the coordinates of the intersection of two lines.
    '  Arguments   : Line1Pt1    First vertex of first line
    '              : Line1Pt2    Second vertex of first line
    '              : Line2Pt1    First vertex of second line
    '              : Line2Pt2    Second vertex of second line
    '              : ptIntersect Structure variable to hold intersection point
    '  Returns     : Boolean - False if lines are parallel or identical,
    '              : True if ptIntersect was calculated

    Public Function GetIntersectionPoint2D(ByVal Line1Pt1 As pt2D, ByVal Line1Pt2 As pt2D, ByVal Line2Pt1 As pt2D, ByVal Line2Pt2 As pt2D, ByRef ptIntersect As pt2D) As Boolean
        Dim alpha As Double
        Dim beta As Double
        Dim denom As Double
        Dim ua As Double
        Dim ub As Double

        GetIntersectionPoint2D = False

        denom = (Line2Pt2.Y - Line2Pt1.Y) * (Line1Pt2.X - Line1Pt1.X) - (Line2Pt2.X - Line2Pt1.X) * (Line1Pt2.Y - Line1Pt1.Y)

        If IsZero(denom, ZERO) Then
            Exit Function
        Else
            alpha = (Line2Pt2.X - Line2Pt1.X) * (Line1Pt1.Y - Line2Pt1.Y) - (Line2Pt2.Y - Line2Pt1.Y) * (Line1Pt1.X - Line2Pt1.X)
            beta = (Line1Pt2.X - Line1Pt1.X) * (Line1Pt1.Y - Line2Pt1.Y) - (Line1Pt2.Y - Line1Pt1.Y) * (Line1Pt1.X - Line2Pt1.X)

            If IsZero(alpha, ZERO) And IsZero(beta, ZERO) Then
                Exit Function
            Else
                ua = alpha / denom
                ub = beta / denom

                ptIntersect.X = Line1Pt1.X + ua * (Line1Pt2.X - Line1Pt1.X)
                ptIntersect.Y = Line1Pt1.Y + ua * (Line1Pt2.Y - Line1Pt1.Y)

                GetIntersectionPoint2D = True
            End If
        End If
    End Function


#End Region

End Class
