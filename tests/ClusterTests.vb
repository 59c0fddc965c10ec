''' <summary>The cluster analysis run through its toolbar button and form on the sample craters.</summary>
Public Class ClusterTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so TestHost.Start runs once per test
    ''' and every test begins from its own host.
    ''' </summary>
    Private ReadOnly m_host As ArcMap.HostApplication = TestHost.Start()

    ''' <summary>Presses the button, lets the form be set up, clicks OK and answers the dialogs; returns the answerer.</summary>
    Private Function Run(ByVal setUp As Action(Of Frm_ClusterAnalysis), Optional ByVal saveAs As String = Nothing) As ModalAnswerer
        ' SaveAs carries the report path into the save dialog; when it is Nothing the summary is
        ' declined instead.
        Dim answerer As New ModalAnswerer With {.SaveAs = saveAs}
        ' The reply is Yes only when a report path was passed. Otherwise the run ends without
        ' writing a summary file.
        answerer.Replies("Save a summary file") = If(saveAs Is Nothing, DialogResult.No, DialogResult.Yes)
        ' Opening the written summary is always declined, so no viewer is left waiting for an
        ' answer.
        answerer.Replies("Open summary file") = DialogResult.No
        Using answerer
            ' The handler must be registered before the button is pressed on the line below, since
            ' the form is shown modally during that press.
            Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                                 ' The list is dropped down before Craters is chosen,
                                                                 ' as a user would do.
                                                                 TestHost.DropDown(f.cboLAYER)
                                                                 f.cboLAYER.SelectedItem = "Craters"
                                                                 ' setUp runs after the layer choice, so a test's own
                                                                 ' settings override the form's defaults; an empty
                                                                 ' Sub leaves the defaults as they are.
                                                                 setUp(f)
                                                                 f.btnOK.PerformClick()
                                                             End Sub)
                m_host.Press("CyviTo.Cmd_ClusterAnalysis")
            End Using
        End Using
        ' The answerer is returned after its Using block ends, and callers still read its Texts
        ' and ProposedFileName.
        Return answerer
    End Function

    ''' <summary>
    ''' The map layer's class is cast to the test FeatureClass so AllFeatures, FindField and
    ''' Workspace can be used on it.
    ''' </summary>
    Private Function Layer(ByVal name As String) As FeatureClass
        Return CType(m_host.Map.LayerOf(name).FeatureClass, FeatureClass)
    End Function

    <Fact>
    Public Sub NearestNeighbourWithTheDefaultsGivesOneEllipsePerClusterAndASavedSummary()
        ' A GUID name keeps the report file from colliding with files left in the temp folder.
        Dim report = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim answerer = Run(Sub(f) Exit Sub, report)

        ' The new ellipse layer is expected at the top, then the cluster layer, then the three
        ' sample layers in their existing order.
        Assert.Equal({"E_B_Craters_N1500DFF1o5_P10S1", "B_Craters_N1500DFF1o5", "Craters", "Ridges", "Study_Area"}, m_host.Map.LayerList.Select(Function(l) l.Name))
        Dim clusters = Layer("B_Craters_N1500DFF1o5").AllFeatures()
        Assert.Equal(3, clusters.Count)
        Dim ellipses = Layer("E_B_Craters_N1500DFF1o5_P10S1")
        ' The counts are sorted, so the order in which the ellipses were stored does not matter.
        Assert.Equal({12, 16, 18}, ellipses.AllFeatures().Select(Function(e) CInt(e.Value(ellipses.FindField("PNT_COUNT")))).OrderBy(Function(n) n))
        For Each e In ellipses.AllFeatures()
            ' For example, XStdDist 300 and YStdDist 200 must give MAJ_AXIS 600, compared to 6
            ' decimals.
            Assert.Equal(2 * Math.Max(CDbl(e.Value(ellipses.FindField("XStdDist"))), CDbl(e.Value(ellipses.FindField("YStdDist")))), CDbl(e.Value(ellipses.FindField("MAJ_AXIS"))), 6)
            Assert.Equal("<=1500", e.Value(ellipses.FindField("B_NEAR")))
            Assert.Equal(1, e.Value(ellipses.FindField("E_STDDEV")))
        Next
        ' The intermediate layers leave the map; their classes stay in the geodatabase.
        Dim ws = CType(Layer("Craters").Workspace, Workspace)
        Assert.True(ws.Contains("B_Craters_N1500DFF1o5_MP") AndAlso ws.Contains("Craters_B_Craters_N1500DFF1o5_JOIN"))
        ' The proposed summary name is the ellipse layer's name with _SUM appended.
        Assert.Equal("E_B_Craters_N1500DFF1o5_P10S1_SUM", answerer.ProposedFileName)
        ' The default buffer distance, near distance times 1.5, is kept in NDIST_FACT.
        Dim near = Layer("Craters").FindField("NEAR_DIST"), factor = Layer("Craters").FindField("NDIST_FACT")
        ' For example, a NEAR_DIST of 1000 must be stored as 1500, compared to 9 decimals.
        Assert.All(Layer("Craters").AllFeatures(), Sub(c) Assert.Equal(1.5 * CDbl(c.Value(near)), CDbl(c.Value(factor)), 9))
        AssertBuffers("B_Craters_N1500DFF1o5_MP", Function(c) CDbl(c.Value(factor)))
        Dim text = IO.File.ReadAllText(report)
        Assert.Contains("E_B_Craters_N1500DFF1o5_P10S1", text)
    End Sub

    ''' <summary>Each buffer's radius (half its width) against the distance its crater should have been given.</summary>
    Private Sub AssertBuffers(ByVal bufferClass As String, ByVal expected As Func(Of Feature, Double))
        Dim craters = Layer("Craters")
        Dim buffers = CType(craters.Workspace, Workspace).OpenFeatureClass(bufferClass)
        Dim all = CType(buffers, FeatureClass).AllFeatures()
        ' 46 buffers are expected, matching the number of sample craters.
        Assert.Equal(46, all.Count)
        For Each b In all
            Dim env = CType(b.Shape, ESRI.ArcGIS.Geometry.GeometryBase).ToNts().EnvelopeInternal
            ' Each buffer is paired with the crater nearest its envelope centre. On a tie, the
            ' first crater in feature order wins.
            Dim crater = craters.AllFeatures().OrderBy(Function(c) CType(c.Shape, ESRI.ArcGIS.Geometry.GeometryBase).ToNts().Coordinate.Distance(env.Centre)).First()
            ' Half the envelope width is a round buffer's radius, so it must equal the distance
            ' that crater was given.
            Assert.Equal(expected(crater), env.Width / 2, 6)
        Next
    End Sub

    <Fact>
    Public Sub EachBufferOptionGivesBuffersOfItsDistance()
        ' The field option buffers by NEAR_DIST itself, without the 1.5 factor.
        Run(Sub(f) f.radBDFIELD.PerformClick())
        Dim near = Layer("Craters").FindField("NEAR_DIST")
        AssertBuffers("B_Craters_N1500DF_MP", Function(c) CDbl(c.Value(near)))
        ' The second run uses the same host. Its output name differs (D1700 rather than DF), so
        ' both buffer classes exist side by side.
        Run(Sub(f)
                f.txtBDDISTVAL.Text = "1700"
                f.radBDDIST.PerformClick()
            End Sub)
        AssertBuffers("B_Craters_N1500D1700_MP", Function(c) 1700)
    End Sub

    <Fact>
    Public Sub ClusterIdModeGivesOneEllipsePerIdValue()
        Run(Sub(f)
                ' In cluster-ID mode the ellipse name has no buffer part, so the layer is
                ' E_Craters_S1.
                f.radMETHCID.PerformClick()
                TestHost.DropDown(f.cboCIDFIELD)
                f.cboCIDFIELD.SelectedItem = "CLUSTER_ID"
            End Sub)
        Dim ellipses = Layer("E_Craters_S1")
        Assert.Equal({0, 1, 2, 3}, ellipses.AllFeatures().Select(Function(e) CInt(e.Value(ellipses.FindField("CLUSTER_ID")))).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub APointAtTheLocationOfAnotherStopsTheRunNamingTheDuplicates()
        Dim craters = Layer("Craters")
        Dim twin = craters.CreateFeature()
        ' The twin is given a copy of the first crater's shape, so exactly one point shares a
        ' location with another.
        twin.Shape = craters.AllFeatures().First().ShapeCopy
        twin.Store()
        Dim answerer = Run(Sub(f) Exit Sub)
        Assert.Contains(answerer.Texts, Function(t) t.StartsWith("Number of duplicate crater points: 1" & vbNewLine))
        ' No buffer class is written, which shows the duplicate check stops the run before
        ' buffering.
        Assert.False(CType(craters.Workspace, Workspace).Contains("B_Craters_N1500DFF1o5_MP"))
    End Sub

    <Fact>
    Public Sub AThresholdNoClusterReachesStopsTheRunWithItsMessage()
        ' 30 is above the largest cluster of 18 seen with the defaults, so no cluster qualifies.
        Dim answerer = Run(Sub(f) f.txtDDPNUM.Text = "30")
        Assert.Contains("There are no crater clusters with >=30 craters.", answerer.Texts)
        Assert.DoesNotContain(m_host.Map.LayerList, Function(l) l.Name.StartsWith("E_"))
    End Sub

    <Fact>
    Public Sub TheFormRefusesBadNumbersAndExistingOutputNames()
        Dim answerer As New ModalAnswerer()
        Using answerer
            Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                                 ' The first OK is pressed before any layer is
                                                                 ' chosen. Each later fault is corrected before the
                                                                 ' next one is tried, giving one message per press.
                                                                 f.btnOK.PerformClick()
                                                                 TestHost.DropDown(f.cboLAYER)
                                                                 f.cboLAYER.SelectedItem = "Craters"
                                                                 f.txtNQUERY.Text = "0"
                                                                 f.btnOK.PerformClick()
                                                                 f.txtNQUERY.Text = "1500"
                                                                 f.txtDDPNUM.Text = "0"
                                                                 f.btnOK.PerformClick()
                                                                 f.txtDDPNUM.Text = "10"
                                                                 ' "ridges" differs only in case from the Ridges
                                                                 ' layer, yet the name is still refused.
                                                                 f.txtBDOUT.Text = "ridges"
                                                                 f.btnOK.PerformClick()
                                                                 f.btnCANCEL.PerformClick()
                                                             End Sub)
                m_host.Press("CyviTo.Cmd_ClusterAnalysis")
            End Using
        End Using
        Assert.Equal({"Please select feature layer.", "Please enter a valid 'Nearest neighbor distance' number to continue.",
                      "Please enter a valid 'Points per cluster' number to continue.",
                      "Buffer output name already exists."}, answerer.Texts)
        ' Cancel closes the form after the refusals, and the map keeps only its three sample
        ' layers.
        Assert.Equal(3, m_host.Map.LayerList.Count)
    End Sub

    <Fact>
    Public Sub DuplicateCheckCalcStatsAndTheCountSummaryReadTheLayer()
        Dim ws = CType(Layer("Craters").Workspace, Workspace)
        Dim fc = ws.CreateFeatureClass("Values", ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint, Nothing,
                                       {New Field("NEAR_DIST", esriFieldType.esriFieldTypeDouble)})
        For Each v In {0, 0, 0, 4, 1, 2, 3}
            fc.AddFeature(Nothing, New Dictionary(Of String, Object) From {{"NEAR_DIST", v}})
        Next
        m_host.Map.AddLayer(New FeatureLayer With {.Name = "Values", .FeatureClass = fc})
        ' Three zeros are halved and rounded to even: 2.
        Assert.Equal(2, DuplicateCheck("Values"))
        ' The three deleted features leave 4, 1, 2 and 3, as the statistics below show.
        fc.DeleteFeatures({1, 2, 3})
        Dim stats = CalcStats("T", "Values", "NEAR_DIST")
        ' The population total is the count of values, 4, not their sum, 10.
        Assert.Contains("|Population total    =          4.0000|", stats)
        Assert.Contains("| 50% Median         =          2.5000|", stats)
        ' The quartiles are the medians of the lower and upper halves: 1 and 2 give 1.5, and 3 and
        ' 4 give 3.5.
        Assert.Contains("| 25% Lower quartile =          1.5000|", stats)
        Assert.Contains("| 75% Upper quartile =          3.5000|", stats)
        ' The mean is 2.5 and the squared deviations sum to 5. Dividing by n−1 = 3 and taking the
        ' root gives 1.2910.
        Assert.Contains("|St Dev              =          1.2910|", stats)
        Assert.Contains("|  4/4 (100.00%)  |", GetFeatCountSumm("Points", "Values"))
        m_host.Map.LayerOf("Values").Add(fc.AllFeatures().First())
        ' After the layer's Add with one feature, the same summary reports 1 of 4, or 25.00%.
        Assert.Contains("|  1/4 (25.00%)  |", GetFeatCountSumm("Points", "Values"))
    End Sub
End Class
