''' <summary>The start path: the host installs the add-in, builds its toolbar, and the commands open their forms.</summary>
Public Class HostTests
    <Fact>
    Public Sub StartBuildsTheToolbarAndEachCommandOpensItsFormWithTheRightLayers()
        Dim host = TestHost.Start()
        Dim bar = host.Toolbars.Single()
        Assert.Equal("MIROVIO Analysis Tools", bar.Caption)
        Assert.Equal({"CyviTo.DWin_ExportSelCommand", "", "CyviTo.Cmd_ClusterAnalysis", "CyviTo.Cmd_EjectTraject", "CyviTo.Cmd_IntersectTraject"}, bar.Items)

        Dim cluster As String() = Nothing, trajectory As String() = Nothing, intersection As String() = Nothing
        Dim clusterNames As String = Nothing, helpShown As Boolean
        Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                             helpShown = f.rtxtHELP_CNT.Text <> ""
                                                             TestHost.DropDown(f.cboLAYER)
                                                             cluster = TestHost.Items(f.cboLAYER)
                                                             f.cboLAYER.SelectedItem = "Craters"
                                                             clusterNames = f.txtBDOUT.Text & " " & f.txtDDOUT.Text
                                                             f.btnCANCEL.PerformClick()
                                                         End Sub)
            host.Press("CyviTo.Cmd_ClusterAnalysis")
        End Using
        Using TestHost.WhenShown(Of Frm_TrajectoryAnalysis)(Sub(f)
                                                                TestHost.DropDown(f.cboLAYER)
                                                                trajectory = TestHost.Items(f.cboLAYER)
                                                                f.btnCANCEL.PerformClick()
                                                            End Sub)
            host.Press("CyviTo.Cmd_EjectTraject")
        End Using
        Using TestHost.WhenShown(Of Frm_IntersectionAnalysis)(Sub(f)
                                                                  TestHost.DropDown(f.cboLAYER)
                                                                  intersection = TestHost.Items(f.cboLAYER)
                                                                  f.btnCANCEL.PerformClick()
                                                              End Sub)
            host.Press("CyviTo.Cmd_IntersectTraject")
        End Using

        Assert.True(helpShown)
        Assert.Equal({"Craters"}, cluster)
        Assert.Equal("B_Craters_N1500DFF1o5 E_B_Craters_N1500DFF1o5_P10S1", clusterNames)
        Assert.Equal({"Study_Area"}, trajectory)
        Assert.Equal({"Ridges"}, intersection)

        host.Press("CyviTo.DWin_ExportSelCommand")
        Assert.True(host.DockableWindows.Single().IsVisible())
        Assert.Equal("Spatial Select & Export", host.DockableWindows.Single().Def.Caption)
    End Sub
End Class
