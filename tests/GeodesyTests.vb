''' <summary>The first commit's geodesy and time rules, which need no map.</summary>
Public Class GeodesyTests
    ''' <summary>
    ''' This is the sphere radius in metres used for the Earth cases.
    ''' </summary>
    Private Const EarthRadius As Double = 6371000
    ''' <summary>
    ''' This is the Mars radius in metres, also used as the equatorial axis in the spheroid case.
    ''' </summary>
    Private Const MarsRadius As Double = 3396190

    <Fact>
    Public Sub GeodeticDistOfOneDegreeOnASphereIs111195Metres()
        ' One degree of arc is 6371000 × π / 180 = 111194.93 m, checked to one decimal place.
        Assert.Equal(111194.93, GetGeodeticDist(0, 0, 1, 0, EarthRadius, EarthRadius), 1)
    End Sub

    <Fact>
    Public Sub NewLatLonWalksTheGivenDistanceAlongTheBearing()
        ' Walking that same 111194.93 m due north from (0, 0) must end at exactly 1 degree of
        ' latitude.
        Dim north = GetNewLatLon(0, 0, 0, 111194.93, EarthRadius, EarthRadius)
        Assert.Equal(1.0, north.Lat2B, 6)
        Assert.Equal(0.0, north.Lon2B, 6)
        ' A quarter of the circumference eastward along the equator ends 90 degrees east.
        Dim east = GetNewLatLon(0, 170, 90, Math.PI * MarsRadius / 2, MarsRadius, MarsRadius)
        Assert.Equal(0.0, east.Lat2B, 6)
        ' The longitude is not wrapped at 180, so the crossing can be seen.
        Assert.Equal(260.0, east.Lon2B, 6)
    End Sub

    <Fact>
    Public Sub NewLatLonAndGeodeticDistAgreeOnASpheroid()
        ' The polar semi-axis uses a flattening of 1/169.8, so the round trip below runs on a true
        ' spheroid rather than a sphere.
        Dim b = MarsRadius * (1 - 1 / 169.8)
        Dim p = GetNewLatLon(20, 30, 40, 500000, MarsRadius, b)
        ' Measuring back from the computed end point must return the 500 km that was walked, to
        ' the centimetre.
        Assert.Equal(500000.0, GetGeodeticDist(20, 30, p.Lat2B, p.Lon2B, MarsRadius, b), 2)
    End Sub

    <Fact>
    Public Sub FinalBearingIsTheSphericalOneOnASphere()
        ' From (0, 0) to (1N, 1E) the great circle arrives heading 45.0044 degrees.
        Assert.Equal(45.0044, GetFinalGeodeticBearing(0, 0, 1, 1, EarthRadius, EarthRadius), 4)
    End Sub

    <Fact>
    Public Sub CoincidentPointsGiveZeroAfterAMessage()
        Using answerer As New ModalAnswerer()
            Assert.Equal(0.0, GetGeodeticDist(10, 10, 10, 10, EarthRadius, EarthRadius))
            Assert.Equal(0.0, GetFinalGeodeticBearing(10, 10, 10, 10, EarthRadius, EarthRadius))
            ' Each of the two calls shows one message before it returns 0.
            Assert.Equal(2, answerer.Captions.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CoriolisMovesTheLongitudeEastByRotationRateTimesTravelTime()
        ' 1,000,000 m at 1,000 m/s takes 1,000 s: 2 pi / 88642.663 s x 1,000 s = 4.0612 degrees.
        Assert.Equal(14.0612, CoriolisNewLon(10, 1000, 1000000), 4)
    End Sub

    <Fact>
    Public Sub ATan2CoversAllFourQuadrantsAndTheAxes()
        ' The first argument is the y part and the second the x part, so (1, -1) gives the
        ' second-quadrant angle 3π/4.
        Assert.Equal(Math.PI / 4, ATan2(1, 1), 12)
        Assert.Equal(3 * Math.PI / 4, ATan2(1, -1), 12)
        Assert.Equal(-3 * Math.PI / 4, ATan2(-1, -1), 12)
        Assert.Equal(Math.PI, ATan2(0, -1), 12)
        Assert.Equal(-Math.PI / 2, ATan2(-1, 0), 12)
        ' At the origin the result is 0 rather than an error.
        Assert.Equal(0.0, ATan2(0, 0))
    End Sub

    <Fact>
    Public Sub SecondsCountsTheDayOfMonthHoursMinutesAndFractionalSeconds()
        ' From 9:59:58.5 to 10:00:01.25 is 1.5 s plus 1.25 s, which makes 2.75 s.
        Assert.Equal(2.75, Seconds("9:59:58.5", "1/15/2026", "10:0:1.25", "1/15/2026"), 9)
        ' The same clock time one calendar day later gives 86400 s.
        Assert.Equal(86400.0 + 60, Seconds("23:59:0", "1/15/2026", "23:59:0", "1/16/2026") + 60, 9)
    End Sub

    <Fact>
    Public Sub RunTimeReportSplitsTheSecondsIntoUnits()
        ' The second time and date is the start and the first the end: 1 h 2 min 5.5 s is 3600 +
        ' 120 + 5.5 = 3725.5 s.
        Dim report = SumProgramRunTime("1:2:5.5", "3/4/2026", "0:0:0", "3/4/2026")
        Assert.Contains("Program start time and date:  0:0:0 on 3/4/2026", report)
        Assert.Contains(" 0 d   1 hr   2 min   5.500 sec", report)
        Assert.Contains("3725.500 sec =", report)
    End Sub
End Class
