' Lets the user sketch a polygon on the ArcMap display and then selects the features of the layer
' found by GetFLayerByName(m_sExFLayer) that intersect it. OnClick clears the sketch state. Each
' OnMouseDown adds a vertex to both the on-screen rubber band and a point collection. OnMouseMove
' drags the loose edge, and OnDblClick closes the polygon, runs the spatial selection and resets
' the state. The two fields persist across these events, and m_pApp must already be set by
' OnCreate.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Drawing
Imports System.Windows.Forms

<ComClass(Tool_SelectByPoly.ClassId, Tool_SelectByPoly.InterfaceId, Tool_SelectByPoly.EventsId), _
 System.Runtime.InteropServices.ProgId("CyviTo.Tool_SelectByPoly")> _
Public NotInheritable Class Tool_SelectByPoly
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4091962a-0b63-4dbb-84f0-948374a532c5"
    Public Const InterfaceId As String = "daf12476-7566-4a83-85b8-19747c837e33"
    Public Const EventsId As String = "d1efcbd9-ee68-4331-9280-38d96bcc0fd1"
#End Region

    ''' <summary>
    ''' Rubber-band feedback for the sketch in progress; Nothing means no sketch has started, so the
    ''' next mouse down begins a new one.
    ''' </summary>
    Dim m_pPFeedback As INewPolygonFeedback
    ''' <summary>
    ''' Map-coordinate vertices kept alongside the feedback; it is created as a Polygon so
    ''' OnDblClick can treat it as IPolygon.
    ''' </summary>
    Dim m_pPtColl As IPointCollection4

#Region "COM Registration Function(s)"
    <System.Runtime.InteropServices.ComRegisterFunction(), _
     System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), _
     System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces are literal braces, so the key becomes HKEY_CLASSES_ROOT\CLSID\{guid},
        ' which is registered in the ArcMap commands category.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.New()
        m_category = "VELVATEC Astro Tools"
        m_caption = "Select By Polygon"
        m_message = "Use to select point features by polygon."
        m_toolTip = "Select By Polygon"
        m_name = "VELVATECAstroTools_MIROVIOSelectByPoly"

        Try
            Dim bmpFile As String
            bmpFile = MyBase.GetType().Name & ".bmp"

            ' The bitmap and cursor are embedded resources named after the type, for example
            ' Tool_SelectByPoly.bmp; if loading fails, the error is only traced and construction
            ' continues.
            MyBase.m_bitmap = New System.Drawing.Bitmap(MyBase.GetType(), bmpFile)
            m_cursor = New System.Windows.Forms.Cursor(MyBase.GetType(), MyBase.GetType().Name & ".cur")


        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' The application is kept so the mouse handlers can reach the current document and its
            ' active view.
            m_pApp = hook
            'Disable if it is not ArcMap
            If TypeOf hook Is IMxApplication Then
                MyBase.m_enabled = True
            Else
                MyBase.m_enabled = False
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' Activating the tool discards any unfinished sketch and starts an empty vertex
        ' collection.
        m_pPFeedback = Nothing
        m_pPtColl = New Polygon
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pLayer As IFeatureLayer

        pDoc = m_pApp.Document
        pMxDoc = pDoc
        ' If the target layer is absent, the click is ignored and no vertex is recorded.
        pLayer = GetFLayerByName(m_sExFLayer)

        If pLayer Is Nothing Then
            Exit Sub
        End If

        Dim pPt As IPoint
        ' Screen pixels are converted to map units so the polygon lies in the same space as the
        ' features.
        pPt = pMxDoc.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

        ' The first click starts the feedback at that point; later clicks extend it, and each
        ' click also goes into m_pPtColl.
        If m_pPFeedback Is Nothing Then
            m_pPFeedback = New NewPolygonFeedback
            m_pPFeedback.Display = pMxDoc.ActiveView.ScreenDisplay
            m_pPFeedback.Start(pPt)
            m_pPtColl.AddPoint(pPt)
        Else
            m_pPFeedback.AddPoint(pPt)
            m_pPtColl.AddPoint(pPt)
        End If
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument

        pDoc = m_pApp.Document
        pMxDoc = pDoc

        ' Mouse movement only matters once a sketch has started.
        If Not m_pPFeedback Is Nothing Then
            Dim pPt As IPoint
            pPt = pMxDoc.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            m_pPFeedback.MoveTo(pPt)
        End If
    End Sub

    Public Overrides Sub OnDblClick()
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pLayer As IFeatureLayer

        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pLayer = GetFLayerByName(m_sExFLayer)

        ' Fewer than three vertices cannot enclose an area, so two clicks followed by a
        ' double-click stop the feedback and reset without selecting anything.
        If m_pPtColl.PointCount < 3 Then
            If Not m_pPFeedback Is Nothing Then
                m_pPFeedback.Stop()
            End If
            m_pPFeedback = Nothing
            m_pPtColl = New Polygon
            Exit Sub
        End If

        ' Clearing the reference makes the next mouse down start a fresh sketch.
        m_pPFeedback = Nothing

        If Not pLayer Is Nothing Then
            Dim pPolygon As IPolygon
            Dim pSFC As IFeatureSelection
            Dim pClone As IClone
            Dim pGeom As IGeometry
            Dim pSS As ISelectionSet
            Dim pSF As ISpatialFilter

            pSFC = pLayer
            pSS = pSFC.SelectionSet

            ' The old selection is cleared so the Add result below leaves only features from this
            ' polygon selected.
            If pSS.Count <> 0 Then
                pSFC.Clear()
            End If

            pPolygon = m_pPtColl
            ' Close adds the segment back to the first vertex.
            pPolygon.Close()

            pClone = pPolygon
            ' The filter gets its own copy of the geometry, so replacing m_pPtColl later does not
            ' affect it.
            pGeom = pClone.Clone

            pSF = New SpatialFilter
            pSF.Geometry = pGeom
            pSF.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            ' Passing False for justOne selects every intersecting feature, not just the first.
            pSFC.SelectFeatures(pSF, esriSelectionResultEnum.esriSelectionResultAdd, False)
            pMxDoc.ActiveView.Refresh()
        End If

        ' The collection is reset even when the layer was not found, so each double-click ends the
        ' current polygon.
        m_pPtColl = New Polygon
    End Sub
End Class
