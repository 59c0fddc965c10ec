Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.SpatialStatisticsTools
Imports System.Math

Module PublicModule

#Region "Global Constants and Variables Declarations"
    'Global constants and variable declarations
    Public m_pApp As ESRI.ArcGIS.Framework.IApplication
    Public m_fCAForm As Frm_ClusterAnalysis
    Public m_fTAForm As Frm_TrajectoryAnalysis
    Public m_fIAForm As Frm_IntersectionAnalysis

    Public m_sExFLayer As String
    Public m_sCAFLayer As String
    Public m_sTAFLayer As String
    Public m_sIAFLayer As String

    Public Const Pi As Double = 3.14159265358979
#End Region

#Region "Parameter Structures"
    'Cluster analysis parameters
    Public Structure CAPARAM
        Public sFLAYER As String
        Public bMETHODNN As Boolean
        Public bMETHODCID As Boolean
        Public sCIDFIELD As String
        Public sNMOD As String
        Public sNQUERY As String
        Public bBDFIELD As Boolean
        Public bBDDISTF As Boolean
        Public sBDDISTFVAL As String
        Public bBDDIST As Boolean
        Public sBDDISTVAL As String
        Public sBDOUT As String
        Public sDDMOD As String
        Public sDDPNUM As String
        Public b1SD As Boolean
        Public b2SD As Boolean
        Public b3SD As Boolean
        Public sDDOUT As String
    End Structure

    'Intersection analysis parameters
    Public Structure IAPARAM
        Public sFLAYER As String
        Public bLAYMERGE As Boolean
        Public sLMLIST As String
        Public sLMLAYREF As String
        Public sLMOUT As String
        Public sIOUT As String
        Public sNMOD As String
        Public sNQUERY As String
        Public bBDFIELD As Boolean
        Public bBDDISTF As Boolean
        Public sBDDISTFVAL As String
        Public bBDDIST As Boolean
        Public sBDDISTVAL As String
        Public sBDOUT As String
        Public sCMOD As String
        Public sCPNUM As String
        Public sCOUT As String
    End Structure

    'Trajectory analysis parameters
    Public Structure TAPARAM
        Public sFLAYER As String
        Public sEMAMOD As String
        Public sEMAVAL As String
        Public sEIFMOD As String
        Public sEIFVAL As String
        Public bTDDEG As Boolean
        ''' <summary>
        ''' Compared as text against "90", "180", "270" and "360" in CreateGeodesicLine. Any other
        ''' value leaves the travel limit at 0.
        ''' </summary>
        Public sTDDEGVAL As String
        Public bTDDIST As Boolean
        ''' <summary>
        ''' Converted to Double and halved, one half for each of the two lines.
        ''' </summary>
        Public sTDDISTVAL As String
        Public bCEEJV As Boolean
        ''' <summary>
        ''' Ejecta velocity in m/s, passed to CoriolisNewLon. A value of 0 makes every shifted
        ''' longitude infinite or NaN.
        ''' </summary>
        Public sCEEJVVAL As String
        Public sTAOUT As String
    End Structure
#End Region

#Region "General Helper Code"
    '*************************************************************************************************************
    Public Sub SetSelGenTool()

        'Set Select Generic tool as current tool 

        'Variable declarations
        Dim pDocument As IDocument
        Dim pComBars As ICommandBars
        Dim pCmnItem As ICommandItem
        Dim pUID As UID

        'Set to Select Generic Tool
        pDocument = m_pApp.Document
        pComBars = pDocument.CommandBars

        pUID = New UID
        pUID.Value = "esriArcMapUI.SelectTool"
        pCmnItem = pComBars.Find(pUID, False, False)
        m_pApp.CurrentTool = pCmnItem

    End Sub

    '**************************************************************************************************************
    Public Sub SetSelPolyTool()

        'Set Polygon Select as current tool 

        'Variable declarations
        Dim pDocument As IDocument
        Dim pComBars As ICommandBars
        Dim pCmnItem As ICommandItem
        Dim pUID As UID

        'Set to Select By Polygon Tool
        pDocument = m_pApp.Document
        pComBars = pDocument.CommandBars

        pUID = New UID
        pUID.Value = "CyviTo.Tool_SelectByPoly"
        pCmnItem = pComBars.Find(pUID, False, False)
        m_pApp.CurrentTool = pCmnItem

    End Sub

    '*************************************************************************************************************
    Public Function GetFLayerByName(ByVal strLayerName As String) As IFeatureLayer

        'Function, given a string, returns the first reference of a layer whose 
        '   name matches the provided string, as a layer object

        'set the layer to a null object if the passed layer name is blank
        If strLayerName = "" Then
            GetFLayerByName = Nothing
            Exit Function
        End If

        'Variable declarations
        Dim pLayer As ILayer
        Dim pEnumLayer As IEnumLayer
        Dim pFLayer As IFeatureLayer
        Dim pMxDoc As IMxDocument
        Dim pDoc As IDocument

        pDoc = m_pApp.Document
        pMxDoc = pDoc
        ' Layers(Nothing, True) also walks into group layers. The first name match in
        ' table-of-contents order is returned.
        pEnumLayer = pMxDoc.FocusMap.Layers(Nothing, True)
        pLayer = pEnumLayer.Next

        Do Until pLayer Is Nothing
            ' The match ignores case. A matching layer that is not a feature layer fails the cast
            ' to IFeatureLayer.
            If UCase(pLayer.Name) = UCase(strLayerName) Then
                pFLayer = pLayer
                pEnumLayer = Nothing
                pLayer = Nothing
                GetFLayerByName = pFLayer
                Exit Function
            End If
            pLayer = pEnumLayer.Next
        Loop

        'set the layer to a null object if no layer has a matching name
        GetFLayerByName = Nothing

    End Function

    '*************************************************************************************************************
    Public Sub AddField(ByVal FLayer As String, _
                        ByVal FieldName As String, ByVal FieldType As ESRI.ArcGIS.Geodatabase.esriFieldType, _
                        Optional ByVal FieldLength As Integer = 0, _
                        Optional ByVal FieldScale As Integer = 0, _
                        Optional ByVal FieldPrecision As Integer = 0)

        'Add a field to the feature layer based on paramaters given

        '(1) FLayer            : [String] The feature layer to modify
        '(2) FieldName         : [String] The name of the new field
        '(3) FieldType         : [esriFieldType] specifies the type of the new field
        '(4) FieldLength       : [Integer] length of the field.  only applies to integer and string fields, so it defaults to zero.  
        '(5) FieldScale        : [Integer] scale of the field.  only applies to double fields, so it defaults to zero.  
        '(6) FieldPrecision    : [Integer] precision of the field.  only applies to double fields, so it defaults to zero.  

        'FieldType codes (from geodatabase object model reference):
        'esriFieldTypeBlob:         Blob
        'esriFieldTypeDate:         Date
        'esriFieldTypeDouble:       Double precision floating point number
        'esriFieldTypeGeometry:     Geometry
        'esriFieldTypeGlobalID:     GlobalID
        'esriFieldTypeGUID:         GUID
        'esriFieldTypeInteger:      Integer
        'esriFieldTypeOID:          Object ID
        'esriFieldTypeRaster:       Raster
        'esriFieldTypeSingle:       Single precision floating point number
        'esriFieldTypeSmallInteger:     Short (2-byte) integer
        'esriFieldTypeString:       String		

        'Variable declarations
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        Dim pFLayer As IFeatureLayer
        Dim strFieldName As String
        pFLayer = GetFLayerByName(FLayer)

        'Set the new field properties
        pFieldEdit = New Field
        strFieldName = FieldName

        With pFieldEdit
            .Name = strFieldName
            .Type = FieldType

            ' Scale and precision are set only for Double, and Length only for Integer and String.
            ' Other types keep their defaults.
            If FieldType = esriFieldType.esriFieldTypeDouble Then
                .Scale = FieldScale
                .Precision = FieldPrecision
            ElseIf FieldType = esriFieldType.esriFieldTypeInteger Then
                .Length = FieldLength
            ElseIf FieldType = esriFieldType.esriFieldTypeString Then
                .Length = FieldLength
            End If
        End With

        'Add the new field
        pField = pFieldEdit
        ' The field goes straight into the feature class schema, not through the editor.
        pFLayer.FeatureClass.AddField(pField)

    End Sub

    '*************************************************************************************************************
    Public Function FindField(ByVal inFLayer As String, ByVal FieldName As String) As Integer

        'Returns the index of a field in a feature layer

        Dim pFLayer As IFeatureLayer

        pFLayer = GetFLayerByName(inFLayer)
        ' Returns -1 when the field does not exist.
        Return pFLayer.FeatureClass.Fields.FindField(FieldName)

    End Function

#End Region

#Region "Selection"
    '*************************************************************************************************************
    Public Sub SelectByAttributes(ByVal FLayer As String, ByVal SubField As String, _
                                  ByVal QExpression As String, Optional ByVal bCustom As Boolean = False)

        'Selects from a feature layer based on the specified query expression

        '(1) FLayer            : [String] Feature layer to be used
        '(2) QExpression       : [String] Query expression to be applied to sub field
        '(3) SubField          : [String] Field used to select
        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pTable As ITable
        Dim pSelSet As ISelectionSet
        Dim pFSel As IFeatureSelection
        Dim pQFilter As IQueryFilter
        'Set feature layer
        pFLayer = GetFLayerByName(FLayer)
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pTable = pFLayer.FeatureClass

        pQFilter = New QueryFilter
        pFSel = pFLayer
        With pQFilter
            .SubFields = SubField
            ' Without bCustom the clause is SubField followed directly by QExpression. For
            ' example, "DIAM" and " > 50" give "DIAM > 50", so QExpression must bring its own
            ' spacing and operator.
            If bCustom = False Then
                .WhereClause = SubField & QExpression
            Else
                .WhereClause = QExpression
            End If
        End With

        'Select based on attribute expression and refresh the view
        pSelSet = pTable.Select(pQFilter, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, _
                                Nothing)
        ' esriSelectionResultNew replaces any existing selection on the layer.
        pFSel.SelectFeatures(pQFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
        pMxDoc.ActiveView.Refresh()

    End Sub

    '*************************************************************************************************************
    Public Sub ClearSelection(ByVal FLayer As String)

        'Clears the selection of a feature layer

        Dim pFLayer As IFeatureLayer
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pFSel As IFeatureSelection

        pFLayer = GetFLayerByName(FLayer)
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pFSel = pFLayer
        pFSel.Clear()
        pMxDoc.ActiveView.Refresh()

    End Sub

#End Region

#Region "Analysis Tool and Helper GP Objects"

#Region "Editor Helpers"
    '*************************************************************************************************************
    Public Sub StartEditSession(ByVal FLayer As String)

        'Starts an edit session on the workspace of the feature layer and sets it as the current layer

        Dim pFLayer As IFeatureLayer
        Dim pEditor As IEditor
        Dim pDataset As IDataset
        Dim pWorkspace As IWorkspace
        Dim pEditLayers As IEditLayers

        pFLayer = GetFLayerByName(FLayer)
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        pDataset = pFLayer.FeatureClass
        pWorkspace = pDataset.Workspace
        pEditLayers = pEditor
        ' StartEditing opens the whole workspace. Later Store calls in that workspace fall under
        ' this session until StopEditSession.
        pEditor.StartEditing(pWorkspace)
        pEditLayers.SetCurrentLayer(pFLayer, 0)

    End Sub

    '*************************************************************************************************************
    Public Sub StopEditSession(ByVal SaveChanges As Boolean)

        'Stops the current edit session

        Dim pEditor As IEditor

        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        ' With SaveChanges False, every edit since StartEditing is discarded.
        pEditor.StopEditing(SaveChanges)

    End Sub

    '*************************************************************************************************************
    Public Sub Buffer(ByVal pointFLayer As String, ByVal polygonFLayer As String, _
                        ByVal FIELDorCUSTOM As String, Optional ByVal FieldName As String = "", _
                        Optional ByVal CusotmValue As String = "")

        'Creates a buffer around an input point layer features for a specified user input value
        '   and stores it as a polygon feature layer

        '(1) pointFLayer       : [String] The input point feature layer 
        '(2) polygonFLayer     : [String] The output polygon feature layer in which the buffer will be Stored
        '(3) FIELDorCUSTOM     : [String] Value used to determine the buffer input value (i.e. attribute table Field or CUSTOM value)
        '(4) FieldName         : [String] Attribute Table header / Field name. Optional value with default "" to 
        '                         avoid forcing a value to be passed to the function
        '(5) CusotmValue       : [String] Buffer custom value used if no Field is to be used. Optional value with default "" 
        '                         to avoid forcing a value to be passed to the function


        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pPolyLayer As IFeatureLayer
        Dim pMxDocument As IMxDocument
        Dim pDocument As IDocument
        Dim pEditor As IEditor
        Dim pGeoDataset As IGeoDataset
        Dim pInfoSRef As ISpatialReference
        Dim pFClass As IFeatureClass
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pFields As IFields
        Dim pFSel As IFeatureSelection
        Dim pGeom As IGeometry
        Dim pPolyClass As IFeatureClass
        Dim pPolyFeature As IFeature
        Dim pGeomPoly As IGeometry
        Dim pPoint As IPoint
        Dim dValueSA As Double
        Dim iFIx As Integer
        Dim iX As Integer

        'Initialize variables
        pRefFLayer = GetFLayerByName(pointFLayer)
        pPolyLayer = GetFLayerByName(polygonFLayer)

        pDocument = m_pApp.Document
        pMxDocument = pDocument
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        pFSel = pRefFLayer
        pFClass = pRefFLayer.FeatureClass
        pFCursor = Nothing
        pFields = pFClass.Fields
        pPolyClass = pPolyLayer.FeatureClass
        pPolyFeature = Nothing
        dValueSA = 0
        iFIx = 0
        pGeoDataset = pRefFLayer
        pInfoSRef = pGeoDataset.SpatialReference

        'Edit functions to modify buffer polygon layer attribute table 
        StartEditSession(pPolyLayer.Name)

        ' Only selected features are buffered. With no selection the loops below run zero times
        ' and nothing is created.
        pFSel.SelectionSet.Search(Nothing, False, pFCursor)
        pFeature = pFCursor.NextFeature

        If UCase(FIELDorCUSTOM) = "FIELD" Then
            iFIx = pFields.FindField(FieldName)

            ' The loop is bounded by the selection count, while features come from the cursor one
            ' per pass.
            For iX = 0 To pFSel.SelectionSet.Count - 1
                pGeom = pFeature.ShapeCopy
                ' The copied shape gets the point layer's spatial reference before buffering, so
                ' the buffer distance is taken in that reference's units.
                pGeom.SpatialReference = pInfoSRef
                pPoint = pGeom
                pPoint.SpatialReference = pInfoSRef

                ' The buffer distance is each feature's own value in FieldName. FindField gives -1
                ' for a missing name, and Value(-1) fails.
                pGeomPoly = DirectCast(pPoint, ITopologicalOperator).Buffer(pFeature.Value(iFIx))
                pPolyFeature = pPolyClass.CreateFeature
                pPolyFeature.Shape = pGeomPoly

                ' Each buffer is stored in its own edit operation, so each can be undone on its
                ' own.
                pEditor.StartOperation()
                pPolyFeature.Store()
                pEditor.StopOperation("Buffer")

                pFeature = pFCursor.NextFeature
            Next

        Else
            ' CusotmValue is converted to Double implicitly. A non-numeric entry throws here,
            ' after the edit session has been started.
            dValueSA = CusotmValue

            For iX = 0 To pFSel.SelectionSet.Count - 1
                pGeom = pFeature.ShapeCopy
                pGeom.SpatialReference = pInfoSRef
                pPoint = pGeom
                pPoint.SpatialReference = pInfoSRef
                pGeomPoly = DirectCast(pPoint, ITopologicalOperator).Buffer(dValueSA)
                pPolyFeature = pPolyClass.CreateFeature
                pPolyFeature.Shape = pGeomPoly

                pEditor.StartOperation()
                pPolyFeature.Store()
                pEditor.StopOperation("Buffer")

                pFeature = pFCursor.NextFeature
            Next

        End If

        StopEditSession(True)
        ' Once the selection is cleared, GetFeatureCount and GetFeatCountSumm count the whole
        ' point layer.
        ClearSelection(pRefFLayer.Name)
        pMxDocument.ActiveView.Refresh()

    End Sub

    '*************************************************************************************************************
    Public Sub PointCount(ByVal PolyFLayer As String, ByVal PointFLayer As String, _
                          ByVal SpatialRel As esriSpatialRelationEnum, ByVal FieldName As String)

        'Generates a final count value for the number of points within each buffer (Polygon) feature

        '(1) PolyFLayer        : [String] Polygon feature layer
        '(2) PointFLayer       : [String] Point feature layer
        '(3) SpatialRel        : [esriSpatialRelationEnum] Spatial relationship between point and polygon feature
        '(4) FieldName         : [String] The attritube table field to be edited

        'Variable declaration
        Dim pPoly As IFeatureLayer
        Dim pPointL As IFeatureLayer
        Dim pEditor As IEditor
        Dim pPolygClass As IFeatureClass
        Dim pPointClass As IFeatureClass
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim iOPointF As Integer
        Dim pSpatFilter As ISpatialFilter

        'Initialize Variables
        pPoly = GetFLayerByName(PolyFLayer)
        pPointL = GetFLayerByName(PointFLayer)
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")

        'Edit functions to modify attribute table 
        StartEditSession(PolyFLayer)

        pPolygClass = pPoly.FeatureClass
        pPointClass = pPointL.FeatureClass
        ' Every polygon is updated, not just selected ones. FeatureCount on the class counts every
        ' point meeting the filter, regardless of any selection on the point layer.
        pFCursor = pPolygClass.Search(Nothing, False)
        iOPointF = pPolygClass.FindField(FieldName)
        pFeature = pFCursor.NextFeature

        ' All counts go into one edit operation, so a single undo reverts them together.
        pEditor.StartOperation()

        Do Until pFeature Is Nothing
            pSpatFilter = New SpatialFilter
            pSpatFilter.Geometry = pFeature.ShapeCopy
            pSpatFilter.SpatialRel = SpatialRel
            pSpatFilter.GeometryField = pPointClass.ShapeFieldName
            pFeature.Value(iOPointF) = pPointClass.FeatureCount(pSpatFilter)
            pFeature.Store()
            pFeature = pFCursor.NextFeature
        Loop

        pEditor.StopOperation("PointCount")
        StopEditSession(True)

    End Sub

    '*************************************************************************************************************
    Public Sub PolygonAreaKm2(ByVal PolyFLayer As String, ByVal FieldName As String)

        'Calculates polygon feature area and call function to store it in an attribute table field

        '(1) PolyFLayer        : [String] Polygon feature layer
        '(2) FieldName         : [String] The attritube table field to be edited

        'Variable declarations
        Dim pPoly As IFeatureLayer
        Dim pEditor As IEditor
        Dim pPolygClass As IFeatureClass
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pArea As IArea
        Dim iDBAreaF As Integer
        Dim dArea As Double

        'Initialize Variables
        pPoly = GetFLayerByName(PolyFLayer)
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")

        'Edit functions to modify attribute table
        StartEditSession(PolyFLayer)

        pPolygClass = pPoly.FeatureClass
        pFCursor = pPolygClass.Search(Nothing, False)
        pFeature = pFCursor.NextFeature
        pEditor.StartOperation()

        Do Until pFeature Is Nothing
            pArea = pFeature.ShapeCopy
            ' Square map units are divided by 1,000,000, which gives km² only when the layer's
            ' linear unit is the metre. Example: 2,500,000 m² → 2.5 km².
            dArea = pArea.Area / 1000000
            iDBAreaF = pPolygClass.FindField(FieldName)
            pFeature.Value(iDBAreaF) = dArea
            pFeature.Store()
            pFeature = pFCursor.NextFeature
        Loop

        pEditor.StopOperation("PolygonArea")
        StopEditSession(True)

    End Sub

    '*************************************************************************************************************
    Public Sub Calculator(ByVal inFLayer As String, ByVal FieldName As String, ByVal Expression As String, _
                          ByVal FromJoinField As Boolean, Optional ByVal PreExpression As String = "")

        'Calculates the values of a field using an expression

        '(1) inFLayer          : [String] Feature layer to be edited
        '(2) FieldName         : [String] Field to be calculated
        '(3) Expression        : [String] Calculation expression
        '(4) FromJoinField     : [Boolean] Use the joined display table instead of the feature class
        '(5) PreExpression     : [String] Optional pre-logic expression

        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pEditor As IEditor
        Dim pFClass As IFeatureClass
        Dim pCalc As ICalculator
        Dim pTable As ITable
        Dim pDisplayTable As IDisplayTable
        Dim pCursor As ICursor
        Dim pField As IField
        Dim iTableFieldIndex As Integer
        Dim iFieldIndex As Integer
        Dim eFieldType As esriFieldType

        pFLayer = GetFLayerByName(inFLayer)
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        StartEditSession(pFLayer.Name)
        pFClass = pFLayer.FeatureClass
        pCalc = New ESRI.ArcGIS.GeoDatabaseUI.Calculator
        pTable = pFClass
        iTableFieldIndex = pTable.FindField(FieldName)
        pDisplayTable = pFLayer

        ' SearchDisplayTable reads through the layer's joins. The plain Search sees only the
        ' class's own fields.
        If FromJoinField Then
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
        Else
            pCursor = pFClass.Search(Nothing, False)
        End If

        ' The field type is looked up on the feature class even when the joined table is
        ' calculated, so FieldName must exist there under that name.
        iFieldIndex = pFClass.FindField(FieldName)
        pField = pFClass.Fields.Field(iFieldIndex)
        eFieldType = pField.Type

        With pCalc
            .Cursor = pCursor
            .Field = FieldName
            .PreExpression = PreExpression
            ' For a string field on the feature class, Expression is wrapped in double quotes and
            ' written as literal text: abc becomes "abc". With FromJoinField the expression is
            ' passed unchanged.
            If eFieldType = esriFieldType.esriFieldTypeString And Not FromJoinField Then
                .Expression = """" & Expression & """"
            Else
                .Expression = Expression
            End If
        End With

        pEditor.StartOperation()
        pCalc.Calculate()
        pEditor.StopOperation("Calculate")
        StopEditSession(True)

    End Sub

    '*************************************************************************************************************
    Public Function DuplicateCheck(ByVal inFLayer As String) As Integer

        'Counts the pairs of features that share a location (near distance of zero)

        '(1) inFLayer          : [String] Point feature layer with a NEAR_DIST field

        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pFields As IFields
        Dim iFieldIndex As Integer
        Dim i As Integer
        Dim iDupCount As Integer

        pFLayer = GetFLayerByName(inFLayer)
        pFClass = pFLayer.FeatureClass
        pFields = pFClass.Fields
        pFCursor = pFClass.Search(Nothing, False)
        ' NEAR_DIST must already exist, as written by NearGP. FindField gives -1 otherwise, and
        ' reading Value(-1) fails.
        iFieldIndex = pFields.FindField("NEAR_DIST")
        i = 0
        iDupCount = 0
        pFeature = pFCursor.NextFeature

        ' The loop walks FeatureCount(Nothing) rows of an unfiltered cursor, so each feature is
        ' read once and any selection is ignored.
        For i = 0 To pFClass.FeatureCount(Nothing) - 1
            If pFeature.Value(iFieldIndex) = 0 Then
                iDupCount = iDupCount + 1
            End If
            pFeature = pFCursor.NextFeature
        Next

        'each duplicate location is counted once per point
        If iDupCount > 1 Then
            ' Two points at one location both have NEAR_DIST 0, so the zero count is halved to
            ' count pairs. CInt rounds halves to even: 3 zeros give 2, 4 give 2, 5 give 2. A
            ' single zero stays 1.
            iDupCount = CInt(iDupCount / 2)
        End If

        Return iDupCount

    End Function

#End Region

#Region "Spatial Join & Select Geoprocessing"
    '*************************************************************************************************************
    Public Function SelectAdjF(ByVal inFLayer As String) As Integer

        'Selects the features that touch each feature of the layer and
        'returns the number of selected features

        '(1) inFLayer          : [String] Polygon (Large Crater) feature layer

        'Variable declarations
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pFLayer As IFeatureLayer
        Dim pFCursorIf As IFeatureCursor
        Dim pFeatureIf As IFeature
        Dim pFSel As IFeatureSelection
        Dim pSpatFilter As ISpatialFilter
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pGeom As IGeometry
        Dim iLayerCount As Integer

        'Initialize variables
        pFLayer = GetFLayerByName(inFLayer)
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        ' Features are added to the current selection without clearing it first. The returned
        ' count includes anything selected before the call.
        pFCursorIf = pFLayer.FeatureClass.Search(Nothing, False)
        pFSel = pFLayer
        pSpatFilter = Nothing
        pGeom = Nothing
        pFCursor = Nothing
        pFeature = Nothing
        pFeatureIf = pFCursorIf.NextFeature
        iLayerCount = pFLayer.FeatureClass.FeatureCount(Nothing)

        Do Until pFeatureIf Is Nothing
            pGeom = pFeatureIf.Shape
            pSpatFilter = New SpatialFilter
            pSpatFilter.Geometry = pGeom
            pSpatFilter.GeometryField = pFLayer.FeatureClass.ShapeFieldName
            ' Touches means the boundaries meet but the interiors do not, so overlapping features
            ' are not added.
            pSpatFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches
            pFCursor = pFLayer.FeatureClass.Search(pSpatFilter, False)
            pFeature = pFCursor.NextFeature

            Do Until pFeature Is Nothing
                ' A feature is never added for touching itself. Features that touch nothing stay
                ' unselected unless they were selected before.
                If pFeatureIf.OID <> pFeature.OID Then
                    pFSel.Add(pFeature)

                End If
                pFeature = pFCursor.NextFeature
            Loop

            'Move to the next feature of the layer
            pFeatureIf = pFCursorIf.NextFeature
        Loop

        pMxDoc.ActiveView.Refresh()
        SelectAdjF = pFSel.SelectionSet.Count


    End Function

    '*************************************************************************************************************
    Public Sub AppendGP(ByVal appFLayer As String, ByVal targetFLayer As String)

        'Appends the feature layer features into an existing feature class

        '(1) appFLayer         : [String] Feature layer to be added to target
        '(2) targetFLayer      : [String] Feature layer to be append to

        'Variable declarations
        Dim pFLayer1 As IFeatureLayer
        Dim pFLayer2 As IFeatureLayer

        Dim pAppendObject As Append
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel

        'Set the feature layer's name
        pFLayer1 = GetFLayerByName(appFLayer)
        pFLayer2 = GetFLayerByName(targetFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Append feature layer to input feature layer
        gp = New Geoprocessor
        pAppendObject = New Append
        With pAppendObject
            .inputs = pFLayer1
            .target = pFLayer2
        End With

        'Execute GP
        gp.Execute(pAppendObject, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub DelFeaturesGP(ByVal inFLayer As String)

        'Delete input feature

        '(1) inFLayer          : [String] Input feature to be delete   

        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pDelFObject As DeleteFeatures
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel

        'Set the input feature layer's name
        pFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'delete feature layer
        gp = New Geoprocessor
        pDelFObject = New DeleteFeatures
        With pDelFObject
            .in_features = pFLayer
        End With

        'Execute GP
        gp.Execute(pDelFObject, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub AddJoinGP(ByVal inFLayer As String, ByVal joinFLayer As String, _
                         ByVal inFieldName As String, ByVal joinFieldName As String)

        'Joins the join feature layer to the input feature layer on the given fields

        '(1) inFLayer          : [String] Input feature layer
        '(2) joinFLayer        : [String] Feature layer to be joined
        '(3) inFieldName       : [String] Key field of the input feature layer
        '(4) joinFieldName     : [String] Key field of the join feature layer

        'Variable declarations
        Dim pInFLayer As IFeatureLayer
        Dim pJoinFLayer As IFeatureLayer
        Dim pInFClass As IFeatureClass
        Dim pJoinFClass As IFeatureClass
        Dim pInFields As IFields
        Dim pJoinFields As IFields
        Dim pInField As IField
        Dim pJoinField As IField
        Dim iInIndex As Integer
        Dim iJoinIndex As Integer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pAddJoin As AddJoin
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strJoinTable As String
        Dim strWorkspacePath As String

        pInFLayer = GetFLayerByName(inFLayer)
        pJoinFLayer = GetFLayerByName(joinFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get the key fields
        pInFClass = pInFLayer.FeatureClass
        pInFields = pInFClass.Fields
        ' A key field missing from either layer gives index -1, and Field(-1) fails.
        iInIndex = pInFClass.FindField(inFieldName)
        pInField = pInFields.Field(iInIndex)
        pJoinFClass = pJoinFLayer.FeatureClass
        pJoinFields = pJoinFClass.Fields
        iJoinIndex = pJoinFClass.FindField(joinFieldName)
        pJoinField = pJoinFields.Field(iJoinIndex)

        'Get reference layer properties
        pRefGeoDataset = pInFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        ' The join table path is the input layer's workspace plus the join layer's display name.
        ' The join layer's class must therefore sit in that workspace under that name.
        strJoinTable = strWorkspacePath & "\" & pJoinFLayer.Name

        'Add join
        gp = New Geoprocessor
        pAddJoin = New AddJoin
        pAddJoin.in_layer_or_view = pInFLayer
        pAddJoin.join_table = strJoinTable
        pAddJoin.in_field = pInField.Name
        pAddJoin.join_field = pJoinField.Name

        'Execute GP
        gp.Execute(pAddJoin, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub RemoveJoinGP(ByVal inFLayer As String, ByVal joinFLayer As String)

        'Removes the join of the join feature layer from the input feature layer

        '(1) inFLayer          : [String] Input feature layer
        '(2) joinFLayer        : [String] Joined feature layer

        'Variable declarations
        Dim pInFLayer As IFeatureLayer
        Dim pJoinFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pRemoveJoin As RemoveJoin
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strJoinName As String
        Dim strWorkspacePath As String

        pInFLayer = GetFLayerByName(inFLayer)
        pJoinFLayer = GetFLayerByName(joinFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get reference layer properties
        pRefGeoDataset = pInFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strJoinName = pJoinFLayer.Name

        'Remove join
        gp = New Geoprocessor
        pRemoveJoin = New RemoveJoin
        pRemoveJoin.in_layer_or_view = inFLayer
        ' The join is removed by the join layer's name. in_layer_or_view gets the input layer
        ' name, not the layer object.
        pRemoveJoin.join_name = strJoinName

        'Execute GP
        gp.Execute(pRemoveJoin, pTrkCan)

    End Sub

#End Region

#Region "Geoprocessor Helpers"
    '*************************************************************************************************************
    Public Sub NearGP(ByVal inFLayer As String)

        'Calculates for each feature the distance to the nearest other feature of the same layer

        '(1) inFLayer          : [String] Input point feature layer

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pNear As Near
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strInFeat As String
        Dim strNearFeat As String
        Dim strWorkspacePath As String
        Dim bLocation As Boolean
        Dim bAngle As Boolean

        'Get reference layer
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get reference layer properties
        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        ' Input and near features are the same class, so the Near tool finds each point's nearest
        ' other point. NEAR_DIST is 0 only where another point shares the location, and
        ' DuplicateCheck reads that field. The path joins the workspace path and the layer's
        ' display name, so the layer must carry its feature class name.
        strInFeat = strWorkspacePath & "\" & pRefFLayer.Name
        strNearFeat = strWorkspacePath & "\" & pRefFLayer.Name
        bLocation = True
        bAngle = True

        'Find nearest features
        gp = New Geoprocessor
        pNear = New Near
        pNear.in_features = strInFeat
        pNear.near_features = strNearFeat
        ' CStr passes the text "True" for both options. With location and angle on, Near also
        ' writes the near point's coordinates and the angle.
        pNear.location = CStr(bLocation)
        pNear.angle = CStr(bAngle)

        'Execute GP
        gp.Execute(pNear, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub CreateFCGP(ByVal refFLayer As String, ByVal outFName As String, ByVal GeomType As String)

        'Creates a new feature class in the workspace of the reference layer, with its spatial reference

        '(1) refFLayer         : [String] Reference feature layer
        '(2) outFName          : [String] Name of the new feature class
        '(3) GeomType          : [String] Geometry type of the new feature class

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pLayerGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pCreateFC As CreateFeatureclass
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strWorkspacePath As String

        'Get reference layer
        pRefFLayer = GetFLayerByName(refFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get reference layer properties
        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName
        ' The spatial reference is taken from the layer, not the feature class.
        pLayerGeoDataset = pRefFLayer
        pSpatialRef = pLayerGeoDataset.SpatialReference

        'Create feature class
        gp = New Geoprocessor
        pCreateFC = New CreateFeatureclass
        pCreateFC.out_path = pRefWorkspace
        pCreateFC.out_name = outFName
        pCreateFC.geometry_type = GeomType
        pCreateFC.spatial_reference = pSpatialRef

        'Execute GP
        gp.Execute(pCreateFC, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub MPart2SPartGP(ByVal inFLayer As String, ByVal outFLayerName As String)

        'Splits multipart features into singlepart features

        '(1) inFLayer          : [String] Input feature layer
        '(2) outFLayerName     : [String] Output feature class name

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pMPart2SPart As MultipartToSinglepart
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strOutFLName As String
        Dim strWorkspacePath As String

        'Get reference layer
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get reference layer properties
        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        ' The output is written to the input layer's workspace.
        strOutFLName = strWorkspacePath & "\" & outFLayerName

        'Explode multipart features
        gp = New Geoprocessor
        pMPart2SPart = New MultipartToSinglepart
        pMPart2SPart.in_features = pRefFLayer
        pMPart2SPart.out_feature_class = strOutFLName

        'Execute GP
        gp.Execute(pMPart2SPart, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub DissolveGP(ByVal inFLayer As String, ByVal outFLayerName As String, ByVal dissFields As Boolean, _
                          ByVal Fields As String, ByVal allowMultipart As Boolean)

        'Dissolves the features of a layer, optionally by the given fields

        '(1) inFLayer          : [String] Input feature layer
        '(2) outFLayerName     : [String] Output feature class name
        '(3) dissFields        : [Boolean] Dissolve by the given fields
        '(4) Fields            : [String] Dissolve fields
        '(5) allowMultipart    : [Boolean] Allow multipart output features

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pDissolve As Dissolve
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strOutFLName As String
        Dim strWorkspacePath As String

        'Get reference layer
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        'Get reference layer properties
        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strOutFLName = strWorkspacePath & "\" & outFLayerName

        'Dissolve layer
        gp = New Geoprocessor
        pDissolve = New Dissolve
        pDissolve.in_features = pRefFLayer
        pDissolve.out_feature_class = strOutFLName
        ' Without dissFields no dissolve field is set, and Dissolve merges all features into one.
        If dissFields Then
            pDissolve.dissolve_field = Fields
        End If
        ' CStr gives the text "True" or "False".
        pDissolve.multi_part = CStr(allowMultipart)

        'Execute GP
        gp.Execute(pDissolve, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub MergeGP(ByVal refLayer As String, ByVal strLMIn As String, ByVal outFLayer As String)

        'Merges a list of feature layers

        '(1) refLayer         : [String] The reference layer used to determine the output workspace
        '(2) strLMIn          : [String] List of one or more feature layers to be merged
        '(3) outFLayer        : [String] New merged layer

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pMergeObject As Merge
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strMergedLName As String
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer = GetFLayerByName(refLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        ' The merged output lands in refLayer's workspace, not necessarily where the inputs are.
        strMergedLName = strWorkspacePath + "\" + outFLayer

        'Merge layers
        gp = New Geoprocessor
        pMergeObject = New Merge
        With pMergeObject
            .inputs = strLMIn
            .output = strMergedLName
        End With

        'Execute GP
        gp.Execute(pMergeObject, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub IntersectGP(ByVal inFLayer As String, ByVal outFLayer As String, ByVal outType As String)

        'Intersects the features of the input layer

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pIntersectObject As Intersect
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strInFeatures As String
        Dim strOutFeatures As String
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        ' in_features is the layer's name, not a path or the layer object.
        strInFeatures = pRefFLayer.Name
        strOutFeatures = strWorkspacePath + "\" + outFLayer

        'Perform intersect
        gp = New Geoprocessor
        pIntersectObject = New Intersect
        With pIntersectObject
            .in_features = strInFeatures
            .out_feature_class = strOutFeatures
            .output_type = outType
        End With

        'Execute GP
        gp.Execute(pIntersectObject, pTrkCan)
    End Sub

    '*************************************************************************************************************
    Public Sub RemoveFLayer(ByVal FLayer As String)

        'Disconnects a feature layer from its data and removes it from the map

        Dim pFLayer As IFeatureLayer
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pLayer As ILayer
        Dim pDataLayer As IDataLayer2

        pFLayer = GetFLayerByName(FLayer)
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pLayer = pFLayer
        pDataLayer = pLayer
        ' The layer's link to its data is dropped before it leaves the map.
        pDataLayer.Disconnect()
        pMxDoc.FocusMap.DeleteLayer(pLayer)

    End Sub

    '*************************************************************************************************************
    Public Function GetSelectionCount(ByVal inFLayer As String) As Integer

        'Returns the number of selected features in a feature layer

        '(1) inFLayer          : [String] Feature layer to be used

        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pFSel As IFeatureSelection

        'Set feature layer
        pFLayer = GetFLayerByName(inFLayer)
        pFSel = pFLayer
        Return pFSel.SelectionSet.Count

    End Function

    '*************************************************************************************************************
    Public Function ValidateString(ByVal NameToCheck As String, _
                                   ByVal FormInputFieldName As String, ByVal FormInputFile As String) As Boolean

        'Checks that the name given is a valid name.  If the name is not valid, returns false; otherwise, returns true.

        '(1) NameToCheck       : [String] The name to be checked
        '(2) FormInputFieldName: [String] The name of the textbox where the user entered the name
        '(3) InputFile         : [String] The reference name to be used 

        'Catch null entries
        If NameToCheck = "" Then
            MsgBox("No parameter '" & FormInputFieldName & "' entered.", 48, "Invalid Parameter")
            ValidateString = False
            Exit Function
        End If

        'Check for invalid characters
        If InStr(NameToCheck, "`") > 0 Or InStr(NameToCheck, "~") > 0 Or InStr(NameToCheck, "@") > 0 Or _
           InStr(NameToCheck, "#") > 0 Or InStr(NameToCheck, "$") > 0 Or InStr(NameToCheck, "%") > 0 Or _
           InStr(NameToCheck, "^") > 0 Or InStr(NameToCheck, "&") > 0 Or InStr(NameToCheck, "*") > 0 Or _
           InStr(NameToCheck, "(") > 0 Or InStr(NameToCheck, ")") > 0 Or InStr(NameToCheck, "-") > 0 Or _
           InStr(NameToCheck, "+") > 0 Or InStr(NameToCheck, "|") > 0 Or InStr(NameToCheck, "\") > 0 Or _
           InStr(NameToCheck, ",") > 0 Or InStr(NameToCheck, "<") > 0 Or InStr(NameToCheck, ">") > 0 Or _
           InStr(NameToCheck, "?") > 0 Or InStr(NameToCheck, "{") > 0 Or InStr(NameToCheck, "}") > 0 Or _
           InStr(NameToCheck, ".") > 0 Or InStr(NameToCheck, "!") > 0 Or InStr(NameToCheck, "'") > 0 Or _
           InStr(NameToCheck, "[") > 0 Or InStr(NameToCheck, "]") > 0 Or InStr(NameToCheck, ":") > 0 Or _
           InStr(NameToCheck, ";") > 0 Or InStr(NameToCheck, " ") > 0 Or InStr(NameToCheck, """") > 0 Or _
           InStr(NameToCheck, "/") > 0 Then
            MsgBox("Invalid paramter '" & FormInputFieldName & "'." & vbCrLf & "Avoid using spaces or any of " & _
                   "the following characters:" & vbCrLf & vbCrLf & _
                   "          `~@#$%^&*()-+|\/,<>?{}.!'[]:;", 48, "Invalid Parameter")
            ValidateString = False
            Exit Function
        End If

        'Check if the value matches the already existing file
        If Not FormInputFile = "" Then
            ' The comparison ignores case: "Craters" equals "CRATERS".
            If UCase(NameToCheck) = UCase(FormInputFile) Then
                MsgBox("Parameter '" & FormInputFieldName & "' cannot be the same as input file name.", 48, _
                       "Invalid Parameter")
                ValidateString = False
                Exit Function
            End If
        End If

        ValidateString = True 'Validation successful

    End Function

#End Region
#End Region

#Region "Text Report and Calculation Helper Code"

#Region "Written Report (Common To All or Several Analysis Tools)"
    '*************************************************************************************************************
    Public Function SumProgramHeader(ByVal sProgram As String, _
                                      ByVal sDate As String, ByVal sTime As String) As String

        'Write the program header used in the output report

        'Variable declarations
        Dim sHrLine As String
        Dim sInfo As String
        Dim sContent As String

        ' sHrLine has no placeholder, so the "=" passed to String.Format below is ignored. The
        ' rule is the 81 "=" characters themselves.
        sHrLine = Space(1) & StrDup(81, "=")
        ' {1,-36} pads the program name left-aligned to 36 characters and {3,-12} pads the date to
        ' 12, which puts "Date:" and "Time:" in fixed columns.
        sInfo = Space(1) & "{0}" & Space(1) & "{1,-36}{2}" & _
                Space(1) & "{3,-12}{4}" & Space(1) & "{5}"

        sContent = ""
        sContent = sContent & vbCrLf & String.Format(sHrLine, "=")
        sContent = sContent & vbCrLf & " LARGE CRATER CLUSTER (MIROVIO) ANALYSIS"
        sContent = sContent & vbCrLf & String.Format(sHrLine, "=")
        sContent = sContent & vbCrLf
        sContent = sContent & vbCrLf & String.Format(sInfo, "Program:", sProgram, _
                      "Date:", sDate, "Time:", sTime)
        sContent = sContent & vbCrLf
        SumProgramHeader = sContent

    End Function

    '*************************************************************************************************************
    Public Function SumEndProgram(ByVal sContent As String, ByVal sSDate As String, _
                                           ByVal sSTime As String) As String

        'Write and return content of the end program section of output report

        Dim sRTime As String
        Dim sRDate As String

        ' Seconds carry milliseconds as a fraction, e.g. 14:5:7.25. Seconds() expects exactly this
        ' H:M:S layout, and the date as M/D/YYYY from the next line.
        sRTime = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & _
                 (Now.Second + (Now.Millisecond / 1000)).ToString
        sRDate = Now.Month.ToString & "/" & Now.Day.ToString & "/" & Now.Year.ToString
        SumEndProgram = vbCrLf & vbCrLf & Space(1) & sContent & vbCrLf & vbCrLf & _
                            SumProgramRunTime(sRTime, sRDate, sSTime, sSDate)

    End Function

    '*************************************************************************************************************
    Public Function SumProgramRunTime(ByVal sCTime As String, ByVal sCDate As String, _
                                      ByVal sSTime As String, ByVal sSDate As String) As String

        'Write and return the program end section of output report

        'Variable declarations
        Dim sSS1 As String
        Dim sSS2 As String
        Dim sSS4 As String
        Dim sStarLine As String
        Dim sSD As String
        Dim dSeconds As Double
        Dim dMin As Single
        Dim dHr As Single
        Dim dDay As Single

        'Get run time
        sSS1 = "{0}" & Space(1) & "{1,2}" & Space(1) & "{2}" & _
               Space(2) & "{3,2}" & Space(1) & "{4}" & _
               Space(2) & "{5,2}" & Space(1) & "{6}" & _
               Space(2) & "{7,6:F3}" & Space(1) & "{8}"
        sSS2 = Space(2) & "{0,11:F3}" & Space(1) & "{1}" & "{2,11:F4}" & _
               Space(1) & "{3}" & "{4,10:F5}" & Space(1) & "{5}" & _
               "{6,9:F6}" & Space(1) & "{7}"
        sSS4 = Space(1) & StrDup(81, "=")
        sStarLine = Space(1) & StrDup(81, "*")

        'Send output to report file
        sSD = ""
        sSD = sSD & vbCrLf & String.Format(sSS4, "=")
        sSD = sSD & vbCrLf & " Program start time and date:  " & sSTime & " on " & sSDate
        sSD = sSD & vbCrLf & " Program end time and date:    " & sCTime & " on " & sCDate

        'Calculated program runtime
        dSeconds = Seconds(sSTime, sSDate, sCTime, sCDate)
        ' dDay, dHr and dMin are Single, so they carry about 7 significant digits.
        dDay = dSeconds / 86400
        dHr = dSeconds / 3600
        dMin = dSeconds / 60
        sSD = sSD & vbCrLf & String.Format(sStarLine, "*")
        ' Each unit shows what remains after the whole larger units. Example: 3,725.5 s gives 0 d
        ' 1 hr 2 min 5.5 sec, and the next line gives 3725.500 sec = 62.0917 min = 1.03486 hr =
        ' 0.043119 d.
        sSD = sSD & vbCrLf & String.Format(sSS1, " Program run time:", Int(dDay), "d", _
                           Math.Truncate(((dSeconds - (Math.Truncate(dDay) * 86400)) / 3600)), "hr", _
                           Math.Truncate((dSeconds - (Math.Truncate(dHr) * 3600)) / 60), "min", _
                           dSeconds - (Math.Truncate(dMin) * 60), "sec")
        sSD = sSD & vbCrLf & String.Format(sSS2, dSeconds, "sec =", dMin, "min =", _
                          dHr, "hr =", dDay, "d")

        sSD = sSD & vbCrLf & String.Format(sSS4, "=") & vbCrLf
        SumProgramRunTime = sSD

    End Function

    '*************************************************************************************************************
    Public Function GetFeatCountSumm(ByVal sText As String, ByVal sFLayer As String) As String

        'Returns a boxed summary of the number of selected features of a layer

        'Variables declarations
        Dim pFLayer As IFeatureLayer
        Dim pFSel As IFeatureSelection
        Dim pFClass As IFeatureClass
        Dim iSelNum As Integer
        Dim iLayNum As Integer
        Dim dNumPerc As Double
        Dim sString1 As String
        Dim sString2 As String

        'Get total number of points to be processed
        pFLayer = GetFLayerByName(sFLayer)
        pFClass = pFLayer.FeatureClass
        pFSel = pFLayer
        iSelNum = 0
        iLayNum = pFClass.FeatureCount(Nothing)
        ' With no selection the whole layer is counted, and the summary reads n/n (100.00%).
        If pFSel.SelectionSet.Count <> 0 Then
            iSelNum = pFSel.SelectionSet.Count
        Else
            iSelNum = iLayNum
        End If
        dNumPerc = 0

        ' Example: 25 of 200 selected gives 12.50%. An empty layer falls to the iSelNum = iLayNum
        ' branch and shows 0/0 (100.00%).
        If iSelNum > 0 And iLayNum > 0 Then
            dNumPerc = (iSelNum / iLayNum) * 100
        ElseIf iSelNum = iLayNum Then
            dNumPerc = 100
        ElseIf iSelNum = 0 And iLayNum > 0 Then
            dNumPerc = 0
        ElseIf iSelNum = 0 And iLayNum = 0 Then
            dNumPerc = 100
        Else
            dNumPerc = 0
        End If

        'Build string message
        sString1 = Space(2) & iSelNum.ToString & "/" & iLayNum.ToString & " (" & _
            String.Format("{0,0:F2}", Math.Round(dNumPerc, 2)) & "%)" & Space(2)
        sString2 = ""
        ' The box width follows the length of sString1, so it grows with the number of digits.
        sString2 = sString2 & vbCrLf & vbCrLf & Space(3) & sText & vbCrLf & Space(3) & StrDup(sString1.Length + 2, "_") & vbCrLf
        sString2 = sString2 & Space(3) & "|" & StrDup(sString1.Length, "-") & "|" & vbCrLf
        sString2 = sString2 & Space(3) & "|" & sString1 & "|" & vbCrLf
        sString2 = sString2 & Space(3) & "|" & StrDup(sString1.Length, "_") & "|" & vbCrLf
        Return sString2

    End Function

    '*************************************************************************************************************
    Public Function GetFeatureCount(ByVal sFLayer As String) As Integer

        'Returns the number of selected features, or of all features if none is selected

        'Variables declarations
        Dim pFLayer As IFeatureLayer
        Dim pFSel As IFeatureSelection
        Dim pFClass As IFeatureClass

        'Get total number of points to be processed
        pFLayer = GetFLayerByName(sFLayer)
        pFClass = pFLayer.FeatureClass
        pFSel = pFLayer
        ' Returns 0 only when nothing is selected and the layer is empty.
        If pFSel.SelectionSet.Count <> 0 Then
            GetFeatureCount = pFSel.SelectionSet.Count
        Else
            GetFeatureCount = pFClass.FeatureCount(Nothing)
        End If

    End Function

    '*************************************************************************************************************
    Public Sub ProgressDialogDispose(ByRef pProDlg As IProgressDialog2, ByRef pStepPro As IStepProgressor, _
        ByRef pTrkCan As ITrackCancel, ByRef pProDlgFact As IProgressDialogFactory)

        'Dispose progress dialog
        If pProDlg Is Nothing Then Exit Sub
        ' All four arguments are ByRef, so the caller's variables become Nothing. A Nothing dialog
        ' returns at once and leaves the other three untouched.
        pProDlg.HideDialog()
        pStepPro = Nothing
        pProDlg = Nothing
        pTrkCan = Nothing
        pProDlgFact = Nothing

    End Sub

    '*************************************************************************************************************
    Public Function GetTopResTable(ByVal sFLayer As String, ByVal sField1 As String, ByVal sField2 As String) As String

        'Return a table that contains the Craters with the 5 highest point densities

        'Variables declarations
        Dim pFLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pTableSort As ITableSort
        Dim pCrsr As ICursor
        Dim pRow As IRow
        Dim FieldNames(4) As String
        Dim FieldIndex(4) As Integer
        Dim iRCount As Integer
        Dim iFCount As Integer
        Dim ResTable(,) As String
        Dim i As Integer
        Dim ii As Integer

        'Variables for table creation
        Dim sOutputReport As String
        Dim sString1 As String
        Dim sString2 As String
        Dim sString3 As String
        Dim sString4 As String
        Dim sString5 As String

        'Sort table and retrieve first 5 rows
        pFLayer = GetFLayerByName(sFLayer)
        pFClass = pFLayer.FeatureClass

        pTableSort = New TableSort
        pTableSort.Table = pFClass
        pTableSort.Fields = sField1 & "," & sField2
        ' Rows are ordered by sField1 descending, with ties broken by sField2 ascending. The first
        ' rows of that order fill the table.
        pTableSort.Ascending(sField1) = False
        pTableSort.Ascending(sField2) = True
        pTableSort.Sort(Nothing)

        'Get the number of columns and rows for the new table
        FieldNames(0) = pFClass.OIDFieldName
        ' These four field names are fixed, and the layer needs all of them whatever sField1 and
        ' sField2 are. FindField returns -1 for a missing one, and reading Value(-1) fails.
        FieldNames(1) = "B_JOID"
        FieldNames(2) = "B_PNT_COUNT"
        FieldNames(3) = "B_AREA_KM2"
        FieldNames(4) = "B_PNT_DENS"

        FieldIndex(0) = pFClass.FindField(FieldNames(0))
        FieldIndex(1) = pFClass.FindField(FieldNames(1))
        FieldIndex(2) = pFClass.FindField(FieldNames(2))
        FieldIndex(3) = pFClass.FindField(FieldNames(3))
        FieldIndex(4) = pFClass.FindField(FieldNames(4))

        iFCount = pTableSort.Table.RowCount(Nothing)

        If iFCount >= 5 Then
            ReDim ResTable(4, 5)
            For i = 0 To 4
                ResTable(i, 0) = FieldNames(i)
            Next
            For i = 0 To 4
                ' Rows is reopened for every column, so each column reads the same leading rows in
                ' the same order.
                pCrsr = pTableSort.Rows
                For ii = 1 To 5
                    pRow = pCrsr.NextRow
                    ResTable(i, ii) = pRow.Value(FieldIndex(i)).ToString
                Next
            Next
        Else
            ' With fewer than five rows there is one data row per feature. Index 0 of the second
            ' dimension is always the header row.
            ReDim ResTable(4, iFCount)
            For i = 0 To 4
                ResTable(i, 0) = FieldNames(i)
            Next
            For i = 0 To 4
                pCrsr = pTableSort.Rows
                For ii = 1 To iFCount
                    pRow = pCrsr.NextRow
                    ResTable(i, ii) = pRow.Value(FieldIndex(i)).ToString()
                Next
            Next

        End If

        'Add strings and lines to report
        sString4 = Space(3) & StrDup(FieldNames(0).Length + FieldNames(1).Length + FieldNames(2).Length + _
              FieldNames(3).Length + FieldNames(4).Length + 6, "_")
        sString1 = Space(3) & "|{0}|{1}|{2}|{3}|{4}|"
        sString2 = Space(3) & "|" & StrDup(FieldNames(0).Length + FieldNames(1).Length + FieldNames(2).Length + _
              FieldNames(3).Length + FieldNames(4).Length + 4, "-") & "|"
        ' Widths 6, 11, 10 and 10 equal the lengths of the fixed header names, and the rules are
        ' drawn from the header name lengths plus the bars. The first column is 8 wide whatever
        ' the OID field name's length.
        sString3 = Space(3) & "|{0,8}|{1,6}|{2,11}|{3,10:F1}|{4,10:F4}|"
        sString5 = Space(3) & "|" & StrDup(FieldNames(0).Length + FieldNames(1).Length + FieldNames(2).Length + _
              FieldNames(3).Length + FieldNames(4).Length + 4, "_") & "|"

        sOutputReport = ""
        iRCount = ResTable.GetUpperBound(1)

        'Add title
        sOutputReport = sOutputReport & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString4, "_") & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, ResTable(0, 0), ResTable(1, 0), ResTable(2, 0), _
              ResTable(3, 0), ResTable(4, 0)) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString2, "-") & vbCrLf

        ' Rows 1 to iRCount - 1 are each followed by a dashed rule. The last row is written after
        ' the loop and closed with the underscore rule instead.
        If iRCount > 1 Then
            For i = 1 To iRCount - 1
                sOutputReport = sOutputReport & String.Format(sString3, ResTable(0, i), ResTable(1, i), ResTable(2, i), _
                      Math.Round(CType(ResTable(3, i), Double), 1), CType(ResTable(4, i), Double)) & vbCrLf
                sOutputReport = sOutputReport & String.Format(sString2, "-") & vbCrLf
            Next
        End If

        ' With no features there is no data row, only the header.
        If iRCount > 0 Then
            sOutputReport = sOutputReport & String.Format(sString3, ResTable(0, iRCount), ResTable(1, iRCount), ResTable(2, iRCount), _
               Math.Round(CType(ResTable(3, iRCount), Double), 1), CType(ResTable(4, iRCount), Double)) & vbCrLf
        End If
        sOutputReport = sOutputReport & String.Format(sString5, "_") & vbCrLf
        sOutputReport = sOutputReport & vbCrLf

        'Return table with 5 highest point density
        Return sOutputReport

    End Function

    '*************************************************************************************************************
    Public Sub SaveSummaryReport(ByVal sFileName As String, ByVal sText As String)

        'Saves summary report as a text file

        'Variable declarations
        Dim iMsgResults As MsgBoxResult
        Dim sInitialFileName As String
        Dim SaveFile As System.Windows.Forms.SaveFileDialog

        iMsgResults = MsgBox("Save a summary file of the analysis?", MsgBoxStyle.YesNo, "Summary File")
        If iMsgResults = MsgBoxResult.No Then Exit Sub

        'Initialize the inital file name string to the summary file
        sInitialFileName = sFileName + "_SUM"
        'Instatiate the file dialog
        SaveFile = New System.Windows.Forms.SaveFileDialog

        'Setting the save file dialog properties
        With SaveFile
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .CheckFileExists = False
            .CheckPathExists = True
            .CreatePrompt = False
            .DefaultExt = ".txt"
            ' For example, sFileName "Run1" proposes Run1_SUM, with .txt added by AddExtension.
            .FileName = sInitialFileName
            .Filter = "text files (*.txt)|*.txt"
            .FilterIndex = 1
            ' The user is asked before an existing file is replaced. WriteAllText then overwrites
            ' it entirely.
            .OverwritePrompt = True
            .RestoreDirectory = True
            .ShowHelp = False
            .SupportMultiDottedExtensions = False
            .Title = "Save Summary File"
            .ValidateNames = True
        End With

        'Show the save file dialog
        If SaveFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            'Write the summary information out to the text file
            System.IO.File.WriteAllText(SaveFile.FileName, sText)

            'Ask user whether they want to open the summary file
            iMsgResults = MsgBox("Open summary file?", MsgBoxStyle.YesNo, "Summary File")
            'Open the text file if it exists
            If iMsgResults = MsgBoxResult.Yes Then
                If System.IO.File.Exists(SaveFile.FileName) Then
                    ' Process.Start opens the file with the program associated with .txt files.
                    System.Diagnostics.Process.Start(SaveFile.FileName)
                End If
            End If
        End If

    End Sub

#End Region

#Region "Written Report (Helpers)"
    '*************************************************************************************************************
    Public Function CalcStats(ByVal Title As String, ByVal inFLayer As String, ByVal FieldName As String) As String

        'Calculates basic statistics and returns them as a text report

        'Variable declarations
        Dim pFLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pFCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim iCount As Integer
        Dim iFieldIndex As Integer
        Dim i As Integer
        Dim pFields As IFields
        Dim dMedian As Double
        Dim dLowerQuartile As Double
        Dim dUpperQuartile As Double
        Dim dRange As Double
        Dim dMean As Double
        Dim dIQR As Double
        Dim dStDev As Double
        Dim dMin As Double = Nothing
        Dim dMax As Double = Nothing
        Dim dArrayT As Double = Nothing
        Dim dSum As Double = 0
        Dim dFeatureValue As Double
        Dim dFeatureValueArr() As Double
        Dim sOutputReport As String
        Dim sString1 As String
        Dim sString2 As String
        Dim sString3 As String
        Dim sString4 As String

        'get reference layer properties
        pFLayer = GetFLayerByName(inFLayer)
        pFClass = pFLayer.FeatureClass
        pFields = pFClass.Fields
        pFCursor = pFClass.Search(Nothing, False)

        iFieldIndex = pFields.FindField(FieldName)

        sOutputReport = ""

        pFeature = pFCursor.NextFeature
        ' iCount is the last index (feature count - 1), not the count, and the report prints
        ' iCount + 1. An empty layer leaves pFeature as Nothing, so the next line throws. A null
        ' field value fails the Double conversion.
        iCount = pFClass.FeatureCount(Nothing) - 1
        ReDim dFeatureValueArr(iCount)
        dMin = pFeature.Value(iFieldIndex)
        dMax = pFeature.Value(iFieldIndex)

        'get range, mean and median
        For i = 0 To iCount
            dFeatureValue = pFeature.Value(iFieldIndex)
            dFeatureValueArr(i) = dFeatureValue
            dArrayT = dArrayT + dFeatureValue
            pFeature = pFCursor.NextFeature
        Next

        dMean = dArrayT / (iCount + 1)

        'Sort the values in ascending order
        Array.Sort(dFeatureValueArr)
        dMin = dFeatureValueArr(dFeatureValueArr.GetLowerBound(0))
        dMax = dFeatureValueArr(dFeatureValueArr.GetUpperBound(0))

        dRange = dMax - dMin

        'Get standard deviation
        dSum = 0.0
        ' A second cursor re-reads the values to sum the squared deviations from the mean.
        pFCursor = pFClass.Search(Nothing, False)
        pFeature = pFCursor.NextFeature
        For i = 0 To iCount
            dFeatureValue = pFeature.Value(iFieldIndex)
            dSum = dSum + ((dFeatureValue - dMean) ^ 2)
            pFeature = pFCursor.NextFeature
        Next

        ' Dividing by iCount (n - 1) gives the sample standard deviation. Example: values 2, 4, 6
        ' have mean 4 and squared deviations summing to 8, so St Dev = √(8 / 2) = 2. With one
        ' feature this is 0 / 0 and prints as NaN.
        dStDev = Sqrt(dSum / iCount)

        'Median, 1st quartile, and 3rd quartile
        If Math.IEEERemainder(i, 2) = 0 Then
            ' After the loop, i equals iCount + 1, the number of values, so the test picks the
            ' even-count branch. Each value is the mean of the two values around the position,
            ' so indices are rounded down: sorted 1, 2, 3, 4 (iCount 3) give median (2 + 3) / 2.
            ' Odd-count example: sorted 1, 3, 5, 7, 9 (iCount 4) give median index 2 → 5,
            ' quartile indices 1 and 3 → 3 and 7, and IQR 4.
            dMedian = (dFeatureValueArr(CInt(Math.Floor(iCount * 0.5))) + dFeatureValueArr(CInt(Math.Floor(iCount * 0.5 + 1)))) / 2
            dLowerQuartile = (dFeatureValueArr(CInt(Math.Floor(iCount * 0.25))) + dFeatureValueArr(CInt(Math.Floor(iCount * 0.25 + 1)))) / 2
            dUpperQuartile = (dFeatureValueArr(CInt(Math.Floor(iCount * 0.75))) + dFeatureValueArr(CInt(Math.Floor(iCount * 0.75 + 1)))) / 2
        Else
            dMedian = dFeatureValueArr(CInt(Math.Round(iCount * 0.5)))
            dLowerQuartile = dFeatureValueArr(CInt(Math.Round(iCount * 0.25)))
            dUpperQuartile = dFeatureValueArr(CInt(Math.Round(iCount * 0.75)))
        End If

        'Interquartile range
        dIQR = dUpperQuartile - dLowerQuartile

        'Add strings and lines to report
        sString4 = Space(3) & StrDup(39, "_")
        ' {0,-20}, "=" and {2,16:F4} fill 20 + 1 + 16 = 37 columns, the width between the bars in
        ' the rule lines below.
        sString1 = Space(3) & "|{0,-20}{1}{2,16:F4}|"
        sString2 = Space(3) & "|" & StrDup(37, "-") & "|"
        sString3 = Space(3) & "|" & StrDup(37, "_") & "|"

        sOutputReport = sOutputReport & vbCrLf & vbCrLf
        sOutputReport = sOutputReport & Space(3) & "STATS: " & Title & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString4, "_") & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "Population total", "=", iCount + 1) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString2, "-") & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "  0% Min", "=", dMin) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, " 25% Lower quartile", "=", dLowerQuartile) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, " 50% Median", "=", dMedian) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, " 75% Upper quartile", "=", dUpperQuartile) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "100% Max", "=", dMax) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString2, "-") & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "Range", "=", dRange) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "Mean", "=", dMean) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "St Dev", "=", dStDev) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString1, "Interquartile range", "=", dIQR) & vbCrLf
        sOutputReport = sOutputReport & String.Format(sString3, "_") & vbCrLf
        CalcStats = sOutputReport

    End Function

    '*************************************************************************************************************
    Public Function Seconds(ByVal sSTime As String, ByVal sSDate As String, _
                            ByVal sCTime As String, ByVal sCDate As String) As Double

        'Measures the time it took to run the program

        'Get day value
        Dim iMPosS As Integer = sSDate.IndexOf("/")
        ' This takes the text between the first and second "/". In the M/D/YYYY strings built by
        ' SumEndProgram, that is the day of the month, counted as 86,400 s per unit. Month and
        ' year are not read.
        Dim dSDay As Double = sSDate.Substring(iMPosS + 1, sSDate.IndexOf("/", iMPosS + 1) - (iMPosS + 1))

        'Get Hour & min  & sec
        iMPosS = sSTime.IndexOf(":")
        Dim dSHour As Double = sSTime.Substring(0, iMPosS)
        Dim iMPosSa As Integer = sSTime.IndexOf(":", iMPosS + 1)
        Dim dSMin As Double = sSTime.Substring(iMPosS + 1, sSTime.IndexOf(":", iMPosS + 1) - (iMPosS + 1))
        ' Everything after the second ":" is the seconds value, fraction included, as
        ' SumEndProgram writes it (e.g. "7.25"). The parts are converted to Double implicitly, so
        ' a missing ":" or "/" throws.
        Dim dSSec As Double = sSTime.Substring(iMPosSa + 1, sSTime.Length - 1 - iMPosSa)

        'Calculate Seconds
        Dim dStartSeconds As Double = (dSDay * 86400) + (dSHour * 3600) + (dSMin * 60) + dSSec

        'Get day value
        Dim iMPosC As Integer = sCDate.IndexOf("/")
        ' The completion stamp is parsed the same way. Example: start 9:59:58.5 and end 10:0:1.25
        ' on the same day give 36001.25 - 35998.5 = 2.75 s.
        Dim dCDay As Double = sCDate.Substring(iMPosC + 1, sCDate.IndexOf("/", iMPosC + 1) - (iMPosC + 1))

        'Get Hour & min
        iMPosC = sCTime.IndexOf(":")
        Dim dCHour As Double = sCTime.Substring(0, iMPosC)
        Dim iMPosCa As Integer = sCTime.IndexOf(":", iMPosC + 1)
        Dim dCMin As Double = sCTime.Substring(iMPosC + 1, sCTime.IndexOf(":", iMPosC + 1) - (iMPosC + 1))
        Dim dCSec As Double = sCTime.Substring(iMPosCa + 1, sCTime.Length - 1 - iMPosCa)

        'Calculate Seconds
        Dim dCompleteSeconds As Double = (dCDay * 86400) + (dCHour * 3600) + (dCMin * 60) + dCSec

        'Calculate time difference in seconds
        Seconds = dCompleteSeconds - dStartSeconds

    End Function

#End Region
#End Region

#Region "Spatial Statistics Helpers"

#Region "Editor Helpers"
    '**************************************************************************************************************
    Public Sub ChangePointSymbol(ByVal inFLayer As String)

        'Changes the point symbol to simple red circle

        'Variable declarations
        Dim pDoc As IDocument
        Dim pFLayer As IFeatureLayer
        Dim pGeoFeatLyr As IGeoFeatureLayer
        Dim pMxDoc As IMxDocument
        Dim iRedForm As Integer
        Dim pRGBColor As IRgbColor
        Dim pSimpleRend As ISimpleRenderer
        Dim pSimpMark As ISimpleMarkerSymbol

        'Get required arguments
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pFLayer = GetFLayerByName(inFLayer)
        pGeoFeatLyr = pFLayer

        'Create a new simple marker symbol
        iRedForm = 255
        pRGBColor = New RgbColor
        pRGBColor.RGB = RGB(iRedForm, 0, 0)
        pSimpMark = New SimpleMarkerSymbol

        'Change point feature point layer to simple red circle points
        With pSimpMark
            .Color = pRGBColor
            .Style = esriSimpleMarkerStyle.esriSMSCircle
            .Size = 4
        End With

        'Create simple renderer using the previously defines simple marker symbol 
        pSimpleRend = New SimpleRenderer
        With pSimpleRend
            .Symbol = pSimpMark
        End With

        'Apply simple renderer to repace original feature layer rendering (symbology)
        pGeoFeatLyr.Renderer = pSimpleRend
        pMxDoc.UpdateContents()
        pMxDoc.ActiveView.Refresh()

    End Sub

#End Region

#Region "Spatial Statistics Helper Tools"

    '*************************************************************************************************************
    Public Sub CollectEventsGP(ByVal inFLayer As String, ByVal outFLayer As String)

        'Create a point feature layer with a 'weight' (an extra field that stores a number of total points per unique location) variable

        '(1) inFLayer          : [String] Input point feature layer
        '(2) outFLayer         : [String] Output point feature layer

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim gp As Geoprocessor
        Dim pCollectEvents As CollectEvents
        Dim pTrkCan As ITrackCancel
        Dim strInFeat As String
        Dim strOutFeat As String
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strInFeat = strWorkspacePath & "\" & pRefFLayer.Name
        strOutFeat = strWorkspacePath & "\" & outFLayer

        'Collect events
        gp = New Geoprocessor
        pCollectEvents = New CollectEvents
        With pCollectEvents
            ' The output points carry an ICOUNT field with the number of input points at each
            ' unique location.
            .Input_Incident_Features = strInFeat
            .Output_Weighted_Point_Feature_Class = strOutFeat

        End With

        'Execute GP
        gp.Execute(pCollectEvents, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub MeanCenterGP(ByVal inFLayer As String, ByVal outFLayer As String, ByVal CaseField As String)

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim pMeanCenter As MeanCenter
        Dim gp As Geoprocessor
        Dim pTrkCan As ITrackCancel
        Dim strOutFLName As String
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strOutFLName = strWorkspacePath & "\" & outFLayer

        'Get the mean center for the input points
        gp = New Geoprocessor
        pMeanCenter = New MeanCenter
        With pMeanCenter
            .Input_Feature_Class = pRefFLayer
            .Output_Feature_Class = strOutFLName
            ' With a case field, one mean centre is written per distinct value.
            .Case_Field = CaseField
        End With

        'Execute GP
        gp.Execute(pMeanCenter, pTrkCan)
    End Sub

#End Region

#Region "Spatial Statistics Geoprocessor Wrapper"
    '*************************************************************************************************************
    Public Sub DirDisGP(ByVal inFLayer As String, ByVal outFLayerName As String, _
                        ByVal EllipseSize As String, ByVal CaseField As String)

        'Creates a elliptical feature layer that exemplifies the least distance to all selected feature 

        '(1) inFLayer          : [String] Input point feature layer to be used ns default for ellipse generation 
        '(2) outFLayerName     : [String] Output elliptical feature layer generated
        '(3) EllipseSize       : [String] Size of ellipse generated
        '(4) CaseField         : [String] Attribute table field used to split the original feature layer into multiple case feature layer 
        '                        from which to calculate ellipses from

        'Variable declarations
        Dim pRefFLayer As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim gp As Geoprocessor
        Dim pDirDis As DirectionalDistribution
        Dim pTrkCan As ITrackCancel
        Dim strOutFLName As String          'output feature layer name
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer = GetFLayerByName(inFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strOutFLName = strWorkspacePath & "\" & outFLayerName

        'Create directional distribution ellipses
        gp = New Geoprocessor
        pDirDis = New DirectionalDistribution
        With pDirDis
            ' The output ellipses carry CenterX, CenterY and Rotation fields, which RunGeodesics
            ' reads.
            .Input_Feature_Class = pRefFLayer
            .Output_Ellipse_Feature_Class = strOutFLName
            .Ellipse_Size = EllipseSize
            .Case_Field = CaseField
        End With

        'Execute GP
        gp.Execute(pDirDis, pTrkCan)

    End Sub

    '*************************************************************************************************************
    Public Sub SpatialJoinGP(ByVal targetFLayer As String, ByVal joinFLayer As String, _
                             ByVal outFLayerName As String, ByVal JoinOperation As String)

        'Perform a spatial join of the two input feature layers

        '(1) targetFLayer      : [String] Input target point feature layer
        '(2) joinFLayer        : [String] Input join point feature layer
        '(3) outFLayer         : [String] Output joined feature layer
        '(4) JoinOperation     : [String] Join type (JOIN_ONE_TO_ONE or JOIN_ONE_TO_MANY)

        'Variable declarations
        Dim pRefFLayer1 As IFeatureLayer
        Dim pRefFLayer2 As IFeatureLayer
        Dim pRefGeoDataset As IGeoDataset
        Dim pRefDataset As IDataset
        Dim pRefWorkspace As IWorkspace
        Dim gp As Geoprocessor
        Dim pJoin As SpatialJoin
        Dim pTrkCan As ITrackCancel
        Dim strOut As String
        Dim strWorkspacePath As String

        'Get reference layer properties
        pRefFLayer1 = GetFLayerByName(targetFLayer)
        pRefFLayer2 = GetFLayerByName(joinFLayer)

        'Set GP properties
        pTrkCan = New TrackCancel

        pRefGeoDataset = pRefFLayer1.FeatureClass
        pRefDataset = pRefGeoDataset
        pRefWorkspace = pRefDataset.Workspace
        strWorkspacePath = pRefWorkspace.PathName

        strOut = strWorkspacePath & "\" & outFLayerName

        'Perform spatial join
        gp = New Geoprocessor
        pJoin = New SpatialJoin
        With pJoin
            .target_features = pRefFLayer1
            .join_features = pRefFLayer2
            .out_feature_class = strOut
            .join_operation = JoinOperation
        End With

        'Execute GP
        gp.Execute(pJoin, pTrkCan)

    End Sub

#End Region
#End Region

#Region "Crater Trajectories"

#Region "Lam & Phi to B Lam & B Phi"

    Public Structure Lat2BLon2B
        Public Lat2B As Double
        Public Lon2B As Double
    End Structure

    '*************************************************************************************************************
    Public Function GetNewLatLon(ByVal Lat1 As Double, _
                                 ByVal Lon1 As Double, _
                                 ByVal Brng As Double, _
                                 ByVal Dist As Double, _
                                 ByVal semiMajorAxis As Double, _
                                 ByVal semiMinorAxis As Double) As Lat2BLon2B

        'Calculates the destination point from a start point, an initial bearing and a distance
        '   on the reference ellipsoid (direct Vincenty formula)

        'Variables declarations
        Dim pGCSProps As Lat2BLon2B
        ' Inputs and outputs are in decimal degrees. Dist is in the units of the axes. Brng is
        ' clockwise from north and is only used through its sine and cosine, so 370 acts as 10.
        Dim a As Double = semiMajorAxis
        Dim b As Double = semiMinorAxis
        Dim f As Double
        Dim U2 As Double
        Dim sigma As Double
        Dim sigma1 As Double
        Dim sinalpha As Double
        Dim sigma2 As Double
        Dim sigmam As Double
        Dim C As Double
        Dim lamda As Double
        Dim lamda1 As Double
        Dim A1 As Double
        Dim B1 As Double
        Dim DeltaSig As Double
        Dim DeltaTerm As Double
        Dim s As Double
        Dim FinalBrng As Double
        Dim tanU1 As Double
        Dim cosU1 As Double
        Dim sinU1 As Double
        Dim sinSigma As Double
        Dim cosSigma As Double
        Dim cos2SigmaM As Double
        Dim uSq As Double
        Dim cos2alpha As Double
        Dim FBrng1 As Double
        Dim sinAlpha1 As Double
        Dim cosAlpha1 As Double
        Dim phi1 As Double
        Dim x As Double

        'Define and set the ellipsoidal values
        f = (a - b) / a 'Ellipsoid flatenning  
        s = Dist
        FBrng1 = Brng * Pi / 180
        sinAlpha1 = Math.Sin(FBrng1)
        cosAlpha1 = Math.Cos(FBrng1)
        phi1 = Lat1 * Pi / 180

        tanU1 = (1 - f) * Math.Tan(phi1)
        cosU1 = 1 / Math.Sqrt(1 + (tanU1 ^ 2))
        sinU1 = tanU1 * cosU1
        ' sigma1 is the angular distance on the auxiliary sphere from the equator crossing to the
        ' start point along the geodesic.
        sigma1 = ATan2(tanU1, cosAlpha1)

        sinalpha = cosU1 * sinAlpha1
        cos2alpha = 1 - sinalpha * sinalpha
        uSq = cos2alpha * (a ^ 2 - b ^ 2) / b ^ 2

        A1 = 1 + uSq / 16384 * (4096 + uSq * (-768 + uSq * (320 - 175 * uSq)))
        B1 = uSq / 1024 * (256 + uSq * (-128 + uSq * (74 - 47 * uSq)))

        ' The first guess treats the path as lying on a sphere of radius b × A1. The loop refines
        ' it until two successive values differ by no more than 1e-12 rad, and it has no iteration
        ' cap.
        sigma = s / (b * A1) 'initial value for sigma
        sigma2 = 2 * Pi 'the value of sigma2 was set so that the following loop is initiated

        'will loop until the calculated current value for sigma and the previous value are essentially the same
        'below is the iterative loop
        While Math.Abs(sigma - sigma2) > 1.0E-12
            cos2SigmaM = Math.Cos(2 * sigma1 + sigma)
            sinSigma = Math.Sin(sigma)
            cosSigma = Math.Cos(sigma)
            C = (-3 + 4 * Math.Pow(sinSigma, 2)) * (-3 + 4 * Math.Pow(cos2SigmaM, 2))
            DeltaTerm = cosSigma * (-1 + 2 * Math.Pow(cos2SigmaM, 2)) - B1 / 6 * cos2SigmaM * C
            DeltaSig = B1 * sinSigma * (cos2SigmaM + B1 / 4 * DeltaTerm)
            sigma2 = sigma
            sigma = s / (b * A1) + DeltaSig
        End While

        'calculate ending Lat & Long
        x = sinU1 * sinSigma - cosU1 * cosSigma * cosAlpha1
        ' sinSigma, cosSigma and cos2SigmaM come from the last loop pass, so the loop must run at
        ' least once. The 2π start value of sigma2 ensures this unless s / (b × A1) is itself
        ' within 1e-12 of 2π.
        U2 = ATan2(sinU1 * cosSigma + cosU1 * sinSigma * cosAlpha1, (1 - f) * Math.Sqrt(sinalpha ^ 2 + x ^ 2))
        lamda1 = ATan2(sinSigma * sinAlpha1, cosU1 * cosSigma - sinU1 * sinSigma * cosAlpha1)
        C = f / 16 * cos2alpha * (4 + f * (4 - 3 * cos2alpha))
        sigmam = -1 + 2 * cos2SigmaM ^ 2
        sigmam = cos2SigmaM + C * cosSigma * sigmam
        sigmam = sigma + C * sinSigma * sigmam
        ' lamda is the longitude difference on the ellipsoid, in radians.
        lamda = lamda1 - (1 - C) * f * sinalpha * sigmam

        'final values
        FinalBrng = ATan2(sinalpha, -1 * x)

        'convert lat/long from radians to decimal degrees
        Dim Lat2B As Double = U2 * 180 / Pi
        ' The longitude is Lon1 plus the difference and is not wrapped, so values beyond ±180 come
        ' back as they are. CreateGeodesicLine detects crossings by this.
        Dim Lon2B As Double = Lon1 + lamda * 180 / Pi

        pGCSProps.Lat2B = Lat2B
        pGCSProps.Lon2B = Lon2B

        Return pGCSProps

    End Function

    '*************************************************************************************************************
    Public Function ATan2(ByVal y As Double, ByVal x As Double) As Double

        'Four-quadrant arc tangent of y / x

        ATan2 = 0

        ' The result lies in -π..π. x < 0 with y = 0 gives π, and x = y = 0 gives 0 rather than an
        ' error. Example: ATan2(1, -1) = π - π/4 = 3π/4.
        If x > 0 Then
            ATan2 = Math.Atan(y / x)
        ElseIf x < 0 Then
            If y = 0 Then
                ATan2 = Pi - Math.Atan(Math.Abs(y / x))
            Else
                ATan2 = Math.Sign(y) * (Pi - Math.Atan(Math.Abs(y / x)))
            End If
        Else
            If y = 0 Then
                ATan2 = 0
            Else
                ATan2 = Math.Sign(y) * Pi / 2
            End If
        End If

    End Function

    '*************************************************************************************************************
    Public Function ToDeg(ByVal Value As Double) As Double

        ToDeg = Value * (180 / Pi)

    End Function

    '*************************************************************************************************************
    Public Function ToRad(ByVal Value As Double) As Double

        ToRad = Value * (Pi / 180)

    End Function

    '*************************************************************************************************************
    Public Function CoriolisNewLon(ByVal OldLongitude As Double, ByVal EjectaVelocity As Double, ByVal Distance As Double) As Double

        'apply the Coriolis effect to the trajectory ejecta line. Returns the new Longitude value for the end of the ejecta line
        'input variables:
        '(1) OldLongitude              : [deg E] Original Longitude
        '(2) EjectaVelocity            : [m/s] Ejecta velocity. This value is the average velocty of landing ground track locations 
        '                                between primary crater and external ellipses
        '(3) Distance                  : Distance between primary crater center and new landing ground track location 


        'Variable declarations
        Dim RotationPeriod As Double 'sidereal rotation period [s]
        Dim FullRotation As Double 'angle of one full rotation [rad]
        Dim RotationRate As Double 'rotation rate [rad/s]
        Dim OldLongitudeRad As Double 'Orignal Longitude [rad]
        Dim NewLongitudeRad As Double 'New Longitude [rad]
        Dim EjectaTime As Double 'time to travel between ground track points 

        ' Distance must be in metres and EjectaVelocity in m/s for this to be seconds. A velocity
        ' of 0 makes the time infinite, or NaN at distance 0.
        EjectaTime = Distance / EjectaVelocity

        'Calculate rotation rate
        RotationPeriod = 88642.663
        FullRotation = 2 * Pi
        ' 2π / 88642.663 ≈ 7.088e-5 rad/s. Only longitude moves, eastward by rate × time, and the
        ' result is not wrapped back into -180..180. Example: 1,000,000 m at 1,000 m/s takes 1,000
        ' s, adding about 0.0709 rad, or 4.06° of longitude.
        RotationRate = FullRotation / RotationPeriod

        'Convert East Longitudes to Radians
        OldLongitudeRad = ToRad(OldLongitude)

        'Calculate new Longitude point
        NewLongitudeRad = OldLongitudeRad + RotationRate * EjectaTime

        'Convert Radians to East Longitudes
        CoriolisNewLon = ToDeg(NewLongitudeRad)

    End Function

#End Region

#Region "Create Geodesics"
    '*************************************************************************************************************
    Public Sub RunGeodesics(ByVal sFLayerEll As String, ByVal sFLayerTra As String, _
        ByVal bCEEJV As Boolean, ByVal sCEEJVVAL As String, _
        ByVal bTDDEG As Boolean, ByVal sTDDEGVAL As String, _
        ByVal bTDDIST As Boolean, ByVal sTDDISTVAL As String)

        'Creates for each selected ellipse the two trajectory lines from the ellipse center, 
        '   along the ellipse rotation and in the opposite direction

        'Variable declarations
        Dim pMxdoc As IMxDocument
        Dim pDoc As IDocument
        Dim pFields As IFields
        Dim pEllFLayer As IFeatureLayer
        Dim pEllFClass As IFeatureClass
        Dim pEllFCursor As IFeatureCursor
        Dim pSelect As ISelectionSet
        Dim pEllFeature As IFeature
        Dim iEllOID As Integer
        Dim pSelectEll As IFeatureSelection
        Dim dCenterX As Double
        Dim dCenterY As Double
        Dim dRotation As Double
        Dim iFieldIndex As Long

        pDoc = m_pApp.Document
        pMxdoc = pDoc

        'Get orignal ellipse feature layer and feature class
        pEllFLayer = GetFLayerByName(sFLayerEll)
        pEllFClass = pEllFLayer.FeatureClass
        pFields = pEllFClass.Fields
        pSelectEll = pEllFLayer

        'Loop through selected ellipses and get ellipse center 
        pSelect = pSelectEll.SelectionSet
        pEllFCursor = Nothing
        ' Only selected ellipses are processed. With no selection no lines are drawn.
        pSelect.Search(Nothing, False, pEllFCursor)
        pEllFeature = pEllFCursor.NextFeature
        Do Until pEllFeature Is Nothing
            ' CenterX, CenterY and Rotation must exist. A missing field gives index -1, and the
            ' read fails.
            iFieldIndex = pFields.FindField("CenterX")
            dCenterX = pEllFeature.Value(iFieldIndex)
            iFieldIndex = pFields.FindField("CenterY")
            dCenterY = pEllFeature.Value(iFieldIndex)
            iFieldIndex = pFields.FindField("Rotation")
            dRotation = pEllFeature.Value(iFieldIndex)

            iFieldIndex = pFields.FindField(pEllFClass.OIDFieldName)
            iEllOID = pEllFeature.Value(iFieldIndex)

            'create, project and store ejecta lines 
            CreateGeodesicLine(sFLayerEll, sFLayerTra, dCenterX, dCenterY, dRotation, iEllOID, _
             bCEEJV, sCEEJVVAL, _
             bTDDEG, sTDDEGVAL, _
             bTDDIST, sTDDISTVAL)

            ' Rotation + 180 may exceed 360. GetNewLatLon uses only its sine and cosine, so 370°
            ' acts as 10°.
            CreateGeodesicLine(sFLayerEll, sFLayerTra, dCenterX, dCenterY, dRotation + 180, iEllOID, _
                       bCEEJV, sCEEJVVAL, _
                       bTDDEG, sTDDEGVAL, _
                       bTDDIST, sTDDISTVAL)

            pEllFeature = pEllFCursor.NextFeature
        Loop

        pMxdoc.ActiveView.Refresh()

    End Sub

    '*************************************************************************************************************
    Public Sub GetRangeDeg()

        Dim a As Double 'crater rim {m}
        Dim d As Double 'range {rad}
        Dim e As Double 'radius {m}
        Dim H As Double 'altitude
        Dim o As Double
        Dim q As Double
        Dim p As Double
        Dim s As Double

        e = 3396190
        H = 1
        p = e + H
        s = 3500
        o = 3.7
        a = (s ^ 2 * p) / (2 * o * e ^ 2)

        d = 2 * Math.Asin(a / (a - 1)) * (1 + (H / (a * e))) ^ 0.5
        q = e * d

    End Sub

    '*************************************************************************************************************
    Public Sub CreateStorePLine(ByVal pPolyline As IPolyline4, ByVal pFromPoint As IPoint, ByVal pToPoint As IPoint, _
              ByVal pGCS As IGeographicCoordinateSystem, ByVal pFClass As IFeatureClass, ByVal EllipseID As Integer, _
              ByVal Lon1 As Double, ByVal Lat1 As Double)

        'Sets the end points of the polyline, projects it and stores it as a new trajectory feature

        pPolyline.FromPoint = pFromPoint
        pPolyline.ToPoint = pToPoint

        pPolyline.Project(pGCS)

        Dim pPLFeat As IFeature
        Dim EJOIDfield As Integer
        Dim LONfield As Integer
        Dim LATfield As Integer

        pPLFeat = pFClass.CreateFeature
        pPLFeat.Shape = pPolyline
        ' The trajectory class needs E_JOID, E_LON and E_LAT. E_LON and E_LAT hold the crater
        ' centre for every piece of the line, not the piece's own start.
        EJOIDfield = pPLFeat.Fields.FindField("E_JOID")
        LONfield = pPLFeat.Fields.FindField("E_LON")
        LATfield = pPLFeat.Fields.FindField("E_LAT")
        pPLFeat.Value(EJOIDfield) = EllipseID
        pPLFeat.Value(LONfield) = Lon1
        pPLFeat.Value(LATfield) = Lat1
        pPLFeat.Store()

    End Sub

    '*************************************************************************************************************
    Public Sub CreateGeodesicLine(ByVal sFLayerEll As String, ByVal sFLayerTra As String, _
        ByVal CenterX As Double, ByVal CenterY As Double, ByVal Rotation As Double, ByVal EllipseID As Integer, _
        ByVal bCEEJV As Boolean, ByVal sCEEJVVAL As String, _
        ByVal bTDDEG As Boolean, ByVal sTDDEGVAL As String, _
        ByVal bTDDIST As Boolean, ByVal sTDDISTVAL As String)

        'Create ejecta trajectory lines using geodesics

        'Variables declarations
        Dim pTraFLayer As IFeatureLayer
        Dim pTraFClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pGCS As IGeographicCoordinateSystem
        Dim pProjLmiCenter As IPoint
        Dim pLmiCenter As IPoint
        Dim pLmiCenterPntColl As IPointCollection
        Dim pPointColl As IPointCollection
        Dim pPointCollPrev As IPointCollection
        Dim pPolyline As IPolyline4
        Dim pPolyline2 As IPolyline4
        Dim pFromPoint As IPoint
        Dim pEndPoint As IPoint
        Dim pNewPoint As IPoint
        Dim i As Integer
        Dim x As Integer
        Dim dMaxDistance As Double
        Dim iStep As Integer
        Dim OldLatitude As Double
        Dim OldLongtitude As Double
        Dim CurrentDist As Double
        Dim Brng As Double
        Dim NewLatLon As Lat2BLon2B
        Dim OldLongtitude180 As Double
        Dim iLon180Iter As Integer
        Dim dDistTravelled As Double
        Dim dLonCoriolis As Double
        Dim dDistEJ() As Double
        Dim dLat1 As Double
        Dim dLon1 As Double
        Dim dDistGeodeticLine As Double
        Dim dDistLine As Double

        'Get feature layer and feature class
        pTraFLayer = GetFLayerByName(sFLayerTra)
        pTraFClass = pTraFLayer.FeatureClass

        'get reference layer properties
        pGeoDataset = pTraFLayer
        pSpatialRef = pGeoDataset.SpatialReference
        pGCS = GetGCS(pSpatialRef)

        'Project and de-project crater center point
        pLmiCenter = New ESRI.ArcGIS.Geometry.Point
        pLmiCenter.PutCoords(CenterX, CenterY)
        ' CenterX and CenterY are read as coordinates in the trajectory layer's spatial reference,
        ' not the ellipse layer's, so both layers need the same one. DeProjectPoint returns
        ' Nothing when no geographic system can be found, and the reads of X and Y below then
        ' fail.
        pProjLmiCenter = DeProjectPoint(pLmiCenter, pSpatialRef)

        ' From here on X is longitude and Y is latitude, in decimal degrees.
        dLat1 = pProjLmiCenter.Y
        dLon1 = pProjLmiCenter.X
        ' Lines are built in steps of dMaxDistance metres. Pass n puts a vertex at n × 1,000 m
        ' from the current segment start, so a 1,500 km limit takes about 1,500 passes per line.
        dMaxDistance = 1000
        ReDim dDistEJ(1)
        dDistEJ(0) = 0
        dDistTravelled = 0
        iLon180Iter = 0

        'Add start point
        pFromPoint = New ESRI.ArcGIS.Geometry.Point
        pFromPoint.PutCoords(dLon1, dLat1)
        pPolyline2 = New Polyline
        pLmiCenterPntColl = pPolyline2
        pLmiCenterPntColl.AddPoint(pFromPoint)

        'Initialize the travel distances of the points
        If bCEEJV = True Then
            ReDim dDistEJ(1)
            dDistEJ(0) = 0
            x = 1
        End If

        NewLatLon.Lat2B = 0
        NewLatLon.Lon2B = 0
        'Assume rotation value from selected feature
        Brng = Rotation
        OldLongtitude = dLon1
        OldLatitude = dLat1
        pEndPoint = New ESRI.ArcGIS.Geometry.Point

        dDistGeodeticLine = 0

        ' The travel limit for each line is about half of the chosen span, because RunGeodesics
        ' draws one line along the rotation and one opposite it. "90" uses the geodesic length
        ' from (0°, 0°) to (0.1°N, 45°E), "180" uses 90° of longitude and "270" uses 135°. With
        ' neither option set the limit stays 0, and the loop ends on its first pass before any
        ' step is added.
        If bTDDEG = True Then
            Select Case sTDDEGVAL
                Case "90"
                    ' Latitude 0.1 puts the end point off the equator, so GetGeodeticDist does not
                    ' meet the both-points-on-equator case noted there.
                    dDistGeodeticLine = GetGeodeticDist(0, 0, 0.1, 45, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                Case "180"
                    dDistGeodeticLine = GetGeodeticDist(0, 0, 0.1, 90, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                Case "270"
                    dDistGeodeticLine = GetGeodeticDist(0, 0, 0.1, 135, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                Case "360"
                    ' With "360" the limit is three half-equator lengths. The line normally ends
                    ' at the ±180° longitude test at the top of the loop instead of at this
                    ' distance.
                    dDistGeodeticLine = GetGeodeticDist(0, 0, 0.1, 180, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis) * 3
            End Select
        ElseIf bTDDIST = True Then
            'Test geodetic distance at 175 lat brg
            dDistLine = GetGeodeticDist(0, 0, 0.1, 175, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
            ' sTDDISTVAL is converted to Double implicitly, so a non-numeric entry throws here.
            ' Each of the two lines gets half the requested distance, capped at the geodesic
            ' length from (0°, 0°) to (0.1°N, 175°E). Example: 3,000,000 m requested gives
            ' 1,500,000 m per line.
            If (sTDDISTVAL / 2) > dDistLine Then
                dDistGeodeticLine = dDistLine
            Else
                dDistGeodeticLine = sTDDISTVAL / 2
            End If
        End If

        'creates new points every loop until the loop condiction is met
        iStep = 1
        ' Each pass first tests the end conditions against the point added on the previous pass,
        ' then computes and adds the next point. Every exit stores the line built so far as one
        ' feature.
        Do
            CurrentDist = dMaxDistance * iStep

            ' GetNewLatLon does not wrap longitude, so ±180 shows up as a value reached, not a
            ' jump. NewLatLon still holds 0, 0 on the first pass, so this cannot fire then. For
            ' "360" there is no wrap-around segment, and the line ends here.
            If sTDDEGVAL = "360" And (NewLatLon.Lon2B >= 180 Or NewLatLon.Lon2B <= -180) Then
                'end of a full circle line
                If bCEEJV = True Then
                    pPolyline2 = New Polyline
                    pPointColl = pPolyline2
                    pPolyline = New Polyline
                    pPointCollPrev = pPolyline
                    pPointCollPrev.AddPoint(pLmiCenterPntColl.Point(0))
                    'calculate the new longtitude valu for each point
                    For i = 1 To pLmiCenterPntColl.PointCount - 1
                        pNewPoint = New ESRI.ArcGIS.Geometry.Point
                        ' Drift is applied only once the line is finished. Each vertex keeps its
                        ' latitude, and its longitude is shifted by CoriolisNewLon using that
                        ' vertex's own distance from dDistEJ. Vertex 0 is copied unshifted.
                        dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                        pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                        pPointCollPrev.AddPoint(pNewPoint)
                    Next
                    pPointColl.AddPointCollection(pPointCollPrev)
                    ' The rebuilt line's first and last vertices are copied into pFromPoint and
                    ' pEndPoint, because CreateStorePLine sets them again as the end points.
                    pFromPoint.PutCoords(pPointColl.Point(0).X, pPointColl.Point(0).Y)
                    pEndPoint.PutCoords(pPointColl.Point(pPointColl.PointCount - 1).X, pPointColl.Point(pPointColl.PointCount - 1).Y)
                End If

                CreateStorePLine(pPolyline2, pFromPoint, pEndPoint, pGCS, pTraFClass, EllipseID, _
                                 dLon1, dLat1)
                dDistTravelled = 0
                Exit Do
            ElseIf CurrentDist >= dDistGeodeticLine Then
                'create and store the polyline once the full travel distance is reached
                If bCEEJV = True Then
                    pPolyline2 = New Polyline
                    pPointColl = pPolyline2
                    pPolyline = New Polyline
                    pPointCollPrev = pPolyline
                    ' dDistTravelled is 0 on a line that starts at the crater centre. On a
                    ' continuation after a crossing or a restart it holds the length of the earlier
                    ' segments. In that case vertex 0 has a non-zero distance in dDistEJ(0) and is
                    ' shifted too.
                    If dDistTravelled = 0 Then
                        pPointCollPrev.AddPoint(pLmiCenterPntColl.Point(0))
                        'calculate the new longtitude valu for each point
                        For i = 1 To pLmiCenterPntColl.PointCount - 1
                            pNewPoint = New ESRI.ArcGIS.Geometry.Point
                            dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                            pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                            pPointCollPrev.AddPoint(pNewPoint)
                        Next
                    ElseIf dDistTravelled > 0 Then
                        For i = 0 To pLmiCenterPntColl.PointCount - 1
                            pNewPoint = New ESRI.ArcGIS.Geometry.Point
                            dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                            pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                            pPointCollPrev.AddPoint(pNewPoint)
                        Next
                    End If
                    pPointColl.AddPointCollection(pPointCollPrev)
                    pFromPoint.PutCoords(pPointColl.Point(0).X, pPointColl.Point(0).Y)
                    pEndPoint.PutCoords(pPointColl.Point(pPointColl.PointCount - 1).X, pPointColl.Point(pPointColl.PointCount - 1).Y)
                End If

                CreateStorePLine(pPolyline2, pFromPoint, pEndPoint, pGCS, pTraFClass, EllipseID, _
                                 dLon1, dLat1)
                dDistTravelled = 0
                Exit Do
            ElseIf iLon180Iter = 0 And CurrentDist + dDistTravelled > dDistGeodeticLine Then
                'ends the line when the total travel distance is exceeded
                If bCEEJV = True Then
                    pPolyline2 = New Polyline
                    pPointColl = pPolyline2
                    pPolyline = New Polyline
                    pPointCollPrev = pPolyline

                    For i = 0 To pLmiCenterPntColl.PointCount - 1
                        pNewPoint = New ESRI.ArcGIS.Geometry.Point
                        dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                        pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                        pPointCollPrev.AddPoint(pNewPoint)
                    Next
                    pPointColl.AddPointCollection(pPointCollPrev)
                    pFromPoint.PutCoords(pPointColl.Point(0).X, pPointColl.Point(0).Y)
                    pEndPoint.PutCoords(pPointColl.Point(pPointColl.PointCount - 1).X, pPointColl.Point(pPointColl.PointCount - 1).Y)
                End If

                ' This exit compares CurrentDist plus the earlier segments' length with the
                ' limit. It measures distance from the crater, not from the segment start, and is
                ' only reached when no crossing was flagged on the previous pass.
                CreateStorePLine(pPolyline2, pFromPoint, pEndPoint, pGCS, pTraFClass, EllipseID, _
                                 dLon1, dLat1)

                dDistTravelled = 0
                Exit Do
            End If

            ' After 8,000 km (8,000 passes) on one segment, the segment restarts at the last
            ' computed point with the final geodesic bearing there, and the step counter resets.
            ' The length of the segment just closed is added to dDistTravelled.
            If CurrentDist >= 8000000 Then
                'recalculates the geodetic bearing every 8000 km
                Brng = GetFinalGeodeticBearing(OldLatitude, OldLongtitude, NewLatLon.Lat2B, NewLatLon.Lon2B, _
                    pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                OldLatitude = NewLatLon.Lat2B
                OldLongtitude = NewLatLon.Lon2B
                dDistTravelled = dDistTravelled + CurrentDist
                iStep = 1
                CurrentDist = dMaxDistance * iStep
                iLon180Iter = 0
            End If

            'perform 'forward transformation' calculations
            'returns a target lat & lon (2B) each iteration
            NewLatLon = GetNewLatLon(OldLatitude, OldLongtitude, Brng, CurrentDist, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)

            'Check whether the lon.2B value exceeds 180 for either East Long or West Long
            If NewLatLon.Lon2B >= 180 And sTDDEGVAL <> "360" Then
                ' The crossing flag is only set for spans other than "360". That option is ended
                ' by the test at the top of the loop.
                iLon180Iter = 1
            ElseIf NewLatLon.Lon2B <= -180 And sTDDEGVAL <> "360" Then
                iLon180Iter = -1
            Else
                iLon180Iter = 0
            End If

            ' Crossing ±180° closes the current line as its own feature and starts a new one on
            ' the far side. All pieces carry the same E_JOID, E_LON and E_LAT.
            If iLon180Iter = 1 Then
                'close this line before the new one is made
                If bCEEJV = True Then
                    pPolyline2 = New Polyline
                    pPointColl = pPolyline2
                    pPolyline = New Polyline
                    pPointCollPrev = pPolyline

                    pPointCollPrev.AddPoint(pLmiCenterPntColl.Point(0))
                    'calculate the new longtitude valu for each point
                    For i = 1 To pLmiCenterPntColl.PointCount - 1
                        pNewPoint = New ESRI.ArcGIS.Geometry.Point
                        dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                        pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                        pPointCollPrev.AddPoint(pNewPoint)
                    Next
                    pPointColl.AddPointCollection(pPointCollPrev)
                    pFromPoint.PutCoords(pPointColl.Point(0).X, pPointColl.Point(0).Y)
                    pEndPoint.PutCoords(pPointColl.Point(pPointColl.PointCount - 1).X, pPointColl.Point(pPointColl.PointCount - 1).Y)
                End If
                'create and store the polyline
                CreateStorePLine(pPolyline2, pFromPoint, pEndPoint, pGCS, pTraFClass, EllipseID, _
                                 dLon1, dLat1)

                'reset iteration step and setup variables to continue the line after it has passed through the 180 Long
                iStep = 1
                dDistTravelled = dDistTravelled + CurrentDist
                CurrentDist = dMaxDistance * iStep
                ' The continuation bearing is the final bearing, at the crossing point, of the
                ' geodesic from the segment start.
                Brng = GetFinalGeodeticBearing(OldLatitude, OldLongtitude, NewLatLon.Lat2B, NewLatLon.Lon2B, _
                                                    pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                ' Subtracting 360 turns for example 181.2 into -178.8, the same meridian inside
                ' -180..180, so the new segment starts on the west side.
                OldLongtitude180 = NewLatLon.Lon2B - 360

                OldLatitude = NewLatLon.Lat2B
                OldLongtitude = OldLongtitude180

                'creates a new pline after the line passes through the 180 longtitude
                pPolyline2 = New Polyline
                pLmiCenterPntColl = pPolyline2
                pFromPoint = New ESRI.ArcGIS.Geometry.Point
                pFromPoint.PutCoords(OldLongtitude180, NewLatLon.Lat2B)
                pLmiCenterPntColl.AddPoint(pFromPoint)

                'adds the first value to a new pline
                If bCEEJV = True Then
                    ' dDistEJ restarts with the new line. Entry 0 takes dDistTravelled, the distance
                    ' from the crater to the crossing, so drift on the new piece does not restart
                    ' from zero.
                    ReDim dDistEJ(1)
                    dDistEJ(0) = dDistTravelled
                    x = 1
                End If

                'calculate new Lat & Long 2B from the new start point
                NewLatLon = GetNewLatLon(NewLatLon.Lat2B, OldLongtitude180, Brng, CurrentDist, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)

                ' The point just computed from the crossing and the points of the next passes use
                ' Brng from the new segment start.
                iLon180Iter = 0
            ElseIf iLon180Iter = -1 Then
                'repeats as above but for iLon180Iter Negative values

                If bCEEJV = True Then
                    pPolyline2 = New Polyline
                    pPointColl = pPolyline2
                    pPolyline = New Polyline
                    pPointCollPrev = pPolyline

                    pPointCollPrev.AddPoint(pLmiCenterPntColl.Point(0))
                    'calculate the new longtitude valu for each point
                    For i = 1 To pLmiCenterPntColl.PointCount - 1
                        pNewPoint = New ESRI.ArcGIS.Geometry.Point
                        dLonCoriolis = CoriolisNewLon(pLmiCenterPntColl.Point(i).X, sCEEJVVAL, dDistEJ(i))
                        pNewPoint.PutCoords(dLonCoriolis, pLmiCenterPntColl.Point(i).Y)
                        pPointCollPrev.AddPoint(pNewPoint)
                    Next
                    pPointColl.AddPointCollection(pPointCollPrev)
                    pFromPoint.PutCoords(pPointColl.Point(0).X, pPointColl.Point(0).Y)
                    pEndPoint.PutCoords(pPointColl.Point(pPointColl.PointCount - 1).X, pPointColl.Point(pPointColl.PointCount - 1).Y)
                End If
                CreateStorePLine(pPolyline2, pFromPoint, pEndPoint, pGCS, pTraFClass, EllipseID, _
                                 dLon1, dLat1)
                iStep = 1
                dDistTravelled = dDistTravelled + CurrentDist
                CurrentDist = dMaxDistance * iStep
                Brng = GetFinalGeodeticBearing(OldLatitude, OldLongtitude, NewLatLon.Lat2B, NewLatLon.Lon2B, _
                                                    pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                ' Mirror of the eastward case: for example -180.5 becomes 179.5.
                OldLongtitude180 = NewLatLon.Lon2B + 360

                OldLatitude = NewLatLon.Lat2B
                OldLongtitude = OldLongtitude180

                pPolyline2 = New Polyline
                pLmiCenterPntColl = pPolyline2
                pFromPoint = New ESRI.ArcGIS.Geometry.Point
                pFromPoint.PutCoords(OldLongtitude180, NewLatLon.Lat2B)
                pLmiCenterPntColl.AddPoint(pFromPoint)
                If bCEEJV = True Then
                    ReDim dDistEJ(1)
                    dDistEJ(0) = dDistTravelled
                    x = 1
                End If
                NewLatLon = GetNewLatLon(NewLatLon.Lat2B, OldLongtitude180, Brng, CurrentDist, pGCS.Datum.Spheroid.SemiMajorAxis, pGCS.Datum.Spheroid.SemiMinorAxis)
                iLon180Iter = 0
            End If

            'create new point from the lat&long2B values calcuated for the query point
            pEndPoint = New ESRI.ArcGIS.Geometry.Point
            ' Longitude goes in X and latitude in Y, matching the start point.
            pEndPoint.PutCoords(NewLatLon.Lon2B, NewLatLon.Lat2B)
            'add the query point to the line
            pLmiCenterPntColl.AddPoint(pEndPoint)

            If bCEEJV = True Then
                ' dDistEJ(x) holds the vertex's distance from the crater in metres: the current
                ' segment distance plus dDistTravelled. CoriolisNewLon receives it as its Distance
                ' argument. x and the vertex index advance together, so dDistEJ(i) always belongs
                ' to point i of pLmiCenterPntColl.
                ReDim Preserve dDistEJ(UBound(dDistEJ) + 1)
                dDistEJ(x) = CurrentDist + dDistTravelled
            End If
            iStep = iStep + 1

            If bCEEJV = True Then
                x = x + 1
            End If
            'end of create geodesic lines loop
        Loop

    End Sub

#End Region

#Region "Coordinate System Helpers"
    '*************************************************************************************************************
    Public Function GetGCS(ByVal pSpatialReference As ISpatialReference) As IGeographicCoordinateSystem

        'Gets the geographic coordinate system (GCS) of the spatial reference passed as parameter

        'Variable declarations and settings
        Dim pGCS As IGeographicCoordinateSystem
        Dim pPCS As IProjectedCoordinateSystem
        Dim pFinalGCS As IGeographicCoordinateSystem

        pFinalGCS = Nothing

        ' Returns Nothing for a spatial reference that is neither geographic nor projected.
        If TypeOf pSpatialReference Is IGeographicCoordinateSystem Then
            pFinalGCS = pSpatialReference
        ElseIf TypeOf pSpatialReference Is IProjectedCoordinateSystem Then
            pPCS = pSpatialReference
            pGCS = pPCS.GeographicCoordinateSystem
            pFinalGCS = pGCS
        End If

        pPCS = Nothing
        pGCS = Nothing

        Return pFinalGCS

    End Function

    '*************************************************************************************************************
    Public Function DeProjectPoint(ByVal pPoint As IPoint, ByVal inSpatRef As ISpatialReference) As IPoint

        'Projects de point passed as parameter to a geographic coordinate system (GCS)

        'Variable declarations and settings
        Dim pClone As IClone
        Dim pClonePnt As IPoint
        Dim pCloneGeom As IGeometry
        Dim pGCS As IGeographicCoordinateSystem
        Dim pSpatRef As ISpatialReference
        Dim pOutputSpatRef As ISpatialReference

        Dim pClone2 As IClone
        pClone = pPoint
        ' The point and spatial reference are cloned, so the caller's point keeps its coordinates
        ' and reference.
        pClonePnt = pClone.Clone
        pClone2 = inSpatRef
        pOutputSpatRef = pClone2.Clone

        'Check variables for Nothing
        pCloneGeom = pClonePnt
        If pClonePnt Is Nothing Then Return Nothing
        pSpatRef = pOutputSpatRef
        pGCS = GetGCS(pSpatRef)
        If pGCS Is Nothing Then Return Nothing

        'Project the point to a geograhic coordinate system
        pCloneGeom.SpatialReference = pSpatRef
        ' A point already in geographic coordinates is returned with its coordinates unchanged.
        If TypeOf pSpatRef Is IProjectedCoordinateSystem Then
            pCloneGeom.Project(pGCS)
        End If

        Return pClonePnt

    End Function

#End Region

#Region "Find Geographic and Geodetic Distance and Bearing"

    '*************************************************************************************************************
    Public Function GetGeodeticDist(ByVal Lat1 As Double, ByVal Lon1 As Double, _
                                    ByVal Lat2 As Double, ByVal Lon2 As Double, _
                                    ByVal semiMajorAxis As Double, ByVal semiMinorAxis As Double) As Double


        'Calculates shortest distance between a point 1 and a point 2 on the reference ellipsoid.
        'Distance returned is in meters

        'Variables declarations
        Dim a As Double = semiMajorAxis
        ' Inputs are in decimal degrees, and the result is in the units of the axes, rounded to 5
        ' decimals. Coincident points show a message box and return 0, as does any exception
        ' thrown inside the loop.
        Dim b As Double = semiMinorAxis
        Dim f As Double 'ellipsoid flattening
        Dim L As Double 'difference in longitude 
        Dim U1 As Double 'reduced latitude 1
        Dim U2 As Double 'reduced latitude 2
        Dim sigma As Double 'angle on the sphere
        Dim C As Double
        Dim Lamda As Double
        Dim Lamda1 As Double 'previous value of Lamda
        Dim A1 As Double
        Dim B1 As Double
        Dim DeltaSig As Double
        Dim Dist As Double
        Dim iteration As Integer

        Dim cosU1 As Double
        Dim sinU1 As Double

        Dim cosU2 As Double
        Dim sinU2 As Double

        Dim sinSigma As Double
        Dim cosSigma As Double
        Dim cos2sigmam As Double
        Dim sigmamTerm As Double
        Dim usq As Double
        Dim sinalpha As Double
        Dim cos2alpha As Double
        Dim x As Double
        Dim sinlamda As Double
        Dim coslamda As Double

        'ellipsoid flattening
        f = (a - b) / a
        'difference in longitude (in radians)
        L = ToRad(Lon2 - Lon1)

        'reduced latitude on sphere
        U1 = Math.Atan((1 - f) * Math.Tan(ToRad(Lat1)))
        U2 = Math.Atan((1 - f) * Math.Tan(ToRad(Lat2)))

        sinU1 = Math.Sin(U1)
        cosU1 = Math.Cos(U1)
        sinU2 = Math.Sin(U2)
        cosU2 = Math.Cos(U2)

        'using lamda for x
        Lamda = L

        iteration = 0

        Try

            Do
                sinlamda = Math.Sin(Lamda)
                coslamda = Math.Cos(Lamda)
                sinSigma = Math.Sqrt((cosU2 * sinlamda * (cosU2 * sinlamda)) _
                             + (cosU1 * sinU2 - sinU1 * cosU2 * coslamda) * (cosU1 * sinU2 - sinU1 * cosU2 * coslamda))
                ' Coincident points make sinSigma 0, which the division for sinalpha below could
                ' not take.
                If sinSigma = 0 Then
                    MsgBox("GGD: coincident points", MsgBoxStyle.Critical, "GGD Vincenty's Formula Error")
                    GetGeodeticDist = 0
                    Exit Function
                End If
                cosSigma = sinU1 * sinU2 + cosU1 * cosU2 * coslamda
                sigma = ATan2(sinSigma, cosSigma)

                sinalpha = cosU1 * cosU2 * sinlamda / sinSigma
                cos2alpha = 1 - sinalpha * sinalpha
                ' When both points lie on the equator, cos2alpha is 0 and this division is 0 / 0,
                ' which gives NaN; the term is then 0.
                cos2sigmam = cosSigma - 2 * sinU1 * sinU2 / cos2alpha

                If Double.IsNaN(cos2sigmam) Then cos2sigmam = 0

                C = f / 16 * cos2alpha * (4 + f * (4 - 3 * cos2alpha))
                Lamda1 = Lamda
                sigmamTerm = -1 + 2 * cos2sigmam * cos2sigmam
                Lamda = L + (1 - C) * f * sinalpha _
                  * (sigma + C * sinSigma * (cos2sigmam + C _
                  * cosSigma * sigmamTerm))

                ' The loop stops after 100 further passes even if lamda has not settled within
                ' 1e-12. The last values are then used as they are.
                If Math.Abs(Lamda - Lamda1) <= 0.000000000001 Or iteration >= 100 Then
                    Exit Do
                End If

                iteration = iteration + 1
            Loop

        Catch ex As Exception
            MsgBox("GGD: formula failed to converge.", MsgBoxStyle.Critical, "GGD Vincenty's Formula Error")
            GetGeodeticDist = 0
            Exit Function
        End Try

        usq = cos2alpha * (a * a - b * b) / (b * b)
        ' In this function B1 holds the series factor that scales b × sigma, and C is the
        ' coefficient of the DeltaSig correction. A1 is only a partial term of B1.
        A1 = 320 - 175 * usq
        B1 = 1 + usq / 16384 * (4096 + usq * (-768 + usq * A1))
        C = usq / 1024 * (256 + usq * (-128 + usq * (74 - 47 * usq)))

        DeltaSig = C * sinSigma * (cos2sigmam + C / 4 * (cosSigma * sigmamTerm - _
                 C / 6 * cos2sigmam * (-3 + 4 * sinSigma * sinSigma) _
                 * (-3 + 4 * cos2sigmam * cos2sigmam)))

        ' Example: from (0°, 0°) to (1°N, 0°) with a = b = 6,371,000 m, f and usq are 0. Dist is
        ' then 6,371,000 × π/180 ≈ 111,195 m.
        Dist = b * B1 * (sigma - DeltaSig)

        'round distance to 5 decimal places
        x = Math.Round(Dist, 5)

        Return x

    End Function

    '*************************************************************************************************************
    Public Function GetFinalGeodeticBearing(ByVal Lat1 As Double, ByVal Lon1 As Double, _
                                    ByVal Lat2 As Double, ByVal Lon2 As Double, _
                                    ByVal semiMajorAxis As Double, ByVal semiMinorAxis As Double) As Double

        'Calculates the final bearing between a point 1 and a point 2 on the reference ellipsoid.
        'Value returned is in degrees

        'Variables declarations
        Dim a As Double = semiMajorAxis
        ' This uses the same iteration as GetGeodeticDist but returns only the final bearing at
        ' point 2, in degrees 0..360 clockwise from north. Coincident points or an exception
        ' return 0 after a message box, the same value as due north.
        Dim b As Double = semiMinorAxis
        Dim f As Double
        Dim L As Double
        Dim U1 As Double
        Dim U2 As Double
        Dim sigma As Double
        Dim C As Double
        Dim lamda As Double
        Dim lamda1 As Double 'previous value of lamda
        Dim A1 As Double
        Dim B1 As Double
        Dim DeltaSig As Double
        Dim iteration As Integer

        Dim cosU1 As Double
        Dim sinU1 As Double

        Dim cosU2 As Double
        Dim sinU2 As Double

        Dim sinSigma As Double
        Dim cosSigma As Double
        Dim cos2sigmam As Double
        Dim sigmamTerm As Double
        Dim usq As Double
        Dim sinalpha As Double
        Dim cos2alpha As Double
        Dim x As Double
        Dim α1 As Double
        Dim α2 As Double
        Dim ReFinlaBrng As Double
        Dim sinlamda As Double
        Dim coslamda As Double

        'ellipsoid flattening
        f = (a - b) / a
        'difference in longitude (in radians)
        L = ToRad(Lon2 - Lon1)

        'reduced latitude on sphere
        U1 = Math.Atan((1 - f) * Math.Tan(ToRad(Lat1)))
        U2 = Math.Atan((1 - f) * Math.Tan(ToRad(Lat2)))

        sinU1 = Math.Sin(U1)
        cosU1 = Math.Cos(U1)
        sinU2 = Math.Sin(U2)
        cosU2 = Math.Cos(U2)

        'using lamda for x
        lamda = L

        iteration = 0

        Try

            Do
                sinlamda = Math.Sin(lamda)
                coslamda = Math.Cos(lamda)
                sinSigma = Math.Sqrt((cosU2 * sinlamda * (cosU2 * sinlamda)) _
                             + (cosU1 * sinU2 - sinU1 * cosU2 * coslamda) * (cosU1 * sinU2 - sinU1 * cosU2 * coslamda))
                If sinSigma = 0 Then
                    MsgBox("GGB: coincident points", MsgBoxStyle.Critical, "GGB Vincenty's Formula Error")
                    GetFinalGeodeticBearing = 0
                    Exit Function
                End If
                cosSigma = sinU1 * sinU2 + cosU1 * cosU2 * coslamda
                sigma = ATan2(sinSigma, cosSigma)

                sinalpha = cosU1 * cosU2 * sinlamda / sinSigma
                cos2alpha = 1 - sinalpha * sinalpha
                cos2sigmam = cosSigma - 2 * sinU1 * sinU2 / cos2alpha

                If Double.IsNaN(cos2sigmam) Then cos2sigmam = 0

                C = f / 16 * cos2alpha * (4 + f * (4 - 3 * cos2alpha))
                lamda1 = lamda
                sigmamTerm = -1 + 2 * cos2sigmam * cos2sigmam
                lamda = L + (1 - C) * f * sinalpha _
                  * (sigma + C * sinSigma * (cos2sigmam + C _
                  * cosSigma * sigmamTerm))

                If Math.Abs(lamda - lamda1) <= 0.000000000001 Or iteration >= 100 Then
                    Exit Do
                End If

                iteration = iteration + 1
            Loop

        Catch ex As Exception
            MsgBox("GGB: formula failed to converge.", MsgBoxStyle.Critical, "GGB Vincenty's Formula Error")
            GetFinalGeodeticBearing = 0
            Exit Function
        End Try

        usq = cos2alpha * (a * a - b * b) / (b * b)
        A1 = 320 - 175 * usq
        B1 = 1 + usq / 16384 * (4096 + usq * (-768 + usq * A1))
        C = usq / 1024 * (256 + usq * (-128 + usq * (74 - 47 * usq)))

        DeltaSig = C * sinSigma * (cos2sigmam + C / 4 * (cosSigma * sigmamTerm - _
                 C / 6 * cos2sigmam * (-3 + 4 * sinSigma * sinSigma) _
                 * (-3 + 4 * cos2sigmam * cos2sigmam)))

        x = b * B1 * (sigma - DeltaSig)

        'initial bearing
        α1 = ATan2(cosU2 * sinlamda, cosU1 * sinU2 - sinU1 * cosU2 * coslamda)
        'final bearing
        α2 = ATan2(cosU1 * sinlamda, -1 * sinU1 * cosU2 + cosU1 * sinU2 * coslamda)

        'getting in degerees
        α1 = α1 * 180 / Pi
        α2 = α2 * 180 / Pi

        'convert returned bearing angle value to a positive value if that value is less than 0
        If α2 < 0 Then
            ' Example: -30° becomes 330°.
            ReFinlaBrng = α2 + 360
        Else
            ReFinlaBrng = α2
        End If

        Return ReFinlaBrng

    End Function

#End Region
#End Region

End Module
