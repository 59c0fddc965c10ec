' Stand-in for the ArcMap window of ArcGIS Desktop, which cannot be had here: the add-in's toolbars, the list of
' the map's layers, a map view that draws the feature layers and hands mouse events to the current tool, and a
' panel for dockable windows.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Public Class MainForm
    Inherits Form
    Private ReadOnly m_app As HostApplication
    Public ReadOnly LayerList As New ListBox With {.Dock = DockStyle.Left, .Width = 170, .IntegralHeight = False}
    Public ReadOnly DockPanel As New Panel With {.Dock = DockStyle.Right, .Width = 260, .Visible = False}
    Public ReadOnly MapView As MapView
    ''' <summary>The toolbar buttons; each one's Tag is its CommandItem and its Name the command's ProgId.</summary>
    Public ReadOnly Buttons As New List(Of ToolStripButton)

    Public Sub New(ByVal app As HostApplication, ByVal title As String)
        m_app = app
        Text = "ArcMap - " & title
        ClientSize = New Size(1000, 650)
        MapView = New MapView(app) With {.Dock = DockStyle.Fill}
        ' Docking works from the last control added, so the map added first takes what is left.
        Controls.Add(MapView)
        Controls.Add(DockPanel)
        Controls.Add(LayerList)
        AddHandler app.Map.Changed, Sub() UpdateLayerList()
        UpdateLayerList()
    End Sub

    ''' <summary>A toolbar: its caption as a label, then a button per item; Nothing stands for a separator.</summary>
    Public Sub AddToolbar(ByVal caption As String, ByVal items As IEnumerable(Of CommandItem))
        Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        strip.Items.Add(New ToolStripLabel(caption) With {.Font = New Font(Font, FontStyle.Bold)})
        For Each item In items
            If item Is Nothing Then
                strip.Items.Add(New ToolStripSeparator())
                Continue For
            End If
            Dim command = CType(item.Command, ESRI.ArcGIS.ADF.BaseClasses.BaseCommand)
            Dim button As New ToolStripButton(command.Caption.Replace("&", "&&")) With {
                .Tag = item, .Name = HostApplication.ProgIdOf(command.GetType()), .ToolTipText = command.Tooltip, .Enabled = command.Enabled}
            AddHandler button.Click, Sub() item.Execute()
            strip.Items.Add(button)
            Buttons.Add(button)
        Next
        Controls.Add(strip)
    End Sub

    ''' <summary>Checks the button of the current tool.</summary>
    Public Sub ToolChanged()
        For Each b In Buttons
            b.Checked = b.Tag Is m_app.CurrentTool
        Next
    End Sub

    ''' <summary>Lists the map's layers, top first.</summary>
    Public Sub UpdateLayerList()
        LayerList.BeginUpdate()
        LayerList.Items.Clear()
        For Each layer In m_app.Map.LayerList
            LayerList.Items.Add(layer.Name)
        Next
        LayerList.EndUpdate()
    End Sub
End Class

''' <summary>Draws the feature layers fitted to the view, the selection in cyan and the sketch of a feedback.</summary>
Public Class MapView
    Inherits Control
    Private ReadOnly m_app As HostApplication

    Public Sub New(ByVal app As HostApplication)
        m_app = app
        DoubleBuffered = True
        BackColor = Color.White
        SetStyle(ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, True)
        ' A redraw of the map wipes a feedback's rubber band, as in ArcMap; the feedback draws it again when it moves.
        AddHandler app.Map.Changed, Sub()
                                        Display.Sketch = Nothing
                                        FitExtent()
                                        Invalidate()
                                    End Sub
        AddHandler Display.Invalidated, Sub() Invalidate()
        FitExtent()
    End Sub

    Private ReadOnly Property Display As ScreenDisplay
        Get
            Return CType(m_app.Map.ScreenDisplay, ScreenDisplay)
        End Get
    End Property
    Private ReadOnly Property Transform As DisplayTransformation
        Get
            Return CType(Display.DisplayTransformation, DisplayTransformation)
        End Get
    End Property

    Private Iterator Function Shapes(ByVal layer As FeatureLayer) As IEnumerable(Of KeyValuePair(Of Integer, NetTopologySuite.Geometries.Geometry))
        For Each f In CType(layer.FeatureClass, FeatureClass).AllFeatures()
            Dim shape = TryCast(f.Shape, GeometryBase)
            If shape IsNot Nothing AndAlso Not shape.IsEmpty Then Yield New KeyValuePair(Of Integer, NetTopologySuite.Geometries.Geometry)(f.OID, shape.ToNts())
        Next
    End Function

    Private Function FeatureLayers() As IEnumerable(Of FeatureLayer)
        Return m_app.Map.LayerList.OfType(Of FeatureLayer)().Where(Function(l) l.FeatureClass IsNot Nothing)
    End Function

    ''' <summary>Sets the display transformation so that the extent of all layers fills the view.</summary>
    Public Sub FitExtent()
        Dim env As New NetTopologySuite.Geometries.Envelope()
        For Each layer In FeatureLayers()
            For Each s In Shapes(layer)
                env.ExpandToInclude(s.Value.EnvelopeInternal)
            Next
        Next
        If env.IsNull Then env = New NetTopologySuite.Geometries.Envelope(0, 1, 0, 1)
        Dim w = Math.Max(ClientSize.Width, 1), h = Math.Max(ClientSize.Height, 1)
        Dim res = Math.Max(env.Width / w, env.Height / h) * 1.1
        If res <= 0 Then res = 1
        Transform.Resolution = res
        Transform.OriginX = env.Centre.X - w * res / 2
        Transform.OriginY = env.Centre.Y + h * res / 2
    End Sub

    Private Function ToScreen(ByVal c As NetTopologySuite.Geometries.Coordinate) As PointF
        Return Transform.FromMap(c.X, c.Y)
    End Function

    ''' <summary>The colour of a layer whose renderer is a simple renderer with an RGB marker symbol.</summary>
    Private Shared Function LayerColour(ByVal layer As FeatureLayer) As Color
        Dim renderer = TryCast(layer.Renderer, ISimpleRenderer)
        Dim symbol = If(renderer Is Nothing, Nothing, TryCast(renderer.Symbol, ISimpleMarkerSymbol))
        Dim rgb = If(symbol Is Nothing, Nothing, TryCast(symbol.Color, IRgbColor))
        If rgb IsNot Nothing Then Return ColorTranslator.FromOle(rgb.RGB)
        Select Case layer.FeatureClass.ShapeType
            Case esriGeometryType.esriGeometryPoint : Return Color.Black
            Case esriGeometryType.esriGeometryPolyline : Return Color.SaddleBrown
            Case Else : Return Color.DarkGreen
        End Select
    End Function

    Private Sub DrawShape(ByVal g As Graphics, ByVal geometry As NetTopologySuite.Geometries.Geometry, ByVal colour As Color, ByVal radius As Single)
        Using pen As New Pen(colour, If(radius > 3, 2.5F, 1.2F)), brush As New SolidBrush(colour)
            For i = 0 To geometry.NumGeometries - 1
                Dim part = geometry.GetGeometryN(i)
                If TypeOf part Is NetTopologySuite.Geometries.Point Then
                    Dim p = ToScreen(part.Coordinate)
                    g.FillEllipse(brush, p.X - radius, p.Y - radius, 2 * radius, 2 * radius)
                    Continue For
                End If
                Dim lines As New List(Of NetTopologySuite.Geometries.Coordinate())
                If TypeOf part Is NetTopologySuite.Geometries.Polygon Then
                    Dim poly = DirectCast(part, NetTopologySuite.Geometries.Polygon)
                    lines.Add(poly.ExteriorRing.Coordinates)
                    lines.AddRange(poly.InteriorRings.Select(Function(r) r.Coordinates))
                Else
                    lines.Add(part.Coordinates)
                End If
                For Each line In lines.Where(Function(l) l.Length >= 2)
                    g.DrawLines(pen, line.Select(AddressOf ToScreen).ToArray())
                Next
            Next
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' The bottom layer first, so that the top layer of the list is drawn over the others.
        For Each layer In FeatureLayers().Reverse()
            Dim selected = CType(layer.SelectionSet, SelectionSet).IDs
            Dim colour = LayerColour(layer)
            For Each s In Shapes(layer)
                If Not selected.Contains(s.Key) Then DrawShape(g, s.Value, colour, 3)
            Next
            For Each s In Shapes(layer)
                If selected.Contains(s.Key) Then DrawShape(g, s.Value, Color.Cyan, 4)
            Next
        Next
        Dim sketch = Display.Sketch
        If sketch IsNot Nothing AndAlso sketch.Count >= 2 Then
            Dim pts = sketch.Select(Function(p) Transform.FromMap(p.X, p.Y)).ToArray()
            g.DrawLines(Pens.Red, pts)
            Using dashed As New Pen(Color.Red) With {.DashStyle = Drawing2D.DashStyle.Dash}
                g.DrawLine(dashed, pts(pts.Length - 1), pts(0))
            End Using
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        FitExtent()
        Invalidate()
    End Sub

    ''' <summary>Mouse buttons as ArcObjects numbers them: 1 left, 2 right, 4 middle.</summary>
    Private Shared Function ButtonCode(ByVal buttons As MouseButtons) As Integer
        Return If(buttons.HasFlag(MouseButtons.Left), 1, 0) Or If(buttons.HasFlag(MouseButtons.Right), 2, 0) Or If(buttons.HasFlag(MouseButtons.Middle), 4, 0)
    End Function
    ''' <summary>Modifier keys as ArcObjects numbers them: 1 Shift, 2 Ctrl, 4 Alt.</summary>
    Private Shared Function ShiftCode() As Integer
        Return If(ModifierKeys.HasFlag(Keys.Shift), 1, 0) Or If(ModifierKeys.HasFlag(Keys.Control), 2, 0) Or If(ModifierKeys.HasFlag(Keys.Alt), 4, 0)
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If m_app.Tool IsNot Nothing Then m_app.Tool.OnMouseDown(ButtonCode(e.Button), ShiftCode(), e.X, e.Y)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If m_app.Tool IsNot Nothing Then m_app.Tool.OnMouseMove(ButtonCode(e.Button), ShiftCode(), e.X, e.Y)
    End Sub
    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        MyBase.OnDoubleClick(e)
        If m_app.Tool IsNot Nothing Then m_app.Tool.OnDblClick()
    End Sub
End Class
