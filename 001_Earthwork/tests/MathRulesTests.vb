''' <summary>
''' The geometry of clsMath: bearings, inverse trigonometry, polygon areas and distances in space.
''' </summary>
Public Class MathRulesTests

    Private ReadOnly cMath As New clsMath

    ''' <summary>
    ''' Builds a 3D point in one expression for the tests below.
    ''' </summary>
    Private Shared Function P3(x As Double, y As Double, z As Double) As clsMath.pt3D
        Return New clsMath.pt3D With {.X = x, .Y = y, .Z = z}
    End Function

    <Fact>
    Public Sub BearingsTakeTheQuadrantOfTheAzimuth()
        ' Azimuths print as bearings, with ^ as the degree sign. 200 is 20 degrees west of south,
        ' and the expected text pins the seconds exactly as computed.
        Assert.Equal("N 45^ 0' 0"" E", cMath.DecimalDegreesToBearingDMS(45, False))
        Assert.Equal("S 19^ 59' 59.99"" W", cMath.DecimalDegreesToBearingDMS(200, False))
        Assert.StartsWith("S ", cMath.DecimalDegreesToBearingDMS(100, False))
        Assert.EndsWith(" W", cMath.DecimalDegreesToBearingDMS(300, False))
        ' ASec is the inverse secant, so ASec(1) is 0 and ASec(−1) is π.
        Assert.Equal(0.0, cMath.ASec(1))
        Assert.Equal(Math.PI, cMath.ASec(-1), 12)
    End Sub

    <Fact>
    Public Sub AreasTakeInTheClosingEdge()
        ' A unit square, closed and listed clockwise from its upper right corner.
        Dim square2D = {New clsMath.pt2D With {.X = 1, .Y = 2}, New clsMath.pt2D With {.X = 1, .Y = 1},
                        New clsMath.pt2D With {.X = 0, .Y = 1}, New clsMath.pt2D With {.X = 0, .Y = 2},
                        New clsMath.pt2D With {.X = 1, .Y = 2}}
        ' The vertices run clockwise, yet the area is positive 1. The first point is repeated at
        ' the end to close the ring.
        Assert.Equal(1.0, cMath.AreaPolygon2D(square2D))
        Assert.Equal(1.0, cMath.AreaPolygon2D({P3(1, 2, 0), P3(1, 1, 0), P3(0, 1, 0), P3(0, 2, 0), P3(1, 2, 0)}))
        ' The same rule applies to a square lying in the plane z = 5.
        Assert.Equal(1.0, cMath.AreaPolygon3D({P3(1, 1, 5), P3(1, 2, 5), P3(2, 2, 5), P3(2, 1, 5), P3(1, 1, 5)}))
        Dim normal = cMath.VectorCrossProduct3D(P3(1, 0, 0), P3(0, 1, 0))
        ' The cross product of the x and y unit vectors is the z unit vector.
        Assert.Equal((0.0, 0.0, 1.0), (normal.X, normal.Y, normal.Z))
    End Sub

    <Fact>
    Public Sub DistancesAreMeasuredFromTheLines()
        ' Point (0, 5, 0) lies 5 from the x-axis.
        Assert.Equal(5.0, cMath.DistancePointToLine3D(P3(0, 5, 0), P3(0, 0, 0), P3(1, 0, 0)), 9)
        ' The x-axis and a line parallel to y at height 3 never meet. Their gap is 3.
        Assert.Equal(3.0, cMath.DistanceLineToLine(P3(0, 0, 0), P3(1, 0, 0), P3(0, 0, 3), P3(0, 1, 3)), 9)    ' skew
        ' Parallel lines give the distance between them, here y = 0 and y = 2, which is 2.
        Assert.Equal(2.0, cMath.DistanceLineToLine(P3(0, 0, 0), P3(1, 0, 0), P3(0, 2, 0), P3(3, 2, 0)), 9)    ' parallel
    End Sub

End Class
