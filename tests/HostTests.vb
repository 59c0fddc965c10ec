''' <summary>The start path: the host installs the add-in, builds its toolbar, and the commands open their forms.</summary>
Public Class HostTests
    <Fact>
    Public Sub StartBuildsTheToolbarAndEachCommandOpensItsFormWithTheRightLayers()
        Dim host = TestHost.Start()
        ' Exactly one toolbar is built, and its items are the command IDs in toolbar order.
        Dim bar = host.Toolbars.Single()
        Assert.Equal("MIROVIO Analysis Tools", bar.Caption)
        ' The empty item sits between the export window's command and the three analysis commands.
        Assert.Equal({"CyviTo.DWin_ExportSelCommand", "", "CyviTo.Cmd_ClusterAnalysis", "CyviTo.Cmd_EjectTraject", "CyviTo.Cmd_IntersectTraject"}, bar.Items)

        ' These values are filled inside the form callbacks and only checked after every form has
        ' closed, so a failed assert cannot leave a modal form open.
        Dim cluster As String() = Nothing, trajectory As String() = Nothing, intersection As String() = Nothing
        Dim clusterNames As String = Nothing, helpShown As Boolean
        ' The watcher is set up before the press because Press waits inside ShowDialog, and only
        ' the timer can reach the form while it is shown.
        Using TestHost.WhenShown(Of Frm_ClusterAnalysis)(Sub(f)
                                                             helpShown = f.rtxtHELP_CNT.Text <> ""
                                                             TestHost.DropDown(f.cboLAYER)
                                                             cluster = TestHost.Items(f.cboLAYER)
                                                             f.cboLAYER.SelectedItem = "Craters"
                                                             clusterNames = f.txtBDOUT.Text & " " & f.txtDDOUT.Text
                                                             ' Cancel closes the modal form, which lets Press
                                                             ' return and the Using block end.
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
        ' Picking Craters fills both output boxes with names built from the layer name.
        Assert.Equal("B_Craters_N1500DFF1o5 E_B_Craters_N1500DFF1o5_P10S1", clusterNames)
        Assert.Equal({"Study_Area"}, trajectory)
        ' Each analysis form offers exactly one layer of the sample data in its list.
        Assert.Equal({"Ridges"}, intersection)

        host.Press("CyviTo.DWin_ExportSelCommand")
        ' The export command shows a dockable window rather than a modal form, so it is checked
        ' directly after the press.
        Assert.True(host.DockableWindows.Single().IsVisible())
        Assert.Equal("Spatial Select & Export", host.DockableWindows.Single().Def.Caption)
    End Sub

    <Fact>
    Public Sub DuringAnEditSessionEachAnalysisCommandShowsItsMessageAndNoForm()
        Dim host = TestHost.Start()
        Dim editor = CType(host.FindExtensionByName("ESRI Object Editor"), ESRI.ArcGIS.Editor.IEditor)
        ' An edit session on the Craters workspace is the condition under which each analysis
        ' command is expected to refuse.
        editor.StartEditing(CType(host.Map.LayerOf("Craters").FeatureClass, IDataset).Workspace)
        ' A form still open half a second after its message is answered is recorded and closed.
        Dim shown As New List(Of String), ticks = 0
        ' At 30 ms per tick, 15 ticks is about half a second.
        Using closer As New Timer With {.Interval = 30}
            AddHandler closer.Tick, Sub()
                                        Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Assembly Is GetType(Frm_ClusterAnalysis).Assembly).ToList()
                                        ' The count goes back to 0 whenever no add-in form is
                                        ' visible or a message box is open, so it only grows while
                                        ' a form stays up with no message pending.
                                        ticks = If(open.Count = 0 OrElse Application.OpenForms.Cast(Of Form)().Any(Function(x) x.GetType().Name = "MessageBoxForm"), 0, ticks + 1)
                                        If ticks < 15 Then Exit Sub
                                        ' The name is recorded so that the Assert.Empty check
                                        ' below fails, and the form is closed so that Press can
                                        ' return.
                                        shown.Add(open(0).Name)
                                        open(0).Close()
                                    End Sub
            closer.Start()
            Using answerer As New ModalAnswerer
                For Each id In {"CyviTo.Cmd_ClusterAnalysis", "CyviTo.Cmd_EjectTraject", "CyviTo.Cmd_IntersectTraject"}
                    host.Press(id)
                Next
                ' Each of the three presses shows the same edit-session message.
                Assert.Equal(Enumerable.Repeat("Edit Session in Progress", 3), answerer.Captions)
            End Using
        End Using
        Assert.Empty(shown)
    End Sub
End Class
