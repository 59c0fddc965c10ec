''' <summary>The intersection analysis run through its toolbar button and form, on Ridges and on generated
''' "Trajectories": short lines crossing near three places, 4, 3 and 5 lines giving 6, 3 and 10 intersections.</summary>
Public Class IntersectionTests
    Implements IDisposable
    Private ReadOnly m_host As ArcMap.HostApplication = TestHost.Start()
    ''' <summary>
    ''' One answerer serves the whole test and is disposed in Dispose, so its records cover every
    ''' dialog a test raises.
    ''' </summary>
    Private ReadOnly m_answerer As New ModalAnswerer

    Public Sub New()
        ' The generated lines are stored in the Ridges workspace with its spatial reference, so
        ' both layers can be merged and intersected together.
        Dim ridges = Cls("Ridges"), sr = ridges.SpatialReference
        Dim fc = CType(ridges.Workspace, Workspace).CreateFeatureClass("Trajectories", esriGeometryType.esriGeometryPolyline, sr, {})
        ' Each triple is a centre x, a centre y and a count of lines around that centre.
        For Each s In {({1480000, 380000, 4}), ({1600000, 230000, 3}), ({1560000, 395000, 5})}
            For i = 0 To s(2) - 1
                ' The angles π(i + 0.3)/n spread the n lines over half a turn so that no two are
                ' parallel, and each midpoint is moved 700 m around the centre, so every pair
                ' crosses near it: 4, 3 and 5 lines give 6, 3 and 10 crossings.
                Dim t = Math.PI * (i + 0.3) / s(2), x = s(0) + 700 * Math.Cos(2.5 * i), y = s(1) + 700 * Math.Sin(2.5 * i)
                ' Invariant culture keeps the decimal point in the WKT whatever the machine's
                ' culture is.
                Dim wkt = String.Format(Globalization.CultureInfo.InvariantCulture, "LINESTRING ({0} {1}, {2} {3})",
                                        x - 20000 * Math.Cos(t), y - 20000 * Math.Sin(t), x + 20000 * Math.Cos(t), y + 20000 * Math.Sin(t))
                fc.AddFeature(GeometryBase.FromWkt(wkt, sr, esriGeometryType.esriGeometryPolyline), Nothing)
            Next
        Next
        fc.Save()
        ' The class is added as a layer, which places it above the sample layers in the layer
        ' list.
        m_host.Map.AddLayer(New FeatureLayer With {.Name = fc.Name, .FeatureClass = fc})
        ' Saving the summary is accepted and opening it is declined, so every run writes the file
        ' at SaveAs and no viewer is started.
        m_answerer.Replies("Save a summary file") = DialogResult.Yes
        m_answerer.Replies("Open summary file") = DialogResult.No
        ' A fresh temporary path keeps each test's summary apart from the others.
        m_answerer.SaveAs = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_answerer.Dispose()
    End Sub

    ''' <summary>Presses the button, picks the layer, lets the form be set up and clicks OK; returns the saved summary.</summary>
    Private Function Run(ByVal layer As String, ByVal setUp As Action(Of Frm_IntersectionAnalysis)) As String
        ' The script is armed before the press because the press waits in ShowDialog until OK has
        ' closed the form.
        Using TestHost.WhenShown(Of Frm_IntersectionAnalysis)(Sub(f)
                                                                  Pick(f, layer)
                                                                  setUp(f)
                                                                  f.btnOK.PerformClick()
                                                              End Sub)
            m_host.Press("CyviTo.Cmd_IntersectTraject")
        End Using
        ' The file read here is the one the answerer typed into the save dialog.
        Return IO.File.ReadAllText(m_answerer.SaveAs)
    End Function

    Private Shared Sub Pick(ByVal f As Frm_IntersectionAnalysis, ByVal layer As String)
        TestHost.DropDown(f.cboLAYER)
        f.cboLAYER.SelectedItem = layer
    End Sub

    ''' <summary>Types into a text box and leaves it, as a user would.</summary>
    Private Shared Sub TypeInto(ByVal box As TextBox, ByVal text As String)
        box.Text = text
        ' Invoking OnLeave runs the box's Leave handler, which the form relies on to react to the
        ' typed value.
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    Private Function Cls(ByVal name As String) As FeatureClass
        Return CType(m_host.Map.LayerOf(name).FeatureClass, FeatureClass)
    End Function

    Private Shared Function Column(ByVal fc As FeatureClass, ByVal field As String) As Object()
        Return fc.AllFeatures().Select(Function(f) f.Value(fc.FindField(field))).ToArray()
    End Function

    ''' <summary>The data rows of a "top best results" table, split into their cells.</summary>
    Private Shared Function TableRows(ByVal report As String) As String()()
        ' Only lines starting with three spaces, a pipe, optional spaces, a number and another
        ' pipe are kept, so the header row, whose first cell is a name, is skipped.
        Return report.Split({vbCrLf, vbLf}, StringSplitOptions.None).Where(Function(l) Text.RegularExpressions.Regex.IsMatch(l, "^   \|\s*\d+\|")).
            Select(Function(l) l.Trim().Trim("|"c).Split("|"c).Select(Function(c) c.Trim()).ToArray()).ToArray()
    End Function

    <Fact>
    Public Sub TwoMergedLayersGiveOneCentroidPerClusterOfEnoughIntersectionsAndTheTopResults()
        Dim report = Run("Ridges", Sub(f)
                                       ' The first add puts the picked Ridges layer into the merge
                                       ' list, and the second adds Trajectories after it is
                                       ' picked.
                                       f.chkLAYMERGE.Checked = True
                                       f.btnLMADD.PerformClick()
                                       Pick(f, "Trajectories")
                                       f.btnLMADD.PerformClick()
                                       TypeInto(f.txtLMOUT, "Tracks")
                                   End Sub)

        Const B = "B_I_Tracks_N30000DFF1o7", M = "M_B_I_Tracks_N30000DFF1o7_P5"
        ' Outputs are added newest first: centroids, clusters, intersections, then the merged
        ' layer, all above the earlier layers.
        Assert.Equal({M, B, "I_Tracks", "Tracks", "Trajectories", "Craters", "Ridges", "Study_Area"}, m_host.Map.LayerList.Select(Function(l) l.Name))
        ' The merged layer holds the 12 generated lines plus 7 more features.
        Assert.Equal(7 + 12, Cls("Tracks").AllFeatures().Count)
        ' These are the 19 crossings of the three generated groups plus 9 more.
        Assert.Equal(9 + 6 + 3 + 10, Cls("I_Tracks").AllFeatures().Count)
        Dim symbol = CType(CType(m_host.Map.LayerOf("I_Tracks").Renderer, ISimpleRenderer).Symbol, ESRI.ArcGIS.Display.ISimpleMarkerSymbol)
        Assert.Equal(ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle, symbol.Style)
        Assert.Equal(RGB(255, 0, 0), CType(symbol.Color, ESRI.ArcGIS.Display.IRgbColor).RGB)

        Dim clusters = Cls(B), centroids = Cls(M)
        Assert.Equal({"OBJECTID", "Shape", "PNT_COUNT", "B_AREA_KM2", "PNT_DENS", "B_JOID"}, Enumerable.Range(0, clusters.Fields.FieldCount).Select(Function(i) clusters.Fields.Field(i).Name))
        ' The merged data forms four clusters holding 3, 6, 9 and 10 intersections.
        Assert.Equal({3, 6, 9, 10}, Column(clusters, "PNT_COUNT").Cast(Of Integer)().OrderBy(Function(n) n))
        For Each name In {"B_JOID", "B_PNT_COUNT", "B_AREA_KM2", "B_PNT_DENS", "B_NEAR", "B_DIST", "M_PNTCOUNT"}
            Assert.True(centroids.FindField(name) >= 0, name)
        Next
        ' One centroid per cluster of at least 5, inside its cluster and carrying its figures.
        Assert.Equal({6, 9, 10}, Column(centroids, "B_PNT_COUNT").Cast(Of Integer)().OrderBy(Function(n) n))
        For Each c In centroids.AllFeatures()
            ' Each centroid finds its cluster through the shared B_JOID value, and Single also
            ' proves that the value is unique.
            Dim cluster = clusters.AllFeatures().Single(Function(p) p.Value(clusters.FindField("B_JOID")).Equals(c.Value(centroids.FindField("B_JOID"))))
            ' The containment check is done by turning both shapes into NTS geometries.
            Assert.True(CType(cluster.Shape, GeometryBase).ToNts().Contains(CType(c.Shape, GeometryBase).ToNts()))
            Assert.Equal(cluster.Value(clusters.FindField("PNT_COUNT")), c.Value(centroids.FindField("B_PNT_COUNT")))
            Assert.Equal(cluster.Value(clusters.FindField("B_AREA_KM2")), c.Value(centroids.FindField("B_AREA_KM2")))
            Assert.Equal({"<=30000", "[NEAR_DIST]*1.7", ">=5"}, {"B_NEAR", "B_DIST", "M_PNTCOUNT"}.Select(Function(n) CStr(c.Value(centroids.FindField(n)))))
        Next

        ' The save dialog proposes the centroid class name with "_SUM" appended.
        Assert.Equal(M & "_SUM", m_answerer.ProposedFileName)
        ' Three of the four clusters reached the threshold, so the summary reports 3/4, or 75%.
        Assert.Contains("3/4 (75.00%)", report)
        ' The third cell of each table row is the count, listed from largest to smallest.
        Assert.Equal({"10", "9", "6"}, TableRows(report).Select(Function(r) r(2)))
        Assert.Contains("COMPLETE: Intersection analysis complete.", report)
    End Sub

    <Fact>
    Public Sub ThresholdsThatLeaveNoClusterStopWithTheMessageAndStillSaveTheSummary()
        ' Trajectories alone gives clusters of at most 10 intersections, so a threshold of 11
        ' leaves none.
        Dim report = Run("Trajectories", Sub(f) TypeInto(f.txtCPNUM, "11"))

        Assert.Equal("There are no intersection clusters with >=11 intersections.", m_answerer.Texts(0))
        Assert.Equal("Centroid Analysis Interrupted", m_answerer.Captions(0))
        Assert.Contains("INTERRUPTED: No clusters to compute centroid.", report)
        ' The interrupted run leaves no centroid class behind.
        Assert.False(CType(Cls("Trajectories").Workspace, Workspace).Contains("M_B_I_Trajectories_N30000DFF1o7_P11"))
    End Sub

    <Fact>
    Public Sub AFailingStepAfterTheBufferStageIsShownAndEndsTheSavedSummaryAsAnError()
        ' A join left from an earlier run with the same names makes the spatial join fail.
        CType(Cls("Trajectories").Workspace, Workspace).CreateFeatureClass("I_Trajectories_B_I_Trajectories_N30000DFF1o7_JOIN", esriGeometryType.esriGeometryPoint, Nothing, {})
        ' No fields are changed, so the run uses the form's defaults and reaches the spatial join.
        Dim report = Run("Trajectories", Sub(f) Exit Sub)

        Assert.Equal("Intersection Analysis Error", m_answerer.Captions(0))
        Assert.Contains("ERROR: Intersection analysis error.", report)
    End Sub

    ''' <summary>The summary's tables on no, two and seven centroids that tie on count: the statistics give the
    ''' median, and the top results are the first five by count descending, then area ascending.</summary>
    <Theory>
    <InlineData(0)>
    <InlineData(2)>
    <InlineData(7)>
    Public Sub TheSummaryGivesTheMedianAndAtMostFiveTopCentroidsByCountThenArea(ByVal rows As Integer)
        ' With all 7 rows, sorting by count descending and then area ascending gives indexes 1, 5,
        ' 0, 4 and 6 (9 at 1.5, 9 at 3, 9 at 5, 7 at 3, 4 at 0.5); index 2 (4 at 2.0) and index 3
        ' are cut by the limit of five.
        Dim counts = {9, 9, 4, 2, 7, 9, 4}, areas = {5.0, 1.5, 2.0, 1.0, 3.0, 3.0, 0.5}
        Dim ridges = Cls("Ridges")
        ' Each case gets its own class, named C0, C2 or C7, with the four fields the summary
        ' reads.
        Dim fc = CType(ridges.Workspace, Workspace).CreateFeatureClass("C" & rows, esriGeometryType.esriGeometryPoint, ridges.SpatialReference,
            {New Field("B_JOID", esriFieldType.esriFieldTypeInteger), New Field("B_PNT_COUNT", esriFieldType.esriFieldTypeInteger),
             New Field("B_AREA_KM2", esriFieldType.esriFieldTypeDouble), New Field("B_PNT_DENS", esriFieldType.esriFieldTypeDouble)})
        For i = 0 To rows - 1
            ' Every row sits at the same point, because only the attributes feed the tables.
            fc.AddFeature(GeometryBase.FromWkt("POINT (1700000 300000)", ridges.SpatialReference, esriGeometryType.esriGeometryPoint),
                          New Dictionary(Of String, Object) From {{"B_JOID", 11 + i}, {"B_PNT_COUNT", counts(i)}, {"B_AREA_KM2", areas(i)}, {"B_PNT_DENS", counts(i) / areas(i)}})
        Next
        m_host.Map.AddLayer(New FeatureLayer With {.Name = fc.Name, .FeatureClass = fc})

        Dim table = GetTopResTable(fc.Name, "B_PNT_COUNT", "B_AREA_KM2")
        Dim expected = Enumerable.Range(0, rows).OrderByDescending(Function(i) counts(i)).ThenBy(Function(i) areas(i)).Take(5)
        Assert.Contains("|OBJECTID|B_JOID|B_PNT_COUNT|B_AREA_KM2|B_PNT_DENS|", table)
        ' The expected object IDs assume the rows are numbered from 1 in insertion order, with
        ' areas shown to 1 decimal place and densities to 4.
        Assert.Equal(expected.Select(Function(i) {CStr(i + 1), CStr(11 + i), CStr(counts(i)), areas(i).ToString("F1"), (counts(i) / areas(i)).ToString("F4")}), TableRows(table))
        ' No centroids give the header alone, and no statistics.
        If rows = 0 Then Exit Sub
        Dim sorted = areas.Take(rows).OrderBy(Function(a) a).ToArray()
        ' The median is the mean of the two middle sorted areas; for 7 rows the areas run 0.5, 1,
        ' 1.5, 2, 3, 3, 5 and both indexes are 3, giving 2.0, and for 2 rows it is (1.5 + 5.0) / 2
        ' = 3.25.
        Assert.Contains(String.Format("| 50% Median         ={0,16:F4}|", (sorted((rows - 1) \ 2) + sorted(rows \ 2)) / 2), CalcStats("Areas", fc.Name, "B_AREA_KM2"))
    End Sub

    <Fact>
    Public Sub TheFormNamesItsOutputsAndRefusesABadMergeList()
        Dim names As New List(Of String)
        Dim script = Sub(f As Frm_IntersectionAnalysis)
                         ' The four boxes are joined and trimmed, so an empty merge name leaves no
                         ' leading space.
                         Dim note = Sub() names.Add(String.Join(" ", f.txtLMOUT.Text, f.txtIOUT.Text, f.txtBDOUT.Text, f.txtCOUT.Text).Trim())
                         Pick(f, "Trajectories")
                         note()
                         ' Switching to distance mode and typing 2500.4 and 7 gives N2500D50000
                         ' and _P7 in the names.
                         f.radBDDIST.PerformClick()
                         TypeInto(f.txtNQUERY, "2500.4")
                         TypeInto(f.txtCPNUM, "7")
                         note()
                         f.radBDFIELD.PerformClick()
                         f.chkLAYMERGE.Checked = True
                         f.btnLMADD.PerformClick()
                         ' Adding the same layer twice is refused with "already in the list".
                         f.btnLMADD.PerformClick()
                         ' With one layer in the list, OK is refused for having too few layers to
                         ' merge.
                         f.btnOK.PerformClick()
                         Pick(f, "Ridges")
                         f.btnLMADD.PerformClick()
                         note()
                         Pick(f, "Trajectories")
                         ' "RIDGES" is refused as already existing, while the layer on the map is
                         ' "Ridges".
                         TypeInto(f.txtLMOUT, "RIDGES")
                         f.btnOK.PerformClick()
                         TypeInto(f.txtLMOUT, "Tracks")
                         note()
                         f.btnCANCEL.PerformClick()
                     End Sub
        Using TestHost.WhenShown(script)
            m_host.Press("CyviTo.Cmd_IntersectTraject")
        End Using

        Assert.Equal({"I_Trajectories B_I_Trajectories_N30000DFF1o7 M_B_I_Trajectories_N30000DFF1o7_P5",
                      "I_Trajectories B_I_Trajectories_N2500D50000 M_B_I_Trajectories_N2500D50000_P7",
                      "Ridges I_Ridges B_I_Ridges_N2500DF M_B_I_Ridges_N2500DF_P7",
                      "Tracks I_Tracks B_I_Tracks_N2500DF M_B_I_Tracks_N2500DF_P7"}, names)
        Assert.Equal({"The layer is already in the list.", "Please make sure there's more than one layer in the 'Merge multiple layers' list.",
                      "Merge output name already exists."}, m_answerer.Texts)
        ' Only refusals and a cancel took place, so the map still holds just the sample layers and
        ' Trajectories.
        Assert.Equal({"Craters", "Ridges", "Study_Area", "Trajectories"}, m_host.Map.LayerList.Select(Function(l) l.Name).OrderBy(Function(n) n))
    End Sub
End Class
