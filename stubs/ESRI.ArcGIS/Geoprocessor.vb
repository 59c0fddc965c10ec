' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the geoprocessor and the tools the add-in
' runs. Execute runs a tool at once; each output class is added to the focus map as a layer named after it.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Geometries.Prepared
Imports NetTopologySuite.Operation.Distance
Imports NetTopologySuite.Operation.Union
Imports NTS = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geoprocessor
    ''' <summary>A geoprocessing tool: its parameters are properties, and Run computes its output.</summary>
    Public MustInherit Class GPProcess
        Friend MustOverride Sub Run(ByVal gp As Geoprocessor)

        Protected Shared ReadOnly Factory As New NTS.GeometryFactory()

        Protected Shared Function IsPath(ByVal value As Object) As Boolean
            Return TypeOf value Is String AndAlso CStr(value).IndexOfAny({"\"c, "/"c}) >= 0
        End Function

        ''' <summary>The workspace of a "&lt;gdb path&gt;\&lt;name&gt;" path, and the name.</summary>
        Private Shared Function SplitPath(ByVal value As Object, ByRef name As String) As Workspace
            Dim p = CStr(value)
            Dim i = p.LastIndexOfAny({"\"c, "/"c})
            name = p.Substring(i + 1)
            Return Workspace.Open(p.Substring(0, i))
        End Function

        ''' <summary>A layer given as a layer object or by its name in the focus map.</summary>
        Protected Shared Function InputLayer(ByVal value As Object) As FeatureLayer
            If TypeOf value Is FeatureLayer Then Return DirectCast(value, FeatureLayer)
            Dim layer = If(Geoprocessor.FocusMap Is Nothing, Nothing, Geoprocessor.FocusMap.LayerOf(CStr(value)))
            If layer Is Nothing Then Throw New ArgumentException("No layer named " & CStr(value) & " in the map.")
            Return layer
        End Function

        ''' <summary>The class of an input given as a layer object, a layer name or a path.</summary>
        Protected Shared Function InputClass(ByVal value As Object) As FeatureClass
            If Not IsPath(value) Then Return CType(InputLayer(value).FeatureClass, FeatureClass)
            Dim name As String = Nothing
            Return CType(SplitPath(value, name).OpenFeatureClass(name), FeatureClass)
        End Function

        ''' <summary>The features of an input: a layer's selection (all when none), or all of a class given by path.</summary>
        Protected Shared Function InputFeatures(ByVal value As Object) As List(Of Feature)
            If IsPath(value) Then Return InputClass(value).AllFeatures()
            Return InputLayer(value).ToolFeatures()
        End Function

        ''' <summary>The items of an "A;B" list, or the one object given.</summary>
        Protected Shared Function InputList(ByVal value As Object) As List(Of Object)
            If Not TypeOf value Is String Then Return New List(Of Object) From {value}
            Return CStr(value).Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").Cast(Of Object)().ToList()
        End Function

        ''' <summary>Creates the empty output class named by a path; the tool fills it and calls Finish.</summary>
        Protected Shared Function CreateOutput(ByVal path As Object, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference, ByVal fields As IEnumerable(Of IField)) As FeatureClass
            Dim name As String = Nothing
            Return SplitPath(path, name).CreateFeatureClass(name, shapeType, sr, fields)
        End Function

        ''' <summary>Writes an output class and adds it to the focus map as a layer named after it.</summary>
        Protected Shared Sub Finish(ByVal fc As FeatureClass)
            fc.Save()
            If Geoprocessor.FocusMap IsNot Nothing Then Geoprocessor.FocusMap.AddLayer(New FeatureLayer With {.Name = fc.Name, .FeatureClass = fc})
        End Sub

        ''' <summary>The fields of a class after OBJECTID and Shape.</summary>
        Protected Shared Function UserFields(ByVal fc As FeatureClass) As List(Of IField)
            Return Enumerable.Range(2, fc.Fields.FieldCount - 2).Select(Function(i) fc.Fields.Field(i)).ToList()
        End Function

        ''' <summary>A feature's values by field name, without OBJECTID and Shape.</summary>
        Protected Shared Function Values(ByVal f As Feature) As Dictionary(Of String, Object)
            Return Enumerable.Range(2, f.Fields.FieldCount - 2).ToDictionary(Function(i) f.Fields.Field(i).Name, Function(i) f.Value(i))
        End Function

        ''' <summary>A feature's shape as an NTS geometry in the given spatial reference.</summary>
        Protected Shared Function Nts(ByVal f As Feature, ByVal sr As ISpatialReference) As NTS.Geometry
            Dim g = CType(f.ShapeCopy, GeometryBase)
            If g Is Nothing Then Return Factory.CreateGeometryCollection()
            g.Project(sr)
            Return g.ToNts()
        End Function

        ''' <summary>The features grouped by the value of a case field (null values left out), or one group when none is named.</summary>
        Protected Shared Function CaseGroups(ByVal fc As FeatureClass, ByVal features As List(Of Feature), ByVal caseField As Object, ByRef field As IField) As IEnumerable(Of IGrouping(Of Object, Feature))
            Dim name = If(caseField Is Nothing, "", CStr(caseField))
            Dim k = If(name = "", -1, fc.FindField(name))
            If name <> "" AndAlso k < 0 Then Throw New ArgumentException("Case field not found: " & name)
            field = If(k < 0, Nothing, fc.Fields.Field(k))
            Return features.Where(Function(f) k < 0 OrElse Not IsDBNull(f.Value(k))).GroupBy(Function(f) If(k < 0, CObj(""), f.Value(k)))
        End Function
    End Class

    Public Class Geoprocessor
        ''' <summary>The map that inputs given by layer name come from and outputs are added to; the host sets it.</summary>
        Public Shared Property FocusMap As Map

        Public Function Execute(ByVal process As GPProcess, ByVal trackCancel As ITrackCancel) As Object
            process.Run(Me)
            Return Nothing
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.AnalysisTools
    ''' <summary>Writes into the input class, for every feature, the nearest other feature of the near class and the distance to it.</summary>
    Public Class Near
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property near_features As Object
        Public Property location As Object
        Public Property angle As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(in_features), nc = InputClass(near_features)
            For Each name In {"NEAR_FID", "NEAR_DIST", "NEAR_X", "NEAR_Y", "NEAR_ANGLE"}
                If fc.FindField(name) < 0 Then fc.AddField(New Field(name, If(name = "NEAR_FID", esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)))
            Next
            Dim iFid = fc.FindField("NEAR_FID"), iDist = fc.FindField("NEAR_DIST"), iX = fc.FindField("NEAR_X"), iY = fc.FindField("NEAR_Y"), iAngle = fc.FindField("NEAR_ANGLE")
            Dim near = InputFeatures(near_features)
            Dim shapes = near.Select(Function(n) Nts(n, fc.SpatialReference)).ToList()
            For Each f In InputFeatures(in_features)
                Dim g = Nts(f, fc.SpatialReference)
                Dim best = -1, dist = Double.MaxValue
                For i = 0 To near.Count - 1
                    If nc Is fc AndAlso near(i).OID = f.OID Then Continue For
                    If best >= 0 AndAlso shapes(i).EnvelopeInternal.Distance(g.EnvelopeInternal) >= dist Then Continue For
                    Dim d = g.Distance(shapes(i))
                    If d < dist Then best = i : dist = d
                Next
                If best < 0 Then
                    f.Value(iFid) = -1 : f.Value(iDist) = -1.0 : f.Value(iX) = -1.0 : f.Value(iY) = -1.0 : f.Value(iAngle) = 0.0
                    Continue For
                End If
                Dim pts = DistanceOp.NearestPoints(g, shapes(best))
                f.Value(iFid) = near(best).OID
                f.Value(iDist) = dist
                f.Value(iX) = pts(1).X
                f.Value(iY) = pts(1).Y
                f.Value(iAngle) = Math.Atan2(pts(1).Y - pts(0).Y, pts(1).X - pts(0).X) * 180 / Math.PI
            Next
            fc.Save()
        End Sub
    End Class

    ''' <summary>The points where the lines of one layer cross each other, one point feature each.</summary>
    Public Class Intersect
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Public Property output_type As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            If Not String.Equals(CStr(output_type), "POINT", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Only the POINT output type is done here.")
            Dim fc = InputClass(in_features)
            Dim shapes = InputFeatures(in_features).Select(Function(f) Nts(f, fc.SpatialReference)).ToList()
            Dim out = CreateOutput(out_feature_class, esriGeometryType.esriGeometryPoint, fc.SpatialReference, New IField() {})
            For i = 0 To shapes.Count - 1
                For j = i + 1 To shapes.Count - 1
                    If Not shapes(i).EnvelopeInternal.Intersects(shapes(j).EnvelopeInternal) Then Continue For
                    Dim x = shapes(i).Intersection(shapes(j))
                    For k = 0 To x.NumGeometries - 1
                        Dim p = x.GetGeometryN(k)
                        If TypeOf p Is NTS.Point AndAlso Not p.IsEmpty Then out.AddFeature(GeometryBase.FromNts(p, fc.SpatialReference, esriGeometryType.esriGeometryPoint), Nothing)
                    Next
                Next
            Next
            Finish(out)
        End Sub
    End Class

    ''' <summary>One to many, keep all, intersect: a row per target and intersecting join feature, with the fields of both.</summary>
    Public Class SpatialJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property target_features As Object
        Public Property join_features As Object
        Public Property out_feature_class As Object
        Public Property join_operation As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim tc = InputClass(target_features), jc = InputClass(join_features)
            Dim joinFields = UserFields(jc).Where(Function(f) tc.FindField(f.Name) < 0).ToList()
            Dim out = CreateOutput(out_feature_class, tc.ShapeType, tc.SpatialReference, UserFields(tc).Concat(joinFields))
            Dim joins = InputFeatures(join_features).Select(Function(j) Tuple.Create(j, PreparedGeometryFactory.Prepare(Nts(j, tc.SpatialReference)))).ToList()
            For Each t In InputFeatures(target_features)
                Dim g = Nts(t, tc.SpatialReference)
                Dim hits = joins.Where(Function(j) j.Item2.Intersects(g)).ToList()
                If hits.Count = 0 Then out.AddFeature(t.ShapeCopy, Values(t))
                For Each j In hits
                    Dim row = Values(t)
                    For Each f In joinFields
                        row(f.Name) = j.Item1.Value(jc.FindField(f.Name))
                    Next
                    out.AddFeature(t.ShapeCopy, row)
                Next
            Next
            Finish(out)
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataManagementTools
    ''' <summary>Adds the features of the inputs to the target's class, field values matched by name.</summary>
    Public Class Append
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property inputs As Object
        Public Property target As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim tc = InputClass(target)
            For Each item In InputList(inputs)
                For Each f In InputFeatures(item)
                    tc.AddFeature(f.ShapeCopy, Values(f))
                Next
            Next
            tc.Save()
        End Sub
    End Class

    ''' <summary>Deletes the selected features of a layer (all when none is selected) and clears its selection.</summary>
    Public Class DeleteFeatures
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            InputClass(in_features).DeleteFeatures(InputFeatures(in_features).Select(Function(f) f.OID).ToList())
            If Not IsPath(in_features) Then InputLayer(in_features).Clear()
        End Sub
    End Class

    ''' <summary>Joins the class of join_table to the layer on the key fields; the layer's display table then shows it.</summary>
    Public Class AddJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_layer_or_view As Object
        Public Property join_table As Object
        Public Property in_field As Object
        Public Property join_field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim layer = InputLayer(in_layer_or_view)
            layer.JoinTable = InputClass(join_table)
            layer.JoinInField = CStr(in_field)
            layer.JoinField = CStr(join_field)
        End Sub
    End Class

    Public Class RemoveJoin
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_layer_or_view As Object
        Public Property join_name As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim layer = InputLayer(in_layer_or_view)
            layer.JoinTable = Nothing
            layer.JoinInField = Nothing
            layer.JoinField = Nothing
        End Sub
    End Class

    ''' <summary>An empty class with OBJECTID and Shape in the given workspace.</summary>
    Public Class CreateFeatureclass
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property out_path As Object
        Public Property out_name As Object
        Public Property geometry_type As Object
        Public Property spatial_reference As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim ws = If(TypeOf out_path Is Workspace, DirectCast(out_path, Workspace), Workspace.Open(CStr(out_path)))
            Dim kind As esriGeometryType
            Select Case UCase(CStr(geometry_type))
                Case "POINT" : kind = esriGeometryType.esriGeometryPoint
                Case "POLYLINE" : kind = esriGeometryType.esriGeometryPolyline
                Case "POLYGON" : kind = esriGeometryType.esriGeometryPolygon
                Case Else : Throw New NotSupportedException("Geometry type " & CStr(geometry_type))
            End Select
            Finish(ws.CreateFeatureClass(CStr(out_name), kind, CType(spatial_reference, ISpatialReference), New IField() {}))
        End Sub
    End Class

    ''' <summary>A feature for every part of every input feature, with its values.</summary>
    Public Class MultipartToSinglepart
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(in_features)
            Dim out = CreateOutput(out_feature_class, fc.ShapeType, fc.SpatialReference, UserFields(fc))
            For Each f In InputFeatures(in_features)
                Dim g = Nts(f, fc.SpatialReference)
                For i = 0 To g.NumGeometries - 1
                    out.AddFeature(GeometryBase.FromNts(g.GetGeometryN(i), fc.SpatialReference, fc.ShapeType), Values(f))
                Next
            Next
            Finish(out)
        End Sub
    End Class

    ''' <summary>The union of the input features per combination of the dissolve fields (all in one without them),
    ''' as one multipart feature or one feature per part.</summary>
    Public Class Dissolve
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property in_features As Object
        Public Property out_feature_class As Object
        Public Property dissolve_field As Object
        Public Property multi_part As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(in_features)
            Dim keys = InputList(If(dissolve_field, "")).Select(Function(n) fc.FindField(CStr(n))).ToList()
            If keys.Contains(-1) Then Throw New ArgumentException("Dissolve field not found: " & CStr(dissolve_field))
            Dim multi = Not String.Equals(CStr(multi_part), "False", StringComparison.OrdinalIgnoreCase)
            Dim out = CreateOutput(out_feature_class, fc.ShapeType, fc.SpatialReference, keys.Select(Function(k) fc.Fields.Field(k)))
            For Each grp In InputFeatures(in_features).GroupBy(Function(f) String.Join(vbTab, keys.Select(Function(k) Convert.ToString(f.Value(k), Globalization.CultureInfo.InvariantCulture))))
                Dim union = UnaryUnionOp.Union(grp.Select(Function(f) Nts(f, fc.SpatialReference)).ToList())
                Dim row = keys.ToDictionary(Function(k) fc.Fields.Field(k).Name, Function(k) grp.First().Value(k))
                Dim parts = If(multi, {union}, Enumerable.Range(0, union.NumGeometries).Select(Function(i) union.GetGeometryN(i)))
                For Each p In parts
                    out.AddFeature(GeometryBase.FromNts(p, fc.SpatialReference, fc.ShapeType), row)
                Next
            Next
            Finish(out)
        End Sub
    End Class

    ''' <summary>The features of the listed inputs in one new class with the fields of the first input.</summary>
    Public Class Merge
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property inputs As Object
        Public Property output As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim items = InputList(inputs)
            Dim first = InputClass(items(0))
            Dim out = CreateOutput(output, first.ShapeType, first.SpatialReference, UserFields(first))
            For Each item In items
                For Each f In InputFeatures(item)
                    out.AddFeature(f.ShapeCopy, Values(f))
                Next
            Next
            Finish(out)
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.SpatialStatisticsTools
    ''' <summary>One point per distinct location of the input, with ICOUNT the number of input points there.</summary>
    Public Class CollectEvents
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Incident_Features As Object
        Public Property Output_Weighted_Point_Feature_Class As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(Input_Incident_Features)
            Dim out = CreateOutput(Output_Weighted_Point_Feature_Class, esriGeometryType.esriGeometryPoint, fc.SpatialReference, {New Field("ICOUNT", esriFieldType.esriFieldTypeInteger)})
            For Each grp In InputFeatures(Input_Incident_Features).GroupBy(Function(f)
                                                                                 Dim c = Nts(f, fc.SpatialReference).Coordinate
                                                                                 Return Tuple.Create(c.X, c.Y)
                                                                             End Function)
                Dim p = Factory.CreatePoint(New NTS.Coordinate(grp.Key.Item1, grp.Key.Item2))
                out.AddFeature(GeometryBase.FromNts(p, fc.SpatialReference, esriGeometryType.esriGeometryPoint), New Dictionary(Of String, Object) From {{"ICOUNT", grp.Count()}})
            Next
            Finish(out)
        End Sub
    End Class

    ''' <summary>One point per case value at the mean of the features' centres, with XCoord, YCoord and the case field.</summary>
    Public Class MeanCenter
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Feature_Class As Object
        Public Property Output_Feature_Class As Object
        Public Property Case_Field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(Input_Feature_Class)
            Dim caseField As IField = Nothing
            Dim groups = CaseGroups(fc, InputFeatures(Input_Feature_Class), Case_Field, caseField)
            Dim fields As New List(Of IField) From {New Field("XCoord", esriFieldType.esriFieldTypeDouble), New Field("YCoord", esriFieldType.esriFieldTypeDouble)}
            If caseField IsNot Nothing Then fields.Add(caseField)
            Dim out = CreateOutput(Output_Feature_Class, esriGeometryType.esriGeometryPoint, fc.SpatialReference, fields)
            For Each grp In groups
                Dim pts = grp.Select(Function(f) Nts(f, fc.SpatialReference).Centroid.Coordinate).ToList()
                Dim mx = pts.Average(Function(c) c.X), my = pts.Average(Function(c) c.Y)
                Dim row As New Dictionary(Of String, Object) From {{"XCoord", mx}, {"YCoord", my}}
                If caseField IsNot Nothing Then row(caseField.Name) = grp.Key
                out.AddFeature(GeometryBase.FromNts(Factory.CreatePoint(New NTS.Coordinate(mx, my)), fc.SpatialReference, esriGeometryType.esriGeometryPoint), row)
            Next
            Finish(out)
        End Sub
    End Class

    ''' <summary>One standard deviational ellipse per case value (groups of fewer than two features are left out).
    ''' Rotation is the bearing of the ellipse's Y axis, clockwise from north in [0, 180), chosen as the direction
    ''' of greatest spread; YStdDist and XStdDist are the standard distances along that axis and across it, each
    ''' sqrt(2 * sum(d^2) / n), times 1, 2 or 3 for the ellipse size; they are the semi-axes of the polygon.</summary>
    Public Class DirectionalDistribution
        Inherits ESRI.ArcGIS.Geoprocessor.GPProcess
        Public Property Input_Feature_Class As Object
        Public Property Output_Ellipse_Feature_Class As Object
        Public Property Ellipse_Size As Object
        Public Property Case_Field As Object
        Friend Overrides Sub Run(ByVal gp As ESRI.ArcGIS.Geoprocessor.Geoprocessor)
            Dim fc = InputClass(Input_Feature_Class)
            Dim size = Math.Max(1, Val(If(Ellipse_Size, "")))
            Dim caseField As IField = Nothing
            Dim groups = CaseGroups(fc, InputFeatures(Input_Feature_Class), Case_Field, caseField)
            Dim fields = {"CenterX", "CenterY", "XStdDist", "YStdDist", "Rotation"}.Select(Function(n) CType(New Field(n, esriFieldType.esriFieldTypeDouble), IField)).ToList()
            If caseField IsNot Nothing Then fields.Add(caseField)
            Dim out = CreateOutput(Output_Ellipse_Feature_Class, esriGeometryType.esriGeometryPolygon, fc.SpatialReference, fields)
            For Each grp In groups
                Dim pts = grp.Select(Function(f) Nts(f, fc.SpatialReference).Centroid.Coordinate).ToList()
                Dim n = pts.Count
                If n < 2 Then Continue For
                Dim mx = pts.Average(Function(c) c.X), my = pts.Average(Function(c) c.Y)
                Dim sxx = pts.Sum(Function(c) (c.X - mx) ^ 2), syy = pts.Sum(Function(c) (c.Y - my) ^ 2), sxy = pts.Sum(Function(c) (c.X - mx) * (c.Y - my))
                ' The major axis lies at 0.5 * atan2(2 sxy, sxx - syy) counter-clockwise from east; as a bearing that is 90 degrees less.
                Dim rotation = 90 - Math.Atan2(2 * sxy, sxx - syy) * 90 / Math.PI
                rotation = (rotation + 180) Mod 180
                Dim s = Math.Sin(rotation * Math.PI / 180), c0 = Math.Cos(rotation * Math.PI / 180)
                Dim sdX = size * Math.Sqrt(2 * pts.Sum(Function(c) ((c.X - mx) * c0 - (c.Y - my) * s) ^ 2) / n)
                Dim sdY = size * Math.Sqrt(2 * pts.Sum(Function(c) ((c.X - mx) * s + (c.Y - my) * c0) ^ 2) / n)
                Dim ring = Enumerable.Range(0, 73).Select(Function(i)
                                                              Dim t = 2 * Math.PI * (i Mod 72) / 72
                                                              Dim u = sdX * Math.Cos(t), v = sdY * Math.Sin(t)
                                                              Return New NTS.Coordinate(mx + u * c0 + v * s, my - u * s + v * c0)
                                                          End Function).ToArray()
                Dim row As New Dictionary(Of String, Object) From {{"CenterX", mx}, {"CenterY", my}, {"XStdDist", sdX}, {"YStdDist", sdY}, {"Rotation", rotation}}
                If caseField IsNot Nothing Then row(caseField.Name) = grp.Key
                out.AddFeature(GeometryBase.FromNts(Factory.CreatePolygon(ring), fc.SpatialReference, esriGeometryType.esriGeometryPolygon), row)
            Next
            Finish(out)
        End Sub
    End Class
End Namespace
