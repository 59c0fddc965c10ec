' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the file geodatabase. A workspace is a
' folder whose name ends in .gdb; each feature class is one tab-separated text file <Name>.txt in it (line 1
' the spatial reference as WKT, line 2 the fields as NAME:Type, then one row per feature with the geometry as
' WKT and an empty cell for null). System.Data holds the rows, so where clauses run as DataTable.Select.
Imports System.Globalization
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
    End Enum

    Public Enum esriDatasetType
        esriDTFeatureClass = 5
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 1
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
    End Interface

    Public Interface IFieldEdit
        WriteOnly Property Name As String
        WriteOnly Property Type As esriFieldType
        WriteOnly Property Length As Integer
        WriteOnly Property Scale As Integer
        WriteOnly Property Precision As Integer
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IRow
        Property Value(ByVal index As Integer) As Object
        ReadOnly Property Fields As IFields
        ReadOnly Property OID As Integer
        Sub Store()
    End Interface

    Public Interface IFeature
        Inherits IRow
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface IQueryFilter
        Property WhereClause As String
        Property SubFields As String
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property SpatialRel As esriSpatialRelEnum
        Property GeometryField As String
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        Sub Search(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    Public Interface ITable
        Function FindField(ByVal name As String) As Integer
        Function [Select](ByVal queryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
        Function RowCount(ByVal queryFilter As IQueryFilter) As Integer
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property Fields As IFields
        Function FindField(ByVal name As String) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        Function CreateFeature() As IFeature
        Sub AddField(ByVal field As IField)
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property OIDFieldName As String
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
        ReadOnly Property FullName As IName
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IEnumDataset
        Sub Reset()
        Function [Next]() As IDataset
    End Interface

    Public Interface IEnumDatasetName
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IGeometryDef
    End Interface

    Public Interface IWorkspaceName
        Property PathName As String
        Property WorkspaceFactoryProgID As String
    End Interface

    Public Interface IDatasetName
        Property Name As String
        Property WorkspaceName As IWorkspaceName
    End Interface

    Public Interface IFeatureClassName
        Property FeatureType As esriFeatureType
        Property ShapeType As esriGeometryType
        Property ShapeFieldName As String
    End Interface

    Public Interface ITableSort
        Property Table As ITable
        Property Fields As String
        WriteOnly Property Ascending(ByVal field As String) As Boolean
        Sub Sort(ByVal trackCancel As ITrackCancel)
        ReadOnly Property Rows As ICursor
    End Interface

    Public Class Field
        Implements IField, IFieldEdit
        Private m_name As String
        Private m_type As esriFieldType
        Public Sub New()
        End Sub
        Public Sub New(ByVal name As String, ByVal type As esriFieldType)
            m_name = name
            m_type = type
        End Sub
        Public ReadOnly Property Name As String Implements IField.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property Type As esriFieldType Implements IField.Type
            Get
                Return m_type
            End Get
        End Property
        Private WriteOnly Property EditName As String Implements IFieldEdit.Name
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property
        Private WriteOnly Property EditType As esriFieldType Implements IFieldEdit.Type
            Set(ByVal value As esriFieldType)
                m_type = value
            End Set
        End Property
        ''' <summary>
        ''' The stub ignores the value, and Scale and Precision below do the same, so a field gets
        ''' no length, scale or precision here; in ArcObjects, IFieldEdit stores these on the field.
        ''' </summary>
        Private WriteOnly Property Length As Integer Implements IFieldEdit.Length
            Set(ByVal value As Integer)
            End Set
        End Property
        Private WriteOnly Property Scale As Integer Implements IFieldEdit.Scale
            Set(ByVal value As Integer)
            End Set
        End Property
        Private WriteOnly Property Precision As Integer Implements IFieldEdit.Precision
            Set(ByVal value As Integer)
            End Set
        End Property
    End Class

    Public Class Fields
        Implements IFields
        Friend ReadOnly List As New List(Of IField)
        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return List.Count
            End Get
        End Property
        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return List(index)
            End Get
        End Property
        ''' <summary>Field names compare without regard to case, as in a file geodatabase.</summary>
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return List.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class QueryFilter
        Implements IQueryFilter
        Public Property WhereClause As String Implements IQueryFilter.WhereClause
        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
    End Class

    ''' <summary>A cursor over rows fetched in advance; it serves as a feature cursor as well.</summary>
    Public Class RowCursor
        Implements ICursor, IFeatureCursor
        Private ReadOnly m_rows As IEnumerator(Of IRow)
        Public Sub New(ByVal rows As IEnumerable(Of IRow))
            m_rows = rows.ToList().GetEnumerator()
        End Sub
        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return If(m_rows.MoveNext(), m_rows.Current, Nothing)
        End Function
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return CType(NextRow(), IFeature)
        End Function
    End Class

    Public Class Feature
        Implements IFeature
        Private ReadOnly m_class As FeatureClass
        Friend ReadOnly Row As DataRow

        Friend Sub New(ByVal featureClass As FeatureClass, ByVal row As DataRow)
            m_class = featureClass
            Me.Row = row
        End Sub
        Public ReadOnly Property [Class] As FeatureClass
            Get
                Return m_class
            End Get
        End Property
        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value
            Get
                Return Row(index)
            End Get
            Set(ByVal value As Object)
                Row(index) = If(value, DBNull.Value)
            End Set
        End Property
        Public ReadOnly Property Fields As IFields Implements IRow.Fields
            Get
                Return m_class.Fields
            End Get
        End Property
        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return CInt(Row(0))
            End Get
        End Property
        Public Property Shape As IGeometry Implements IFeature.Shape
            Get
                Return TryCast(Row(1), IGeometry)
            End Get
            Set(ByVal value As IGeometry)
                Row(1) = If(CObj(value), DBNull.Value)
            End Set
        End Property
        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim s = Shape
                Return If(s Is Nothing, Nothing, CType(CType(s, IClone).Clone(), IGeometry))
            End Get
        End Property
        ''' <summary>A shape with no spatial reference takes the class's; one with another reference is projected into it.</summary>
        Public Sub Store() Implements IRow.Store
            Dim s = Shape
            If s IsNot Nothing AndAlso Not GeometryBase.Same(s.SpatialReference, m_class.SpatialReference) Then
                Dim copy = CType(CType(s, IClone).Clone(), IGeometry)
                copy.Project(m_class.SpatialReference)
                Shape = copy
            End If
            If Row.RowState = DataRowState.Detached Then m_class.Table.Rows.Add(Row)
            m_class.Changed()
        End Sub
    End Class

    Public Class SelectionSet
        Implements ISelectionSet
        Public ReadOnly FeatureClass As FeatureClass
        Public ReadOnly IDs As New SortedSet(Of Integer)
        Public Sub New(ByVal featureClass As FeatureClass, ByVal ids As IEnumerable(Of Integer))
            Me.FeatureClass = featureClass
            Me.IDs.UnionWith(ids)
        End Sub
        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return Features().Count
            End Get
        End Property
        ''' <summary>The selected features that still exist, in OID order.</summary>
        Public Function Features() As List(Of Feature)
            Return FeatureClass.AllFeatures().Where(Function(f) IDs.Contains(f.OID)).ToList()
        End Function
        Public Sub Search(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            Dim matching = FeatureClass.Query(queryFilter)
            cursor = New RowCursor(matching.Where(Function(f) IDs.Contains(f.OID)))
        End Sub
    End Class

    Public Class FeatureClass
        Implements IFeatureClass, ITable, IDataset, IGeoDataset
        Private ReadOnly m_name As String
        Private ReadOnly m_workspace As Workspace
        Private ReadOnly m_sr As ISpatialReference
        Private ReadOnly m_shapeType As esriGeometryType
        Private ReadOnly m_fields As New Fields
        Friend ReadOnly Table As New DataTable
        Private m_nextOID As Integer = 1

        Public Const OIDName As String = "OBJECTID"
        Public Const ShapeName As String = "Shape"

        ''' <summary>A new class with an OID field, a shape field and the given further fields.</summary>
        Public Sub New(ByVal workspace As Workspace, ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference, ByVal fields As IEnumerable(Of IField))
            m_workspace = workspace
            m_name = name
            m_shapeType = shapeType
            m_sr = sr
            AddColumn(New Field(OIDName, esriFieldType.esriFieldTypeOID))
            AddColumn(New Field(ShapeName, esriFieldType.esriFieldTypeGeometry))
            For Each f In fields
                If f.Type <> esriFieldType.esriFieldTypeOID AndAlso f.Type <> esriFieldType.esriFieldTypeGeometry Then AddColumn(f)
            Next
        End Sub

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property
        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Dim n As New FeatureClassName
                CType(n, IDatasetName).Name = m_name
                CType(n, IDatasetName).WorkspaceName = New WorkspaceName With {.PathName = m_workspace.PathName}
                Return n
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return m_fields
            End Get
        End Property
        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return ShapeName
            End Get
        End Property
        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_shapeType
            End Get
        End Property
        Public ReadOnly Property OIDFieldName As String Implements IFeatureClass.OIDFieldName
            Get
                Return OIDName
            End Get
        End Property
        Public Function FindField(ByVal name As String) As Integer Implements IFeatureClass.FindField, ITable.FindField
            Return m_fields.FindField(name)
        End Function

        Private Sub AddColumn(ByVal f As IField)
            Dim t As System.Type
            Select Case f.Type
                Case esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger
                    t = GetType(Integer)
                Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle
                    t = GetType(Double)
                Case esriFieldType.esriFieldTypeString
                    t = GetType(String)
                Case Else
                    t = GetType(Object)
            End Select
            Table.Columns.Add(f.Name, t)
            m_fields.List.Add(New Field(f.Name, f.Type))
        End Sub

        Public Sub AddField(ByVal field As IField) Implements IFeatureClass.AddField
            If FindField(field.Name) >= 0 Then Throw New ArgumentException("Field " & field.Name & " already exists.")
            AddColumn(field)
            Save()
        End Sub

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim row = Table.NewRow()
            row(0) = m_nextOID
            m_nextOID += 1
            Return New Feature(Me, row)
        End Function

        ''' <summary>Adds a stored feature with the given shape and values by field name; used by tools.</summary>
        Public Function AddFeature(ByVal shape As IGeometry, ByVal values As IDictionary(Of String, Object)) As Feature
            Dim f = CType(CreateFeature(), Feature)
            f.Shape = shape
            If values IsNot Nothing Then
                For Each kv In values
                    Dim i = FindField(kv.Key)
                    If i > 1 Then f.Value(i) = kv.Value
                Next
            End If
            If shape IsNot Nothing AndAlso shape.SpatialReference Is Nothing Then shape.SpatialReference = m_sr
            If Not GeometryBase.Same(shape?.SpatialReference, m_sr) AndAlso shape IsNot Nothing Then shape.Project(m_sr)
            Table.Rows.Add(f.Row)
            Return f
        End Function

        Public Function AllFeatures() As List(Of Feature)
            Return Table.Rows.Cast(Of DataRow)().Select(Function(r) New Feature(Me, r)).ToList()
        End Function

        ''' <summary>The features that pass the filter's where clause and spatial relation, in OID order.</summary>
        Public Function Query(ByVal filter As IQueryFilter) As List(Of Feature)
            If filter Is Nothing Then Return AllFeatures()
            Dim rows As IEnumerable(Of DataRow) = Table.Rows.Cast(Of DataRow)()
            If Not String.IsNullOrWhiteSpace(filter.WhereClause) Then rows = Table.Select(filter.WhereClause, OIDName)
            Dim result = rows.Select(Function(r) New Feature(Me, r)).ToList()
            Dim sf = TryCast(filter, ISpatialFilter)
            If sf IsNot Nothing AndAlso sf.Geometry IsNot Nothing Then
                Dim g = CType(CType(sf.Geometry, IClone).Clone(), GeometryBase)
                If g.SpatialReference IsNot Nothing Then g.Project(m_sr)
                Dim ng = g.ToNts()
                result = result.Where(Function(f)
                                          Dim s = TryCast(f.Shape, GeometryBase)
                                          If s Is Nothing Then Return False
                                          ' EnvelopeIntersects, IndexIntersects and Undefined all
                                          ' fall through to an exact geometry intersection here,
                                          ' unlike ArcObjects, where EnvelopeIntersects compares
                                          ' only envelopes. SubFields and GeometryField are never
                                          ' read, so every column is always filled.
                                          If sf.SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches Then Return ng.Touches(s.ToNts())
                                          Return ng.Intersects(s.ToNts())
                                      End Function).ToList()
            End If
            Return result
        End Function

        ''' <summary>
        ''' The recycling flag is ignored: each NextFeature returns a new Feature over the table's
        ''' row. ArcObjects gives a recycling cursor one reused object whose values change at each
        ''' call.
        ''' </summary>
        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New RowCursor(Query(filter))
        End Function
        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Query(filter).Count
        End Function
        Public Function RowCount(ByVal queryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return FeatureCount(queryFilter)
        End Function
        ''' <summary>
        ''' The selection type, option and container are ignored; the result is always an ID set of
        ''' the OIDs matching the filter at this moment. ArcObjects uses these arguments to decide
        ''' what kind of selection set it builds.
        ''' </summary>
        Public Function [Select](ByVal queryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements ITable.Select
            Return New SelectionSet(Me, Query(queryFilter).Select(Function(f) f.OID))
        End Function

        Public Sub DeleteFeatures(ByVal ids As IEnumerable(Of Integer))
            Dim gone = New HashSet(Of Integer)(ids)
            For Each r In Table.Rows.Cast(Of DataRow)().Where(Function(x) gone.Contains(CInt(x(0)))).ToList()
                Table.Rows.Remove(r)
            Next
            Save()
        End Sub

        Private Shared Function TypeName(ByVal f As IField, ByVal shapeType As esriGeometryType) As String
            Select Case f.Type
                Case esriFieldType.esriFieldTypeOID : Return "OID"
                Case esriFieldType.esriFieldTypeGeometry : Return shapeType.ToString().Replace("esriGeometry", "")
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger : Return "Integer"
                Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle : Return "Double"
                Case Else : Return "String"
            End Select
        End Function

        Friend ReadOnly Property FilePath As String
            Get
                Return Path.Combine(m_workspace.Folder, m_name & ".txt")
            End Get
        End Property

        ''' <summary>Writes the class back now, or when the edit session open on its workspace stops.</summary>
        Friend Sub Changed()
            If m_workspace.Editing Then m_workspace.Edited.Add(Me) Else Save()
        End Sub

        ''' <summary>Writes the class back to its file.</summary>
        Public Sub Save()
            Dim inv = CultureInfo.InvariantCulture
            Using w As New StreamWriter(FilePath, False)
                w.WriteLine(If(m_sr Is Nothing, "", m_sr.ToString()))
                w.WriteLine(String.Join(vbTab, m_fields.List.Select(Function(f) f.Name & ":" & TypeName(f, m_shapeType))))
                For Each r As DataRow In Table.Rows
                    If r.RowState = DataRowState.Deleted Then Continue For
                    Dim cells = r.ItemArray.Select(Function(v)
                                                       If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
                                                       If TypeOf v Is GeometryBase Then Return DirectCast(v, GeometryBase).ToWkt()
                                                       If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", inv)
                                                       Return Convert.ToString(v, inv).Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                                                   End Function)
                    w.WriteLine(String.Join(vbTab, cells))
                Next
            End Using
        End Sub

        ''' <summary>Reads a class from its file.</summary>
        Public Shared Function Load(ByVal workspace As Workspace, ByVal file As String) As FeatureClass
            Dim lines = IO.File.ReadAllLines(file)
            Dim sr = SpatialReferences.FromWkt(lines(0))
            Dim shapeType = esriGeometryType.esriGeometryPoint
            Dim fields As New List(Of IField)
            For Each spec In lines(1).Split(CChar(vbTab))
                Dim parts = spec.Split(":"c)
                Select Case parts(1)
                    Case "OID" : fields.Add(New Field(parts(0), esriFieldType.esriFieldTypeOID))
                    Case "Point", "Polyline", "Polygon"
                        shapeType = CType([Enum].Parse(GetType(esriGeometryType), "esriGeometry" & parts(1)), esriGeometryType)
                        fields.Add(New Field(parts(0), esriFieldType.esriFieldTypeGeometry))
                    Case "Integer" : fields.Add(New Field(parts(0), esriFieldType.esriFieldTypeInteger))
                    Case "Double" : fields.Add(New Field(parts(0), esriFieldType.esriFieldTypeDouble))
                    Case Else : fields.Add(New Field(parts(0), esriFieldType.esriFieldTypeString))
                End Select
            Next
            Dim fc As New FeatureClass(workspace, Path.GetFileNameWithoutExtension(file), shapeType, sr, fields)
            Dim order = fields.Select(Function(f) fc.FindField(f.Name)).ToArray()
            For Each line In lines.Skip(2)
                If line = "" Then Continue For
                Dim cells = line.Split(CChar(vbTab))
                Dim row = fc.Table.NewRow()
                For i = 0 To Math.Min(cells.Length, order.Length) - 1
                    If cells(i) = "" Then Continue For
                    Dim f = fc.m_fields.List(order(i))
                    Select Case f.Type
                        Case esriFieldType.esriFieldTypeGeometry : row(order(i)) = GeometryBase.FromWkt(cells(i), sr, shapeType)
                        Case esriFieldType.esriFieldTypeString : row(order(i)) = cells(i)
                        Case Else : row(order(i)) = Convert.ChangeType(cells(i), fc.Table.Columns(order(i)).DataType, CultureInfo.InvariantCulture)
                    End Select
                Next
                fc.Table.Rows.Add(row)
                fc.m_nextOID = Math.Max(fc.m_nextOID, CInt(row(0)) + 1)
            Next
            Return fc
        End Function
    End Class

    Public Class EnumDataset
        Implements IEnumDataset
        Private ReadOnly m_items As List(Of IDataset)
        Private m_index As Integer
        Public Sub New(ByVal items As IEnumerable(Of IDataset))
            m_items = items.ToList()
        End Sub
        Public Sub Reset() Implements IEnumDataset.Reset
            m_index = 0
        End Sub
        Public Function [Next]() As IDataset Implements IEnumDataset.Next
            If m_index >= m_items.Count Then Return Nothing
            m_index += 1
            Return m_items(m_index - 1)
        End Function
    End Class

    ''' <summary>A file geodatabase folder; opening the same path again gives the same object.</summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace
        Private Shared ReadOnly s_open As New Dictionary(Of String, Workspace)
        Friend ReadOnly Folder As String
        Private ReadOnly m_path As String
        Private ReadOnly m_classes As New Dictionary(Of String, FeatureClass)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Set while an edit session is open; the classes changed in it are written when it stops.</summary>
        Public Property Editing As Boolean
        Friend ReadOnly Edited As New HashSet(Of FeatureClass)

        ''' <summary>Turns a path written with backslashes into one for this system.</summary>
        Public Shared Function LocalPath(ByVal p As String) As String
            Return p.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        End Function

        Private Sub New(ByVal pathName As String, ByVal folder As String)
            m_path = pathName
            Me.Folder = folder
            For Each file In Directory.GetFiles(folder, "*.txt").OrderBy(Function(x) x, StringComparer.Ordinal)
                Dim fc = FeatureClass.Load(Me, file)
                m_classes(fc.Name) = fc
            Next
        End Sub

        Public Shared Function Open(ByVal pathName As String) As Workspace
            Dim folder = Path.GetFullPath(LocalPath(pathName)).TrimEnd(Path.DirectorySeparatorChar)
            If Not folder.EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) OrElse Not Directory.Exists(folder) Then
                Throw New IOException("Not a file geodatabase: " & pathName)
            End If
            SyncLock s_open
                If Not s_open.ContainsKey(folder) Then s_open(folder) = New Workspace(folder, folder)
                Return s_open(folder)
            End SyncLock
        End Function

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
        End Property
        Public ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Return New EnumDataset(m_classes.Values.Cast(Of IDataset)())
            End Get
        End Property
        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            If Not m_classes.ContainsKey(name) Then Throw New IOException("Feature class not found: " & name)
            Return m_classes(name)
        End Function
        ''' <summary>
        ''' This stop takes no saveEdits flag and always writes every class changed in the session.
        ''' Edits already sit in the in-memory tables, so nothing can be discarded. ArcObjects'
        ''' IWorkspaceEdit.StopEditing(saveEdits) can throw edits away.
        ''' </summary>
        Public Sub StopEditing()
            Editing = False
            For Each fc In Edited
                fc.Save()
            Next
            Edited.Clear()
        End Sub
        Public Function Contains(ByVal name As String) As Boolean
            Return m_classes.ContainsKey(name)
        End Function

        ''' <summary>Creates and writes a new, empty feature class; the name must be new.</summary>
        Public Function CreateFeatureClass(ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference, ByVal fields As IEnumerable(Of IField)) As FeatureClass
            If m_classes.ContainsKey(name) Then Throw New IOException("Feature class already exists: " & name)
            Dim fc As New FeatureClass(Me, name, shapeType, sr, fields)
            m_classes(name) = fc
            fc.Save()
            Return fc
        End Function
    End Class

    Public Class WorkspaceName
        Implements IWorkspaceName, IName
        Public Property PathName As String Implements IWorkspaceName.PathName
        Public Property WorkspaceFactoryProgID As String Implements IWorkspaceName.WorkspaceFactoryProgID
    End Class

    Public Class FeatureClassName
        Implements IFeatureClassName, IDatasetName, IName
        Public Property Name As String Implements IDatasetName.Name
        Public Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName
        Public Property FeatureType As esriFeatureType Implements IFeatureClassName.FeatureType
        Public Property ShapeType As esriGeometryType Implements IFeatureClassName.ShapeType
        Public Property ShapeFieldName As String Implements IFeatureClassName.ShapeFieldName
    End Class

    ''' <summary>Sorts the rows of a table by a comma-separated list of fields, each ascending or not.</summary>
    Public Class TableSort
        Implements ITableSort
        Private ReadOnly m_ascending As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Private m_rows As List(Of Feature)
        Public Property Table As ITable Implements ITableSort.Table
        Public Property Fields As String Implements ITableSort.Fields
        Public WriteOnly Property Ascending(ByVal field As String) As Boolean Implements ITableSort.Ascending
            Set(ByVal value As Boolean)
                m_ascending(field.Trim()) = value
            End Set
        End Property
        ''' <summary>
        ''' trackCancel is ignored, so a sort can't be cancelled here. The table must be this stub's
        ''' FeatureClass, or the cast throws.
        ''' </summary>
        Public Sub Sort(ByVal trackCancel As ITrackCancel) Implements ITableSort.Sort
            Dim fc = CType(Table, FeatureClass)
            Dim view = New DataView(fc.Table)
            view.Sort = String.Join(",", Fields.Split(","c).Select(Function(f) "[" & f.Trim() & "]" &
                If(m_ascending.ContainsKey(f.Trim()) AndAlso Not m_ascending(f.Trim()), " DESC", " ASC")))
            m_rows = view.Cast(Of DataRowView)().Select(Function(r) New Feature(fc, r.Row)).ToList()
        End Sub
        Public ReadOnly Property Rows As ICursor Implements ITableSort.Rows
            Get
                Return New RowCursor(m_rows)
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB
    Public Class FileGDBWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            Return ESRI.ArcGIS.Geodatabase.Workspace.Open(fileName)
        End Function
    End Class

    Public Class FileGDBWorkspaceFactoryClass
        Inherits FileGDBWorkspaceFactory
    End Class
End Namespace
