' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the geometry types the add-in calls.
' NetTopologySuite does the geometric work; the spatial references are a geographic system on a sphere or
' spheroid and an equidistant cylindrical projection in metres over it.
Imports ESRI.ArcGIS.esriSystem
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>
    ''' Keeps shapes as plain coordinates and hands the geometric work to NetTopologySuite. A point
    ''' holds one X/Y pair, which is NaN when the point is empty. Polylines and polygons hold a list
    ''' of parts; ToNts rebuilds an NTS geometry from them on every call, and SetNts writes one
    ''' back. FromNts picks the wrapper class from the requested geometry type, turns any type it
    ''' does not know into a polygon, and is what Clone and Buffer go through. Project rewrites the
    ''' coordinates of a copy through SpatialReferences.Transform, which converts to longitude and
    ''' latitude and reprojects when the target is projected. It skips that step when either
    ''' reference is missing or when both print the same WKT, and a change of spheroid between two
    ''' geographic systems moves no coordinate.
    ''' </summary>
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryAny = 7
    End Enum

    Public Enum esriSpatialRelationEnum
        esriSpatialRelationIntersection = 1
    End Enum

    Public Interface IGeometry
        Property SpatialReference As ISpatialReference
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property IsEmpty As Boolean
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface ITopologicalOperator
        Function Buffer(ByVal distance As Double) As IGeometry
    End Interface

    Public Interface IArea
        ReadOnly Property Area As Double
    End Interface

    Public Interface IPointCollection
        Sub AddPoint(ByVal inPoint As IPoint)
        ReadOnly Property Point(ByVal i As Integer) As IPoint
        ReadOnly Property PointCount As Integer
        Sub AddPointCollection(ByVal newPoints As IPointCollection)
    End Interface

    Public Interface IPointCollection4
        Sub AddPoint(ByVal inPoint As IPoint)
        ReadOnly Property PointCount As Integer
    End Interface

    Public Interface IPolygon
        Inherits IGeometry
        Sub Close()
    End Interface

    Public Interface IPolyline4
        Inherits IGeometry
        Property FromPoint As IPoint
        Property ToPoint As IPoint
    End Interface

    Public Interface ISpatialReference
        ReadOnly Property Name As String
    End Interface

    Public Interface ISpheroid
        ReadOnly Property SemiMajorAxis As Double
        ReadOnly Property SemiMinorAxis As Double
    End Interface

    Public Interface IDatum
        ReadOnly Property Spheroid As ISpheroid
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property Datum As IDatum
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem
    End Interface

    ''' <summary>A sphere or spheroid, also serving as its own datum.</summary>
    Public Class Spheroid
        Implements ISpheroid, IDatum
        Private ReadOnly m_a, m_b As Double
        Public Sub New(ByVal semiMajor As Double, ByVal inverseFlattening As Double)
            m_a = semiMajor
            m_b = If(inverseFlattening = 0, semiMajor, semiMajor * (1 - 1 / inverseFlattening))
        End Sub
        Public ReadOnly Property SemiMajorAxis As Double Implements ISpheroid.SemiMajorAxis
            Get
                Return m_a
            End Get
        End Property
        Public ReadOnly Property SemiMinorAxis As Double Implements ISpheroid.SemiMinorAxis
            Get
                Return m_b
            End Get
        End Property
        Private ReadOnly Property Spheroid As ISpheroid Implements IDatum.Spheroid
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class GeographicCoordinateSystem
        Implements IGeographicCoordinateSystem, IClone
        Private ReadOnly m_name As String
        Private ReadOnly m_spheroid As Spheroid
        Friend ReadOnly InverseFlattening As Double
        Public Sub New(ByVal name As String, ByVal semiMajor As Double, ByVal inverseFlattening As Double)
            m_name = name
            Me.InverseFlattening = inverseFlattening
            m_spheroid = New Spheroid(semiMajor, inverseFlattening)
        End Sub
        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property Datum As IDatum Implements IGeographicCoordinateSystem.Datum
            Get
                Return m_spheroid
            End Get
        End Property
        Public Function Clone() As Object Implements IClone.Clone
            Return New GeographicCoordinateSystem(m_name, m_spheroid.SemiMajorAxis, InverseFlattening)
        End Function
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture,
                "GEOGCS[""{0}"",DATUM[""D_{0}"",SPHEROID[""{0}"",{1},{2}]],PRIMEM[""Reference_Meridian"",0.0],UNIT[""Degree"",0.0174532925199433]]",
                m_name, m_spheroid.SemiMajorAxis, InverseFlattening)
        End Function
    End Class

    ''' <summary>Equidistant cylindrical projection in metres on the sphere of the semi-major axis.</summary>
    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem, IClone
        Private ReadOnly m_name As String
        Private ReadOnly m_gcs As GeographicCoordinateSystem
        Friend ReadOnly CentralMeridian, StandardParallel As Double
        Public Sub New(ByVal name As String, ByVal gcs As GeographicCoordinateSystem, ByVal centralMeridian As Double, ByVal standardParallel As Double)
            m_name = name
            m_gcs = gcs
            Me.CentralMeridian = centralMeridian
            Me.StandardParallel = standardParallel
        End Sub
        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Return m_gcs
            End Get
        End Property
        Private ReadOnly Property R As Double
            Get
                Return m_gcs.Datum.Spheroid.SemiMajorAxis
            End Get
        End Property
        Friend Function Forward(ByVal lon As Double, ByVal lat As Double) As Coordinate
            Dim k = Math.PI / 180
            Return New Coordinate(R * (lon - CentralMeridian) * k * Math.Cos(StandardParallel * k), R * lat * k)
        End Function
        Friend Function Inverse(ByVal x As Double, ByVal y As Double) As Coordinate
            Dim k = Math.PI / 180
            Return New Coordinate(x / (R * Math.Cos(StandardParallel * k)) / k + CentralMeridian, y / R / k)
        End Function
        Public Function Clone() As Object Implements IClone.Clone
            Return New ProjectedCoordinateSystem(m_name, CType(m_gcs.Clone(), GeographicCoordinateSystem), CentralMeridian, StandardParallel)
        End Function
        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture,
                "PROJCS[""{0}"",{1},PROJECTION[""Equidistant_Cylindrical""],PARAMETER[""False_Easting"",0.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",{2}],PARAMETER[""Standard_Parallel_1"",{3}],UNIT[""Meter"",1.0]]",
                m_name, m_gcs, CentralMeridian, StandardParallel)
        End Function
    End Class

    ''' <summary>Reads and writes spatial references as the WKT that the geodatabase files hold.</summary>
    Public Module SpatialReferences
        Private Function Quoted(ByVal wkt As String, ByVal key As String) As String
            Dim m = Text.RegularExpressions.Regex.Match(wkt, key & "\[""([^""]*)""")
            Return If(m.Success, m.Groups(1).Value, "")
        End Function
        Private Function Number(ByVal wkt As String, ByVal pattern As String, ByVal fallback As Double) As Double
            Dim m = Text.RegularExpressions.Regex.Match(wkt, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return If(m.Success, Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), fallback)
        End Function
        Public Function FromWkt(ByVal wkt As String) As ISpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then Return Nothing
            Dim sph = Text.RegularExpressions.Regex.Match(wkt, "SPHEROID\[""[^""]*"",([-0-9.eE+]+),([-0-9.eE+]+)\]")
            Dim gcs As New GeographicCoordinateSystem(Quoted(wkt, "GEOGCS"),
                Double.Parse(sph.Groups(1).Value, Globalization.CultureInfo.InvariantCulture),
                Double.Parse(sph.Groups(2).Value, Globalization.CultureInfo.InvariantCulture))
            If Not wkt.StartsWith("PROJCS") Then Return gcs
            Return New ProjectedCoordinateSystem(Quoted(wkt, "PROJCS"), gcs,
                Number(wkt, "Central_Meridian"",([-0-9.eE+]+)", 0), Number(wkt, "Standard_Parallel_1"",([-0-9.eE+]+)", 0))
        End Function

        ''' <summary>Moves a coordinate from one reference to another through longitude and latitude.</summary>
        Friend Function Transform(ByVal c As Coordinate, ByVal source As ISpatialReference, ByVal target As ISpatialReference) As Coordinate
            Dim lonlat = c
            If TypeOf source Is ProjectedCoordinateSystem Then lonlat = DirectCast(source, ProjectedCoordinateSystem).Inverse(c.X, c.Y)
            If TypeOf target Is ProjectedCoordinateSystem Then Return DirectCast(target, ProjectedCoordinateSystem).Forward(lonlat.X, lonlat.Y)
            Return New Coordinate(lonlat.X, lonlat.Y)
        End Function
    End Module

    ''' <summary>Common ground of the geometry classes: the spatial reference and the NTS conversion.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone
        Protected Shared ReadOnly Factory As New GeometryFactory()
        Private m_sr As ISpatialReference

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal value As ISpatialReference)
                m_sr = value
            End Set
        End Property
        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return ToNts().IsEmpty
            End Get
        End Property

        ''' <summary>A geometry with no spatial reference takes the new one without moving.</summary>
        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            If m_sr IsNot Nothing AndAlso newReferenceSystem IsNot Nothing AndAlso Not Same(m_sr, newReferenceSystem) Then
                Dim src = m_sr
                Dim g = ToNts().Copy()
                g.Apply(New CoordinateFilter(Function(c) SpatialReferences.Transform(c, src, newReferenceSystem)))
                SetNts(g)
            End If
            m_sr = newReferenceSystem
        End Sub

        Friend Shared Function Same(ByVal a As ISpatialReference, ByVal b As ISpatialReference) As Boolean
            If a Is b Then Return True
            If a Is Nothing OrElse b Is Nothing Then Return False
            Return a.ToString() = b.ToString()
        End Function

        Public MustOverride Function ToNts() As NetTopologySuite.Geometries.Geometry
        Friend MustOverride Sub SetNts(ByVal g As NetTopologySuite.Geometries.Geometry)

        Public Function Clone() As Object Implements IClone.Clone
            Dim copy = FromNts(ToNts().Copy(), m_sr, GeometryType)
            Return copy
        End Function

        Public Function ToWkt() As String
            Return New WKTWriter().Write(ToNts())
        End Function

        ''' <summary>Wraps an NTS geometry in the stand-in class of the given shape type.</summary>
        Public Shared Function FromNts(ByVal g As NetTopologySuite.Geometries.Geometry, ByVal sr As ISpatialReference, ByVal kind As esriGeometryType) As GeometryBase
            Dim result As GeometryBase
            Select Case kind
                Case esriGeometryType.esriGeometryPoint
                    result = New Point()
                Case esriGeometryType.esriGeometryPolyline
                    result = New Polyline()
                Case Else
                    result = New Polygon()
            End Select
            result.SetNts(g)
            result.m_sr = sr
            Return result
        End Function

        Public Shared Function FromWkt(ByVal wkt As String, ByVal sr As ISpatialReference, ByVal kind As esriGeometryType) As GeometryBase
            Return FromNts(New WKTReader().Read(wkt), sr, kind)
        End Function

        Private Class CoordinateFilter
            Implements ICoordinateSequenceFilter
            Private ReadOnly m_f As Func(Of Coordinate, Coordinate)
            Public Sub New(ByVal f As Func(Of Coordinate, Coordinate))
                m_f = f
            End Sub
            Public Sub Filter(ByVal seq As CoordinateSequence, ByVal i As Integer) Implements ICoordinateSequenceFilter.Filter
                Dim c = m_f(New Coordinate(seq.GetX(i), seq.GetY(i)))
                seq.SetX(i, c.X)
                seq.SetY(i, c.Y)
            End Sub
            Public ReadOnly Property Done As Boolean Implements ICoordinateSequenceFilter.Done
                Get
                    Return False
                End Get
            End Property
            Public ReadOnly Property GeometryChanged As Boolean Implements ICoordinateSequenceFilter.GeometryChanged
                Get
                    Return True
                End Get
            End Property
        End Class
    End Class

    Public Class Point
        Inherits GeometryBase
        Implements IPoint, ITopologicalOperator
        Private m_x As Double = Double.NaN, m_y As Double = Double.NaN

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property
        Public Property X As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(ByVal value As Double)
                m_x = value
            End Set
        End Property
        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(ByVal value As Double)
                m_y = value
            End Set
        End Property
        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_x = X
            m_y = Y
        End Sub
        Public Function Buffer(ByVal distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return FromNts(ToNts().Buffer(distance), SpatialReference, esriGeometryType.esriGeometryPolygon)
        End Function
        Public Overrides Function ToNts() As NetTopologySuite.Geometries.Geometry
            If Double.IsNaN(m_x) Then Return Factory.CreatePoint()
            Return Factory.CreatePoint(New Coordinate(m_x, m_y))
        End Function
        Friend Overrides Sub SetNts(ByVal g As NetTopologySuite.Geometries.Geometry)
            If g.IsEmpty Then
                m_x = Double.NaN : m_y = Double.NaN
            Else
                m_x = g.Coordinate.X : m_y = g.Coordinate.Y
            End If
        End Sub
    End Class

    ''' <summary>Polylines and polygons: a list of parts, each a list of vertices.</summary>
    Public MustInherit Class PathGeometry
        Inherits GeometryBase
        Implements IPointCollection, IPointCollection4
        Protected Parts As New List(Of List(Of Coordinate))

        Public Sub AddPoint(ByVal inPoint As IPoint) Implements IPointCollection.AddPoint, IPointCollection4.AddPoint
            If Parts.Count = 0 Then Parts.Add(New List(Of Coordinate))
            Parts(Parts.Count - 1).Add(New Coordinate(inPoint.X, inPoint.Y))
        End Sub
        Public ReadOnly Property Point(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                For Each part In Parts
                    If i < part.Count Then
                        Dim p As New ESRI.ArcGIS.Geometry.Point()
                        p.PutCoords(part(i).X, part(i).Y)
                        p.SpatialReference = SpatialReference
                        Return p
                    End If
                    i -= part.Count
                Next
                Throw New ArgumentOutOfRangeException(NameOf(i))
            End Get
        End Property
        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount, IPointCollection4.PointCount
            Get
                Return Parts.Sum(Function(p) p.Count)
            End Get
        End Property
        Public Sub AddPointCollection(ByVal newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            For i = 0 To newPoints.PointCount - 1
                AddPoint(newPoints.Point(i))
            Next
        End Sub
        Friend Overrides Sub SetNts(ByVal g As NetTopologySuite.Geometries.Geometry)
            Parts.Clear()
            For i = 0 To g.NumGeometries - 1
                Dim part = g.GetGeometryN(i)
                If TypeOf part Is NetTopologySuite.Geometries.Polygon Then
                    Dim poly = DirectCast(part, NetTopologySuite.Geometries.Polygon)
                    Parts.Add(poly.ExteriorRing.Coordinates.ToList())
                    For Each hole In poly.InteriorRings
                        Parts.Add(hole.Coordinates.ToList())
                    Next
                ElseIf Not part.IsEmpty Then
                    Parts.Add(part.Coordinates.ToList())
                End If
            Next
        End Sub
    End Class

    Public Class Polyline
        Inherits PathGeometry
        Implements IPolyline4

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property
        Public Property FromPoint As IPoint Implements IPolyline4.FromPoint
            Get
                Return Point(0)
            End Get
            Set(ByVal value As IPoint)
                If Parts.Count = 0 Then Parts.Add(New List(Of Coordinate))
                Dim c As New Coordinate(value.X, value.Y)
                If Parts(0).Count = 0 Then Parts(0).Add(c) Else Parts(0)(0) = c
            End Set
        End Property
        Public Property ToPoint As IPoint Implements IPolyline4.ToPoint
            Get
                Return Point(PointCount - 1)
            End Get
            Set(ByVal value As IPoint)
                If Parts.Count = 0 Then Parts.Add(New List(Of Coordinate))
                Dim last = Parts(Parts.Count - 1)
                Dim c As New Coordinate(value.X, value.Y)
                If last.Count < 2 Then last.Add(c) Else last(last.Count - 1) = c
            End Set
        End Property
        Public Overrides Function ToNts() As NetTopologySuite.Geometries.Geometry
            Dim lines = Parts.Where(Function(p) p.Count >= 2 AndAlso Not Double.IsNaN(p(0).X) AndAlso Not Double.IsNaN(p(p.Count - 1).X)).
                Select(Function(p) Factory.CreateLineString(p.ToArray())).ToArray()
            If lines.Length = 1 Then Return lines(0)
            Return Factory.CreateMultiLineString(lines)
        End Function
    End Class

    Public Class Polygon
        Inherits PathGeometry
        Implements IPolygon, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property
        ''' <summary>Joins the last vertex of each ring back to its first.</summary>
        Public Sub Close() Implements IPolygon.Close
            For Each ring In Parts
                If ring.Count > 0 AndAlso Not ring(0).Equals2D(ring(ring.Count - 1)) Then ring.Add(ring(0).Copy())
            Next
        End Sub
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return ToNts().Area
            End Get
        End Property
        ''' <summary>Rings inside another ring are its holes; every other ring is an outer ring.</summary>
        Public Overrides Function ToNts() As NetTopologySuite.Geometries.Geometry
            Dim rings As New List(Of LinearRing)
            For Each part In Parts
                If part.Count < 3 Then Continue For
                Dim pts = part.ToList()
                If Not pts(0).Equals2D(pts(pts.Count - 1)) Then pts.Add(pts(0).Copy())
                If pts.Count >= 4 Then rings.Add(Factory.CreateLinearRing(pts.ToArray()))
            Next
            Dim shells As New List(Of LinearRing), holes As New List(Of LinearRing)
            ' In ArcObjects a ring's role comes from its orientation, clockwise for outer rings
            ' and counter-clockwise for holes. Here it comes only from containment: a ring lying
            ' inside any other ring is a hole whatever its direction, so a ring inside a hole is a
            ' hole too, and each hole is attached to every shell that contains it.
            For Each r In rings
                Dim inside = rings.Any(Function(o) o IsNot r AndAlso Factory.CreatePolygon(o).Contains(Factory.CreatePolygon(r)))
                If inside Then holes.Add(r) Else shells.Add(r)
            Next
            Dim polys = shells.Select(Function(s)
                                          Dim shellPoly = Factory.CreatePolygon(s)
                                          Return Factory.CreatePolygon(s, holes.Where(Function(h) shellPoly.Contains(Factory.CreatePolygon(h))).ToArray())
                                      End Function).ToArray()
            If polys.Length = 1 Then Return polys(0)
            Return Factory.CreateMultiPolygon(polys)
        End Function
    End Class
End Namespace
