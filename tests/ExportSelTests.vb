''' <summary>The Spatial Select &amp; Export window and the Select By Polygon tool, driven through the host's map view.</summary>
Public Class ExportSelTests
    ''' <summary>
    ''' Each test gets its own host, started on its own copy of the sample geodatabase by
    ''' TestHost.Start.
    ''' </summary>
    Private ReadOnly m_host As ArcMap.HostApplication = TestHost.Start()
    Private ReadOnly m_window As DWin_ExportSel
    Private ReadOnly m_craters As FeatureLayer

    Public Sub New()
        ' Pressing the command opens the dockable window; the form is then taken from the host's
        ' only dockable window.
        m_host.Press("CyviTo.DWin_ExportSelCommand")
        m_window = CType(m_host.DockableWindows.Single().Def, DWin_ExportSel)
        ' The list is opened before the layer is picked so that the form's DropDown handler fills
        ' it first, as a click would.
        TestHost.DropDown(m_window.cmbLAYER)
        m_window.cmbLAYER.SelectedItem = "Craters"
        m_craters = m_host.Map.LayerOf("Craters")
    End Sub

    Private ReadOnly Property Transform As ESRI.ArcGIS.Display.DisplayTransformation
        Get
            Return CType(m_host.Map.ScreenDisplay.DisplayTransformation, ESRI.ArcGIS.Display.DisplayTransformation)
        End Get
    End Property

    ''' <summary>Clicks the map view at these map points, then double clicks, as a user drawing a polygon.</summary>
    Private Sub Sketch(ByVal ParamArray mapPoints As Double()())
        Dim view = m_host.MainForm.MapView
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        For Each p In mapPoints
            ' FromMap gives screen coordinates, and CInt rounds them to whole pixels, so each
            ' click lands near the map point but not exactly on it.
            Dim px = Transform.FromMap(p(0), p(1))
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, CInt(px.X), CInt(px.Y), 0)
            ' Each vertex gets a move and then a press at the same pixel, as a real click would,
            ' through the protected handlers reached by reflection.
            GetType(Control).GetMethod("OnMouseMove", flags).Invoke(view, {e})
            GetType(Control).GetMethod("OnMouseDown", flags).Invoke(view, {e})
        Next
        ' The double click ends the sketch, and the tool then selects with the finished polygon.
        GetType(Control).GetMethod("OnDoubleClick", flags).Invoke(view, {EventArgs.Empty})
    End Sub

    Private Function Selected() As Integer
        Return m_craters.SelectionSet.Count
    End Function

    <Fact>
    Public Sub APolygonSelectsTheClusterAndExportWritesExactlyThoseCraters()
        Assert.Equal("Craters_E1", m_window.txtOUT.Text)
        m_window.btnDRAW.PerformClick()
        ' The first press of the draw button makes the polygon tool the host's current tool.
        Assert.IsType(Of Tool_SelectByPoly)(m_host.Tool)

        Dim fc = CType(m_craters.FeatureClass, FeatureClass)
        Dim cluster = fc.Query(New QueryFilter With {.WhereClause = "CLUSTER_ID=1"})
        Dim xs = cluster.Select(Function(f) CType(f.Shape, ESRI.ArcGIS.Geometry.IPoint).X).ToList()
        Dim ys = cluster.Select(Function(f) CType(f.Shape, ESRI.ArcGIS.Geometry.IPoint).Y).ToList()
        ' This pads the cluster's extent by three times the transform's Resolution on every side,
        ' so pixel rounding cannot leave a crater outside the drawn rectangle.
        Dim m = 3 * Transform.Resolution
        Sketch({xs.Min - m, ys.Min - m}, {xs.Max + m, ys.Min - m}, {xs.Max + m, ys.Max + m}, {xs.Min - m, ys.Max + m})
        ' The selection must hold exactly the cluster's object IDs, in the same order.
        Assert.Equal(cluster.Select(Function(f) f.OID), CType(m_craters.SelectionSet, SelectionSet).IDs)

        ' The single "Export Points" message is answered OK, and the export runs behind it.
        Using answerer As New ModalAnswerer(DialogResult.OK)
            m_window.btnEXPORT.PerformClick()
            Assert.Equal({"Export Points"}, answerer.Captions)
        End Using
        Dim exported = m_host.Map.LayerOf("Craters_E1")
        Dim rows = CType(exported.FeatureClass, FeatureClass).AllFeatures()
        Assert.Equal(cluster.Count, rows.Count)
        Assert.Equal(cluster.Select(Function(f) f.Value(fc.FindField("NAME"))), rows.Select(Function(f) f.Value(exported.FeatureClass.FindField("NAME"))))
        ' A finished export leaves no features selected on the source layer.
        Assert.Equal(0, Selected())
        Assert.True(IO.File.Exists(IO.Path.Combine(CType(fc.Workspace, Workspace).PathName, "Craters_E1.txt")))

        m_window.btnDRAW.PerformClick()
        ' A second press of the draw button hands the host back its own select tool.
        Assert.IsType(Of ArcMap.SelectTool)(m_host.Tool)

        ' Each pick leaves only the picked layer selectable, also one an earlier pick turned off.
        For Each name In {"Craters_E1", "Craters"}
            TestHost.DropDown(m_window.cmbLAYER)
            m_window.cmbLAYER.SelectedItem = name
        Next
        Assert.True(m_craters.Selectable)
        Assert.False(exported.Selectable)
    End Sub

    <Fact>
    Public Sub ExportRefusesNoSelectionAnExistingNameAndAnInvalidName()
        ' The count is taken first so that the check below can show that none of the refused
        ' exports added a layer.
        Dim before = m_host.Map.LayerList.Count
        Using answerer As New ModalAnswerer()
            m_window.btnEXPORT.PerformClick()
            ' A Nothing filter with a new-selection result selects every crater, as the count
            ' check below confirms.
            m_craters.SelectFeatures(Nothing, esriSelectionResultEnum.esriSelectionResultNew, False)
            m_window.txtOUT.Text = "ridges"
            m_window.btnEXPORT.PerformClick()
            m_window.txtOUT.Text = "Craters-E1"
            m_window.btnEXPORT.PerformClick()
            ' The message at position 2 is left out, and each text is cut at its first apostrophe
            ' and trimmed, so only the wording before any quoted name is compared.
            Assert.Equal({"There are no selected features to export.", "Output name already exists.", "Invalid paramter"},
                         answerer.Texts.Where(Function(t, i) i <> 2).Select(Function(t) t.Split(CChar("'"))(0)).Select(Function(t) t.Trim()).ToArray())
        End Using
        Assert.Equal(before, m_host.Map.LayerList.Count)
        Assert.Equal(m_craters.FeatureClass.FeatureCount(Nothing), Selected())

        m_window.btnCLEAR.PerformClick()
        Assert.Equal(0, Selected())
    End Sub

    <Fact>
    Public Sub ASketchOfTwoPointsSelectsNothingAndBoundaryPointsAreSelected()
        m_window.btnDRAW.PerformClick()
        Dim fc = CType(m_craters.FeatureClass, FeatureClass)
        Dim p = CType(fc.AllFeatures().First().Shape, ESRI.ArcGIS.Geometry.IPoint)
        ' Two vertices enclose no area, so even a 1000-unit diagonal across the crater selects
        ' nothing.
        Sketch({p.X - 1000, p.Y - 1000}, {p.X + 1000, p.Y + 1000})
        Assert.Equal(0, Selected())

        ' A crater lying exactly on a vertex of the drawn polygon is selected too.
        Dim corner = Transform.ToMapPoint(CInt(Transform.FromMap(p.X, p.Y).X) + 40, CInt(Transform.FromMap(p.X, p.Y).Y))
        Dim onEdge = fc.CreateFeature()
        onEdge.Shape = corner
        onEdge.Store()
        Sketch({corner.X, corner.Y}, {corner.X + 50 * Transform.Resolution, corner.Y}, {corner.X, corner.Y + 50 * Transform.Resolution})
        Assert.Equal({onEdge.OID}, CType(m_craters.SelectionSet, SelectionSet).IDs)
    End Sub
End Class
