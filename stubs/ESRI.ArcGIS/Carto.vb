' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the map, its feature layers with their
' selections and joins, the screen display and its feedback, symbols, cancel trackers, the field calculator and
' the export of a selection.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Display
    Public Interface IDisplayTransformation
        Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint
    End Interface

    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface

    ''' <summary>Map units per pixel and the map point at the top-left pixel, set by the view that draws the map.</summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation
        Public Property OriginX As Double
        Public Property OriginY As Double
        Public Property Resolution As Double = 1
        Public Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim p As New ESRI.ArcGIS.Geometry.Point()
            p.PutCoords(OriginX + X * Resolution, OriginY - Y * Resolution)
            Return p
        End Function
        Public Function FromMap(ByVal x As Double, ByVal y As Double) As PointF
            Return New PointF(CSng((x - OriginX) / Resolution), CSng((OriginY - y) / Resolution))
        End Function
    End Class

    ''' <summary>The display of the map view; it holds the rubber band of a feedback in progress.</summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay
        Private ReadOnly m_transform As New DisplayTransformation
        Public Property Sketch As List(Of IPoint)
        Public Event Invalidated As EventHandler
        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return m_transform
            End Get
        End Property
        Public Sub Invalidate()
            RaiseEvent Invalidated(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Interface INewPolygonFeedback
        WriteOnly Property Display As IScreenDisplay
        Sub Start(ByVal point As IPoint)
        Sub AddPoint(ByVal point As IPoint)
        Sub MoveTo(ByVal point As IPoint)
        Function [Stop]() As IPolygon
    End Interface

    ''' <summary>Draws the rubber band: the vertices so far and the line to the pointer.</summary>
    Public Class NewPolygonFeedback
        Implements INewPolygonFeedback
        Private m_display As ScreenDisplay
        Private ReadOnly m_points As New List(Of IPoint)
        Private m_pointer As IPoint

        Public WriteOnly Property Display As IScreenDisplay Implements INewPolygonFeedback.Display
            Set(ByVal value As IScreenDisplay)
                m_display = TryCast(value, ScreenDisplay)
            End Set
        End Property
        Private Sub Draw()
            If m_display Is Nothing Then Exit Sub
            Dim band = New List(Of IPoint)(m_points)
            If m_pointer IsNot Nothing Then band.Add(m_pointer)
            m_display.Sketch = If(m_points.Count = 0, Nothing, band)
            m_display.Invalidate()
        End Sub
        Public Sub Start(ByVal point As IPoint) Implements INewPolygonFeedback.Start
            m_points.Clear()
            m_points.Add(point)
            m_pointer = Nothing
            Draw()
        End Sub
        Public Sub AddPoint(ByVal point As IPoint) Implements INewPolygonFeedback.AddPoint
            m_points.Add(point)
            Draw()
        End Sub
        Public Sub MoveTo(ByVal point As IPoint) Implements INewPolygonFeedback.MoveTo
            m_pointer = point
            Draw()
        End Sub
        Public Function [Stop]() As IPolygon Implements INewPolygonFeedback.Stop
            Dim poly As New Polygon()
            For Each p In m_points
                poly.AddPoint(p)
            Next
            m_points.Clear()
            m_pointer = Nothing
            Draw()
            Return poly
        End Function
    End Class

    Public Interface IColor
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property RGB As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor
        Public Property RGB As Integer Implements IRgbColor.RGB
    End Class

    Public Interface ISymbol
    End Interface

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
    End Enum

    Public Interface ISimpleMarkerSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Style As esriSimpleMarkerStyle
        Property Size As Double
    End Interface

    Public Class SimpleMarkerSymbol
        Implements ISimpleMarkerSymbol
        Public Property Color As IColor Implements ISimpleMarkerSymbol.Color
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property Size As Double Implements ISimpleMarkerSymbol.Size
    End Class

    Public Class CancelTracker
        Implements ITrackCancel
        Private m_cancelled As Boolean
        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Windows.Forms.Application.DoEvents()
            Return Not m_cancelled
        End Function
        Public Sub Cancel() Implements ITrackCancel.Cancel
            m_cancelled = True
        End Sub
    End Class

    Public Class CancelTrackerClass
        Inherits CancelTracker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
        esriSelectionResultAdd = 1
    End Enum

    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        ReadOnly Property DataSourceType As String
        Property Selectable As Boolean
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    Public Interface IActiveView
        Sub Refresh()
        ReadOnly Property ScreenDisplay As IScreenDisplay
    End Interface

    Public Interface IMap
        ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer
        Sub AddLayer(ByVal layer As ILayer)
        Sub DeleteLayer(ByVal layer As ILayer)
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet As ISelectionSet
        Sub Clear()
        Sub SelectFeatures(ByVal filter As IQueryFilter, ByVal method As esriSelectionResultEnum, ByVal justOne As Boolean)
        Sub Add(ByVal feature As IFeature)
    End Interface

    Public Interface IDisplayTable
        Function SearchDisplayTable(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean) As ICursor
    End Interface

    Public Interface IDataLayer2
        Sub Disconnect()
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    Public Interface ISimpleRenderer
        Inherits IFeatureRenderer
        Property Symbol As ISymbol
    End Interface

    Public Class SimpleRenderer
        Implements ISimpleRenderer
        Public Property Symbol As ISymbol Implements ISimpleRenderer.Symbol
    End Class

    Public Interface IGeoFeatureLayer
        Property Renderer As IFeatureRenderer
    End Interface

    Public Class TrackCancel
        Inherits CancelTracker
    End Class

    Public Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_layers As List(Of ILayer)
        Private m_index As Integer
        Public Sub New(ByVal layers As IEnumerable(Of ILayer))
            m_layers = layers.ToList()
        End Sub
        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_index >= m_layers.Count Then Return Nothing
            m_index += 1
            Return m_layers(m_index - 1)
        End Function
        Public Sub Reset() Implements IEnumLayer.Reset
            m_index = 0
        End Sub
    End Class

    ''' <summary>The focus map: its layers, and the active view that redraws them.</summary>
    Public Class Map
        Implements IMap, IActiveView
        Public ReadOnly LayerList As New List(Of ILayer)
        Private ReadOnly m_display As New ScreenDisplay
        ''' <summary>Raised when the map should be drawn again, or its layers changed.</summary>
        Public Event Changed As EventHandler

        ''' <summary>
        ''' Any UID that is not Nothing gives only the feature layers, whatever its Value, and
        ''' recursive is ignored. In ArcObjects, the UID's value names the interface the returned
        ''' layers must implement, and recursive decides whether layers inside group layers are
        ''' included.
        ''' </summary>
        Public ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                If uid Is Nothing Then Return New EnumLayer(LayerList)
                Return New EnumLayer(LayerList.Where(Function(l) TypeOf l Is IFeatureLayer))
            End Get
        End Property
        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer
            LayerList.Insert(0, layer)
            Refresh()
        End Sub
        Public Sub DeleteLayer(ByVal layer As ILayer) Implements IMap.DeleteLayer
            LayerList.Remove(layer)
            Refresh()
        End Sub
        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_display
            End Get
        End Property
        ''' <summary>The feature layer showing the given class, if any.</summary>
        Public Function LayerOf(ByVal name As String) As FeatureLayer
            Return LayerList.OfType(Of FeatureLayer)().FirstOrDefault(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>A row of a layer's class with the fields of its joined table, named [join name].[field].</summary>
    Public Class JoinedRow
        Implements IRow
        Private ReadOnly m_base As IRow
        Private ReadOnly m_join As IRow
        Private ReadOnly m_fields As ESRI.ArcGIS.Geodatabase.Fields
        Private ReadOnly m_baseCount As Integer

        Public Sub New(ByVal base As IRow, ByVal join As IRow, ByVal fields As ESRI.ArcGIS.Geodatabase.Fields, ByVal baseCount As Integer)
            m_base = base
            m_join = join
            m_fields = fields
            m_baseCount = baseCount
        End Sub
        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value
            Get
                If index < m_baseCount Then Return m_base.Value(index)
                Return If(m_join Is Nothing, DBNull.Value, m_join.Value(index - m_baseCount))
            End Get
            Set(ByVal value As Object)
                If index >= m_baseCount Then Throw New InvalidOperationException("A joined field cannot be changed.")
                m_base.Value(index) = value
            End Set
        End Property
        Public ReadOnly Property Fields As IFields Implements IRow.Fields
            Get
                Return m_fields
            End Get
        End Property
        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return m_base.OID
            End Get
        End Property
        Public Sub Store() Implements IRow.Store
            m_base.Store()
        End Sub
    End Class

    Public Class FeatureLayer
        Implements IFeatureLayer, IFeatureSelection, IGeoDataset, IDisplayTable, IDataLayer2, IGeoFeatureLayer
        Private m_class As FeatureClass
        Private m_selection As SelectionSet
        Public Property Name As String Implements ILayer.Name
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable
        Public Property Renderer As IFeatureRenderer Implements IGeoFeatureLayer.Renderer
        ''' <summary>The joined table and the key fields of a join made by AddJoin.</summary>
        Public Property JoinTable As FeatureClass
        Public Property JoinInField As String
        Public Property JoinField As String

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(ByVal value As IFeatureClass)
                m_class = CType(value, FeatureClass)
                m_selection = Nothing
            End Set
        End Property
        ''' <summary>
        ''' Gives the same file geodatabase text for any class that is set. ArcObjects reports the
        ''' kind of the actual data source, such as a shapefile.
        ''' </summary>
        Public ReadOnly Property DataSourceType As String Implements IFeatureLayer.DataSourceType
            Get
                Return If(m_class Is Nothing, "", "File Geodatabase Feature Class")
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_class.SpatialReference
            End Get
        End Property

        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_selection Is Nothing Then m_selection = New SelectionSet(m_class, New Integer() {})
                Return m_selection
            End Get
            Set(ByVal value As ISelectionSet)
                m_selection = CType(value, SelectionSet)
            End Set
        End Property
        ''' <summary>The selected features, or every feature when nothing is selected, as a tool reads a layer.</summary>
        Public Function ToolFeatures() As List(Of Feature)
            Dim sel = CType(SelectionSet, SelectionSet).Features()
            Return If(sel.Count > 0, sel, m_class.AllFeatures())
        End Function
        Public Sub Clear() Implements IFeatureSelection.Clear
            m_selection = Nothing
        End Sub
        Public Sub SelectFeatures(ByVal filter As IQueryFilter, ByVal method As esriSelectionResultEnum, ByVal justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            Dim ids = m_class.Query(filter).Select(Function(f) f.OID)
            If justOne Then ids = ids.Take(1)
            If method = esriSelectionResultEnum.esriSelectionResultNew Then Clear()
            CType(SelectionSet, SelectionSet).IDs.UnionWith(ids)
        End Sub
        Public Sub Add(ByVal feature As IFeature) Implements IFeatureSelection.Add
            CType(SelectionSet, SelectionSet).IDs.Add(feature.OID)
        End Sub
        ''' <summary>
        ''' Only drops the selection and leaves the feature class set. In ArcObjects, Disconnect
        ''' releases the layer's connection to its data source.
        ''' </summary>
        Public Sub Disconnect() Implements IDataLayer2.Disconnect
            m_selection = Nothing
        End Sub

        ''' <summary>The layer's rows, with the fields of the joined table when a join is made.</summary>
        Public Function SearchDisplayTable(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean) As ICursor Implements IDisplayTable.SearchDisplayTable
            ' recycling is ignored, so each fetched row is a separate object. In ArcObjects,
            ' passing True reuses one row object for every fetch.
            Dim rows = m_class.Query(queryFilter)
            If JoinTable Is Nothing Then Return New RowCursor(rows)
            ' The layer's own fields keep their plain names here. In a joined ArcMap layer they
            ' are qualified with their table name, just as the joined fields are.
            Dim fields As New ESRI.ArcGIS.Geodatabase.Fields
            For i = 0 To m_class.Fields.FieldCount - 1
                fields.List.Add(m_class.Fields.Field(i))
            Next
            For i = 0 To JoinTable.Fields.FieldCount - 1
                Dim f = JoinTable.Fields.Field(i)
                fields.List.Add(New Field(JoinTable.Name & "." & f.Name, f.Type))
            Next
            Dim keyIn = m_class.FindField(JoinInField), keyJoin = JoinTable.FindField(JoinField)
            Dim lookup = JoinTable.AllFeatures().Where(Function(j) Not IsDBNull(j.Value(keyJoin))).
                GroupBy(Function(j) j.Value(keyJoin).ToString()).ToDictionary(Function(g) g.Key, Function(g) g.First())
            Return New RowCursor(rows.Select(Function(r)
                                                 Dim key = r.Value(keyIn)
                                                 Dim match As Feature = Nothing
                                                 If Not IsDBNull(key) Then lookup.TryGetValue(key.ToString(), match)
                                                 Return CType(New JoinedRow(r, match, fields, m_class.Fields.FieldCount), IRow)
                                             End Function))
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.GeoDatabaseUI
    Public Interface ICalculator
        Property Cursor As ICursor
        Property Field As String
        Property PreExpression As String
        Property Expression As String
        Function Calculate() As Object
    End Interface

    ''' <summary>The field calculator: System.Data evaluates the bracketed expression over the cursor's rows.</summary>
    Public Class Calculator
        Implements ICalculator
        Public Property Cursor As ICursor Implements ICalculator.Cursor
        Public Property Field As String Implements ICalculator.Field
        Public Property PreExpression As String = "" Implements ICalculator.PreExpression
        Public Property Expression As String Implements ICalculator.Expression

        ''' <summary>Turns the one pre-logic form, Dim/If/Else/End If assigning the result, into IIF().</summary>
        Friend Shared Function PreLogic(ByVal pre As String, ByVal expression As String) As String
            If String.IsNullOrWhiteSpace(pre) Then Return expression
            Dim lines = pre.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Trim()).Where(Function(l) l <> "").ToList()
            Dim value = Function(line As String) line.Substring(line.IndexOf("="c) + 1).Trim()
            Dim ifLine = lines.First(Function(l) l.StartsWith("If ", StringComparison.OrdinalIgnoreCase))
            Dim condition = ifLine.Substring(3, ifLine.Length - 3 - " Then".Length).Trim()
            Dim assigns = lines.Where(Function(l) l.StartsWith(expression, StringComparison.OrdinalIgnoreCase) AndAlso l.Contains("=")).ToList()
            Return "IIF(" & condition & ", " & value(assigns(0)) & ", " & value(assigns(1)) & ")"
        End Function

        Public Function Calculate() As Object Implements ICalculator.Calculate
            Dim rows As New List(Of IRow)
            Dim r = Cursor.NextRow()
            While r IsNot Nothing
                rows.Add(r)
                r = Cursor.NextRow()
            End While
            If rows.Count = 0 Then Return Nothing
            Dim fields = rows(0).Fields
            Dim target = fields.FindField(Field)
            If target < 0 Then Throw New ArgumentException("Field not found: " & Field)
            Dim targetType = fields.Field(target).Type
            Dim results As New List(Of Object)
            If Expression.Length >= 2 AndAlso Expression.StartsWith("""") AndAlso Expression.EndsWith("""") Then
                Dim text = Expression.Substring(1, Expression.Length - 2)
                results.AddRange(rows.Select(Function(x) CObj(text)))
            Else
                ' Expressions are evaluated in System.Data DataColumn expression syntax, not in
                ' VBScript as in ArcMap. A bracketed field name works in both, but VBScript
                ' functions and operators that DataTable does not know fail here.
                Dim table As New DataTable
                Dim used As New List(Of Integer)
                For i = 0 To fields.FieldCount - 1
                    Dim f = fields.Field(i)
                    If f.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
                    Dim t = If(f.Type = esriFieldType.esriFieldTypeString, GetType(String), If(f.Type = esriFieldType.esriFieldTypeDouble, GetType(Double), GetType(Integer)))
                    table.Columns.Add(f.Name, t)
                    used.Add(i)
                Next
                For Each row In rows
                    table.Rows.Add(used.Select(Function(i) row.Value(i)).ToArray())
                Next
                Dim resultType = If(targetType = esriFieldType.esriFieldTypeString, GetType(String), GetType(Double))
                table.Columns.Add("CalculatedValue", resultType, PreLogic(PreExpression, Expression))
                results.AddRange(table.Rows.Cast(Of DataRow)().Select(Function(x) x("CalculatedValue")))
            End If
            For i = 0 To rows.Count - 1
                rows(i).Value(target) = results(i)
                rows(i).Store()
            Next
            Return Nothing
        End Function
    End Class

    Public Interface IExportOperation
        Sub ExportFeatureClass(ByVal inputDatasetName As IDatasetName, ByVal queryFilter As IQueryFilter, ByVal selectionSet As ISelectionSet, ByVal geometryDef As IGeometryDef, ByVal outputFeatureClassName As IFeatureClassName, ByVal hWnd As Integer)
    End Interface

    ''' <summary>Copies the selected features of a class into a new class named by the output name.</summary>
    Public Class ExportOperation
        Implements IExportOperation
        ''' <summary>
        ''' geometryDef and hWnd are not read, so the output always takes the source's shape type
        ''' and spatial reference. In ArcObjects, geometryDef defines the geometry of the output
        ''' class.
        ''' </summary>
        Public Sub ExportFeatureClass(ByVal inputDatasetName As IDatasetName, ByVal queryFilter As IQueryFilter, ByVal selectionSet As ISelectionSet, ByVal geometryDef As IGeometryDef, ByVal outputFeatureClassName As IFeatureClassName, ByVal hWnd As Integer) Implements IExportOperation.ExportFeatureClass
            Dim source = CType(Workspace.Open(inputDatasetName.WorkspaceName.PathName).OpenFeatureClass(inputDatasetName.Name), FeatureClass)
            Dim outName = CType(outputFeatureClassName, IDatasetName)
            Dim fields = Enumerable.Range(0, source.Fields.FieldCount).Select(Function(i) source.Fields.Field(i))
            Dim target = Workspace.Open(outName.WorkspaceName.PathName).CreateFeatureClass(outName.Name, source.ShapeType, source.SpatialReference, fields)
            Dim features = If(selectionSet Is Nothing, source.Query(queryFilter), CType(selectionSet, SelectionSet).Features())
            For Each f In features
                Dim values = Enumerable.Range(2, source.Fields.FieldCount - 2).ToDictionary(Function(i) source.Fields.Field(i).Name, Function(i) f.Value(i))
                target.AddFeature(f.ShapeCopy, values)
            Next
            target.Save()
        End Sub
    End Class
End Namespace
