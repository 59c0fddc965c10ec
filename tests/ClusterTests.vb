''' <summary>The cluster analysis run through its toolbar button and form on the sample craters.</summary>
Public Class ClusterTests
    Private ReadOnly m_host As ArcMap.HostApplication = TestHost.Start()

    ''' <summary>Presses the button, lets the form be set up, clicks OK and answers the dialogs; returns the answerer.</summary>
    Private Function Run(ByVal setUp As Action(Of Frm_ClusterAnalysis), Optional ByVal saveAs As String = Nothing) As ModalAnswerer
        Dim answerer As New ModalAnswerer With {.SaveAs = saveAs}
        answerer.Replies("Save a summary file") = If(saveAs Is Nothing, DialogResult.No, DialogResult.Yes)
        answerer.Replies("Open summary file") = DialogResult.No
        Using answerer
            Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                                 TestHost.DropDown(f.cboLAYER)
                                                                 f.cboLAYER.SelectedItem = "Craters"
                                                                 setUp(f)
                                                                 f.btnOK.PerformClick()
                                                             End Sub)
                m_host.Press("CyviTo.Cmd_ClusterAnalysis")
            End Using
        End Using
        Return answerer
    End Function

    Private Function Layer(ByVal name As String) As FeatureClass
        Return CType(m_host.Map.LayerOf(name).FeatureClass, FeatureClass)
    End Function

    <Fact>
    Public Sub NearestNeighbourWithTheDefaultsGivesOneEllipsePerClusterAndASavedSummary()
        Dim report = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Dim answerer = Run(Sub(f) Exit Sub, report)

        Assert.Equal({"E_B_Craters_N1500DFF1o5_P10S1", "B_Craters_N1500DFF1o5", "Craters", "Ridges", "Study_Area"}, m_host.Map.LayerList.Select(Function(l) l.Name))
        Dim clusters = Layer("B_Craters_N1500DFF1o5").AllFeatures()
        Assert.Equal(3, clusters.Count)
        Dim ellipses = Layer("E_B_Craters_N1500DFF1o5_P10S1")
        Assert.Equal({12, 16, 18}, ellipses.AllFeatures().Select(Function(e) CInt(e.Value(ellipses.FindField("PNT_COUNT")))).OrderBy(Function(n) n))
        For Each e In ellipses.AllFeatures()
            Assert.Equal(2 * Math.Max(CDbl(e.Value(ellipses.FindField("XStdDist"))), CDbl(e.Value(ellipses.FindField("YStdDist")))), CDbl(e.Value(ellipses.FindField("MAJ_AXIS"))), 6)
            Assert.Equal("<=1500", e.Value(ellipses.FindField("B_NEAR")))
            Assert.Equal(1, e.Value(ellipses.FindField("E_STDDEV")))
        Next
        ' The intermediate layers leave the map; their classes stay in the geodatabase.
        Dim ws = CType(Layer("Craters").Workspace, Workspace)
        Assert.True(ws.Contains("B_Craters_N1500DFF1o5_MP") AndAlso ws.Contains("Craters_B_Craters_N1500DFF1o5_JOIN"))
        Assert.Equal("E_B_Craters_N1500DFF1o5_P10S1_SUM", answerer.ProposedFileName)
        Dim text = IO.File.ReadAllText(report)
        Assert.Contains("E_B_Craters_N1500DFF1o5_P10S1", text)
    End Sub
End Class
