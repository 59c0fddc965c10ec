''' <summary>The trajectory analysis: the job through its button and form on the ellipses that the cluster analysis
''' wrote, and the rules it rests on (travel limits, the ±180 crossing, Coriolis drift, de-projection, the form).</summary>
Public Class TrajectoryTests
    ''' <summary>
    ''' R is the Mars radius in metres, used by the arc checks below; Ell is the ellipse class that
    ''' RunClusterAnalysis writes from Craters.
    ''' </summary>
    Private Const R As Double = 3396190, Ell As String = "E_B_Craters_N1500DFF1o5_P10S1"
    Private ReadOnly m_host As ArcMap.HostApplication = TestHost.Start()
    ''' <summary>
    ''' This is the projected reference of the map data, from which the tests build and undo
    ''' projections.
    ''' </summary>
    Private ReadOnly m_sr As ISpatialReference = CType(m_host.Map.LayerOf("Craters"), IGeoDataset).SpatialReference
    ''' <summary>
    ''' This counter gives each Line call its own class name.
    ''' </summary>
    Private m_lines As Integer

    Private Sub RunClusterAnalysis()
        ' The cluster analysis' dialogs are answered No, so it runs with only the form filled.
        Using answerer As New ModalAnswerer(DialogResult.No)
            Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                                 TestHost.DropDown(f.cboLAYER)
                                                                 f.cboLAYER.SelectedItem = "Craters"
                                                                 f.btnOK.PerformClick()
                                                             End Sub)
                m_host.Press("CyviTo.Cmd_ClusterAnalysis")
            End Using
        End Using
    End Sub

    ''' <summary>Presses the button and runs the action on the form; dialogs get the answer.</summary>
    Private Function Press(ByVal action As Action(Of Frm_TrajectoryAnalysis), ByVal answer As DialogResult, Optional ByVal saveAs As String = Nothing) As ModalAnswerer
        ' The answerer is returned after disposal; only its timer stops, and the recorded
        ' captions, texts and proposed name stay readable.
        Dim answerer As New ModalAnswerer(answer) With {.SaveAs = saveAs}
        ' Opening the summary file is always declined, while other dialogs get the given answer.
        answerer.Replies("Open summary file") = DialogResult.No
        Using answerer
            Using TestHost.WhenShown(action)
                m_host.Press("CyviTo.Cmd_EjectTraject")
            End Using
        End Using
        Return answerer
    End Function

    Private Function Pick(ByVal f As Frm_TrajectoryAnalysis, ByVal layer As String) As String
        TestHost.DropDown(f.cboLAYER)
        f.cboLAYER.SelectedItem = layer
        ' Picking a layer makes the form propose an output name, which is returned for checking.
        Return f.txtTAOUT.Text
    End Function

    Private Function Cls(ByVal name As String) As FeatureClass
        ' The class is opened from the workspace rather than from the map, so classes that were
        ' never added as layers, such as the _UD ones, can be read too.
        Return CType(CType(CType(m_host.Map.LayerOf("Craters").FeatureClass, FeatureClass).Workspace, IFeatureWorkspace).OpenFeatureClass(name), FeatureClass)
    End Function

    Private Function LonLat(ByVal x As Double, ByVal y As Double) As IPoint
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Return DeProjectPoint(p, m_sr)
    End Function

    ''' <summary>The parts of a stored polyline as lon/lat points.</summary>
    Private Function Parts(ByVal f As Feature) As List(Of List(Of IPoint))
        Dim g = CType(f.Shape, GeometryBase).ToNts()
        ' Each part of the multi-line becomes its own list of lon/lat points.
        Return Enumerable.Range(0, g.NumGeometries).Select(Function(k) g.GetGeometryN(k).Coordinates.Select(Function(c) LonLat(c.X, c.Y)).ToList()).ToList()
    End Function

    ''' <summary>Draws a line from (lon, lat) with CreateGeodesicLine into a new class; returns its pieces.</summary>
    Private Function Line(ByVal lon As Double, ByVal lat As Double, ByVal rotation As Double, ByVal deg As String, ByVal metres As String, Optional ByVal velocity As String = Nothing) As List(Of List(Of IPoint))
        m_lines += 1
        ' The "_UD" suffix matches the name the trajectory job uses for its own working class.
        Dim name = "T" & m_lines & "_UD"
        CreateFCGP("Craters", name, "POLYLINE")
        AddField(name, "E_JOID", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
        AddField(name, "E_LON", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
        AddField(name, "E_LAT", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
        Dim c As IPoint = New ESRI.ArcGIS.Geometry.Point
        c.PutCoords(lon, lat)
        ' The start point is given in lon/lat and projected into the map's reference, because
        ' CreateGeodesicLine takes projected coordinates.
        c.SpatialReference = GetGCS(m_sr)
        c.Project(m_sr)
        ' Each option is switched on only when its value is given, so passing Nothing leaves that
        ' limit unset.
        CreateGeodesicLine("", name, c.X, c.Y, rotation, 1, velocity IsNot Nothing, velocity, deg IsNot Nothing, deg, metres IsNot Nothing, metres)
        ' Each stored feature becomes one flat list of points, so a line cut at the antimeridian
        ' comes back as two pieces.
        Return Cls(name).AllFeatures().Select(Function(f) Parts(f).SelectMany(Function(p) p).ToList()).ToList()
    End Function

    Private Shared Function Length(ByVal pts As IEnumerable(Of IPoint)) As Double
        ' This is the haversine distance on a sphere of radius R, summed over the consecutive
        ' points given in degrees.
        Dim k = Math.PI / 180, p = pts.ToList(), s = 0.0
        For i = 1 To p.Count - 1
            Dim a = p(i - 1), b = p(i)
            s += 2 * R * Math.Asin(Math.Sqrt(Math.Sin((b.Y - a.Y) * k / 2) ^ 2 + Math.Cos(a.Y * k) * Math.Cos(b.Y * k) * Math.Sin((b.X - a.X) * k / 2) ^ 2))
        Next
        Return s
    End Function

    Private Shared Function Bearing(ByVal a As IPoint, ByVal b As IPoint) As Double
        Dim k = Math.PI / 180, dl = (b.X - a.X) * k
        ' This is the initial great-circle bearing, moved into the range 0 to 360 by adding 360
        ' and taking Mod 360.
        Return (Math.Atan2(Math.Sin(dl) * Math.Cos(b.Y * k), Math.Cos(a.Y * k) * Math.Sin(b.Y * k) - Math.Sin(a.Y * k) * Math.Cos(b.Y * k) * Math.Cos(dl)) / k + 360) Mod 360
    End Function

    <Fact>
    Public Sub EachSelectedEllipseGetsTwoOppositeQuarterCircumferenceLinesAndASavedSummary()
        RunClusterAnalysis()
        Dim report = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        ' The name carries the typed 1000 and 10 and a default span of 180.
        Const name = "G_" & Ell & "_EL1000IF10_GL180"
        Dim answerer = Press(Sub(f)
                                 f.txtEMAVAL.Text = "1000"
                                 f.txtEIFVAL.Text = "10"
                                 Pick(f, Ell)
                                 f.btnOK.PerformClick()
                             End Sub, DialogResult.Yes, report)

        Assert.Equal({name, Ell}, m_host.Map.LayerList.Take(2).Select(Function(l) l.Name))
        ' The working _UD class is kept in the workspace but is not added as a layer.
        Assert.Null(m_host.Map.LayerOf(name & "_UD"))
        ' Three ellipses, each with two lines, make six working features.
        Assert.Equal(6, Cls(name & "_UD").AllFeatures().Count)
        Dim ellipses = Cls(Ell), out = Cls(name)
        Assert.Equal(3, out.AllFeatures().Count)
        For Each e In ellipses.AllFeatures()
            Dim t = out.AllFeatures().Single(Function(f) CInt(f.Value(out.FindField("E_JOID"))) = e.OID)
            Dim c = LonLat(CDbl(e.Value(ellipses.FindField("CenterX"))), CDbl(e.Value(ellipses.FindField("CenterY"))))
            Assert.Equal(c.X, CDbl(t.Value(out.FindField("E_LON"))), 9)
            Assert.Equal(c.Y, CDbl(t.Value(out.FindField("E_LAT"))), 9)
            Assert.Equal({">=1000", "<=10", "180deg"}, {"E_MAJAXIS", "E_INVFLAT", "G_DIST"}.Select(Function(n) t.Value(out.FindField(n))))
            Dim rotation = CDbl(e.Value(ellipses.FindField("Rotation")))
            ' Sorting by bearing relative to the ellipse's rotation puts the line along the
            ' rotation first and the opposite line second.
            Dim lines = Parts(t).OrderBy(Function(p) (Bearing(p(0), p(1)) - rotation + 360) Mod 360).ToList()
            Assert.Equal(2, lines.Count)
            For k = 0 To 1
                Assert.Equal(c.X, lines(k)(0).X, 6)
                Assert.Equal(c.Y, lines(k)(0).Y, 6)
                ' The lines head along the rotation and along the rotation plus 180, each within
                ' 0.02 degrees.
                Assert.InRange(Bearing(lines(k)(0), lines(k)(1)), (rotation + 180 * k) Mod 360 - 0.02, (rotation + 180 * k) Mod 360 + 0.02)
                ' A span of 180 gives each line half of it, 90 degrees, so about πR/2 ≈ 5,334,723
                ' m, within 1500 m.
                Assert.InRange(Length(lines(k)), Math.PI * R / 2 - 1500, Math.PI * R / 2 + 1500)
            Next
        Next
        Assert.Equal(name & "_SUM", answerer.ProposedFileName)
        Assert.Contains("COMPLETE: Trajectory analysis complete.", IO.File.ReadAllText(report))
    End Sub

    <Fact>
    Public Sub TheFormNamesTheOutputFromItsInputsAndRefusesWhatCannotRun()
        RunClusterAnalysis()
        Dim names As New List(Of String)
        Dim answerer = Press(Sub(f)
                                 Pick(f, Ell)
                                 ' Study_Area is refused as an input, so the proposed name becomes
                                 ' empty.
                                 names.Add(Pick(f, "Study_Area"))
                                 f.btnOK.PerformClick()
                                 names.Add(Pick(f, Ell))
                                 ' Turning on the Coriolis option in distance mode adds
                                 ' C500000_V4000 to the name.
                                 f.chkCEEJV.Checked = True
                                 f.radTDDIST.PerformClick()
                                 names.Add(f.txtTAOUT.Text)
                                 f.txtEIFVAL.Text = "0"
                                 f.btnOK.PerformClick()
                                 f.txtEIFVAL.Text = "1.4"
                                 ' A class already named after the proposed output makes the next
                                 ' OK refuse with "already exists".
                                 CreateFCGP(Ell, f.txtTAOUT.Text & "_UD", "POLYLINE")
                                 f.btnOK.PerformClick()
                                 f.chkCEEJV.Checked = False
                                 f.radTDDEG.PerformClick()
                                 f.cboTDDEGVAL.SelectedItem = "360"
                                 names.Add(f.txtTAOUT.Text)
                                 ' No ellipse meets a major axis of at least 20000 and an inverse
                                 ' flattening of at most 1.4, so the run is interrupted and its
                                 ' summary prompt is answered No.
                                 f.btnOK.PerformClick()
                             End Sub, DialogResult.No)

        Const name = "G_" & Ell & "_EL20000IF1o4_GL"
        Assert.Equal({"", name & "180", name & "C500000_V4000", name & "360"}, names)
        ' Six captions in this order: three refusals that stop before any run, the existing-name
        ' refusal, then the interruption and its summary prompt.
        Assert.Equal({"Missing Field(s)", "Missing Parameter", "Invalid Parameter", "Invalid Parameter", "Trajectory Analysis Interrupted", "Summary File"}, answerer.Captions)
        Assert.StartsWith("Please enter a valid 'Inverse flattening'", answerer.Texts(2))
        Assert.Equal("Trajectory analysis output name already exists.", answerer.Texts(3))
        Assert.Equal("There are no ellipses with major-axis >= 20000 and inverse flattening <= 1.4", answerer.Texts(4))
        ' The interrupted run leaves no working class behind.
        Assert.Null(m_host.Map.LayerOf(name & "360_UD"))
    End Sub

    <Fact>
    Public Sub AFailingStepIsShownAndEndsTheSavedSummaryAsAnError()
        RunClusterAnalysis()
        ' An ellipse whose rotation was emptied cannot be read.
        Dim ellipses = Cls(Ell), first = ellipses.AllFeatures().First()
        ' The rotation is set to DBNull so that reading the ellipse fails inside the job.
        first.Value(ellipses.FindField("Rotation")) = DBNull.Value
        first.Store()
        Dim report = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim answerer = Press(Sub(f)
                                 f.txtEMAVAL.Text = "1000"
                                 f.txtEIFVAL.Text = "10"
                                 Pick(f, Ell)
                                 f.btnOK.PerformClick()
                             End Sub, DialogResult.Yes, report)

        Assert.Equal("Trajectory Analysis Error", answerer.Captions(0))
        Assert.Contains("ERROR: Trajectory analysis error.", IO.File.ReadAllText(report))
    End Sub

    <Fact>
    Public Sub TheTravelLimitIsHalfTheSpanOrHalfTheDistanceCappedAt175Degrees()
        ' This gives the arc length in metres of a given number of degrees on the Mars sphere.
        Dim arc = Function(deg As Double) R * deg * Math.PI / 180
        ' Spans of 90, 180 and 270 allow 45, 90 and 135 degrees; a distance of 500000 allows half
        ' of it; and half of 30,000,000 m is more than 175 degrees (about 10,373 km), so the cap
        ' applies.
        For Each c In {("90", "", arc(45)), ("180", "", arc(90)), ("270", "", arc(135)), ("", "500000", 250000.0), ("", "30000000", arc(175))}
            ' Every case starts at lon 0, lat 10 with a bearing of 70, far enough from the
            ' antimeridian that the line stays in one piece.
            Dim pieces = Line(0, 10, 70, If(c.Item1 = "", Nothing, c.Item1), If(c.Item2 = "", Nothing, c.Item2))
            Assert.Equal(1, pieces.Count)
            Assert.InRange(Length(pieces(0)), c.Item3 - 1500, c.Item3 + 1500)
        Next
        ' With neither option the limit is 0: the line is stored empty.
        Assert.Empty(Line(0, 10, 70, Nothing, Nothing).Single())
    End Sub

    <Fact>
    Public Sub LinesEndAtTheAntimeridianFor360AndOtherwiseContinueOnTheOtherSide()
        For Each sign In {1, -1}
            ' For sign 1 the line starts at 170 E, 10 N heading 80; for -1 it starts at 170 W, 10
            ' S heading 260, so in both cases the 90-degree line crosses the antimeridian.
            Dim pieces = Line(170 * sign, 10 * sign, 170 - 90 * sign, "180", Nothing)
            Assert.Equal(2, pieces.Count)
            ' The first piece stops within 0.1 degree of the antimeridian and the second starts on
            ' the other side of it.
            Assert.InRange(pieces(0).Last().X * sign, 179.9, 180)
            Assert.InRange(pieces(1)(0).X * sign, -180, -179.9)
            Assert.Equal(pieces(0).Last().Y, pieces(1)(0).Y, 1)
            ' The two pieces together come to a quarter circumference at most, and at most 2500 m
            ' short of it.
            Assert.InRange(Length(pieces(0)) + Length(pieces(1)), Math.PI * R / 2 - 2500, Math.PI * R / 2)
            Dim full = Line(170 * sign, 10 * sign, 170 - 90 * sign, "360", Nothing).Single()
            ' With a span of 360 there is a single piece, and its last point lies at 180 or up to
            ' 0.05 degrees past it.
            Assert.InRange(full.Last().X * sign, 180, 180.05)
        Next
        ' Crossing after the 8,000 km restart: the distance from before the restart still counts.
        Dim far = Line(30, 10, 80, Nothing, "20000000")
        Assert.Equal(2, far.Count)
        ' The first piece runs 8,000 to 9,500 km before the crossing cuts it.
        Assert.InRange(Length(far(0)), 8000000, 9500000)
        ' Half of 20,000 km is 10,000 km in total, so the second piece continues only for what
        ' remains.
        Assert.InRange(Length(far(0)) + Length(far(1)), 10000000 - 2500, 10000000 + 1500)
    End Sub

    <Fact>
    Public Sub CoriolisMovesEveryVertexEastByTheRotationDuringItsFlightAcrossTheAntimeridianToo()
        Dim plain = Line(170, 10, 80, "180", Nothing)
        Dim drifted = Line(170, 10, 80, "180", Nothing, "4000")
        Assert.Equal(2, drifted.Count)
        ' This holds the vertex count of the pieces already checked, so the flight time keeps
        ' counting across the cut.
        Dim before = 0
        For k = 0 To 1
            Assert.Equal(plain(k).Count, drifted(k).Count)
            For i = 0 To plain(k).Count - 1
                ' Vertex i flies (before + i) km at 4000 m/s; Mars turns 360 degrees in 88642.663 s.
                Dim shift = 360 / 88642.663 * (before + i) * 1000 / 4000
                ' For example, vertex 100 flies 25 s, so it moves 0.0040613 × 25 ≈ 0.1015 degrees
                ' east.
                Assert.Equal(plain(k)(i).X + shift, drifted(k)(i).X, 6)
                ' The drift changes only the longitude, so every latitude stays the same.
                Assert.Equal(plain(k)(i).Y, drifted(k)(i).Y, 9)
            Next
            ' The second piece's first vertex continues the count where the first piece's vertices
            ' ended.
            before = plain(k).Count
        Next
    End Sub

    <Fact>
    Public Sub DeProjectPointGivesLonLatOfACopyAndKeepsGeographicPoints()
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        ' In the map's projection x = R × lon and y = R × lat in radians, so these coordinates are
        ' 45 E and 10 S.
        p.PutCoords(R * Math.PI / 4, -R * Math.PI / 18)
        Dim q = DeProjectPoint(p, m_sr)
        Assert.Equal(45, q.X, 9)
        Assert.Equal(-10, q.Y, 9)
        Assert.IsAssignableFrom(Of IGeographicCoordinateSystem)(q.SpatialReference)
        ' The input point is left unchanged and still has no spatial reference, so the result is a
        ' separate point.
        Assert.Equal(R * Math.PI / 4, p.X)
        Assert.Null(p.SpatialReference)
        ' A point that is already geographic comes back with the same lon/lat, to 9 decimal
        ' places.
        Dim g = DeProjectPoint(q, GetGCS(m_sr))
        Assert.Equal({45.0, -10.0}, {Math.Round(g.X, 9), Math.Round(g.Y, 9)})
    End Sub
End Class
