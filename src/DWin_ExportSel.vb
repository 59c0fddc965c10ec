Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessor

''' <summary>
''' These three GUIDs identify the class, its interface and its events to COM, so changing them
''' breaks any existing registration of the window.
''' </summary>
<ComClass("74d9e2f0-254c-4082-9477-b863d57f2078", "a7c75e70-de30-4f98-b279-deb63a063bb1", "4e3b32d3-6642-4af0-98c2-79de3dcc840e")> _
<ProgId("CyviTo.DWin_ExportSel")> _ 
Public Class DWin_ExportSel 'the form - dockable window
    Implements IDockableWindowDef


#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration - 
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces are literal braces, so this gives, for example,
        ' HKEY_CLASSES_ROOT\CLSID\{74d9e2f0-254c-4082-9477-b863d57f2078}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxDockableWindows.Register(regKey)

    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration - 
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxDockableWindows.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property Caption() As String Implements IDockableWindowDef.Caption
        Get
            Return "Spatial Select & Export"
        End Get
    End Property

    Public ReadOnly Property ChildHWND() As Integer Implements IDockableWindowDef.ChildHWND
        Get
            ' Reading Handle creates the window handle if it does not exist yet.
            Return MyBase.Handle.ToInt32
        End Get
    End Property

    ''' <summary>
    ''' Named Name1 because UserControl already has a Name member; it returns "DWin_ExportSel", set
    ''' in InitializeComponent.
    ''' </summary>
    Public ReadOnly Property Name1() As String Implements IDockableWindowDef.Name
        Get
            Return MyBase.Name
        End Get
    End Property

    Public Sub OnCreate(ByVal hook As Object) Implements IDockableWindowDef.OnCreate
        ' Every handler reaches the map through m_pApp, so it stays Nothing until this runs.
        m_pApp = hook

    End Sub

    Public Sub OnDestroy() Implements IDockableWindowDef.OnDestroy

    End Sub

    Public ReadOnly Property UserData() As Object Implements IDockableWindowDef.UserData
        Get
            Return Nothing
        End Get
    End Property


    Private Sub cmbLAYER_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLAYER.DropDown
        'Finds point Feature Layers in the map

        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pUID As UID
        Dim pEnumLayers As IEnumLayer
        Dim pLayer As ILayer
        Dim pFeaLayer As IFeatureLayer

        Try
            'assign reference to the application
            pDoc = m_pApp.Document
            pMxDoc = pDoc
            pUID = New UID

            'clean layer combo
            Me.cmbLAYER.Items.Clear()

            'get Feature Layers only, filter anything else
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            ' True makes the enumeration also descend into group layers.
            pEnumLayers = pMxDoc.FocusMap.Layers(pUID, True)

            'layer tests
            pLayer = pEnumLayers.Next
            While pLayer Is Nothing = False
                pFeaLayer = pLayer
                ' A layer with a broken data source has no feature class and is left out.
                If Not pFeaLayer.FeatureClass Is Nothing AndAlso pFeaLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then Me.cmbLAYER.Items.Add(pLayer.Name)
                pLayer = pEnumLayers.Next
            End While

        Catch excError As Exception
            ' This message also appears when the list is only partly filled.
            MsgBox("No valid layers available", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "No Feature Layers")
        End Try

    End Sub

    Private Sub cmbLAYER_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLAYER.DropDownClosed
        'validates and resets controls

        If Me.cmbLAYER.SelectedIndex = -1 Then
            Me.txtOUT.Text = ""
            ' Closing the list with nothing chosen forgets the target, so Export then reports a
            ' missing layer.
            m_sExFLayer = Nothing
        End If

    End Sub

    Private Sub cmbLAYER_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLAYER.SelectedIndexChanged
        'validates and selects target layer

        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pUID As UID
        Dim pEnumLayers As IEnumLayer
        Dim pLayer As ILayer
        Dim pFeaLayer As IFeatureLayer
        Dim pFeaLayerAux As IFeatureLayer

        'assign reference to the application
        pDoc = m_pApp.Document
        pMxDoc = pDoc

        'selects target layer
        If Me.cmbLAYER.SelectedIndex = -1 Then
            Me.txtOUT.Text = ""
            m_sExFLayer = Nothing
            Exit Sub
        End If

        'find layer
        pFeaLayer = GetFLayerByName(Me.cmbLAYER.Text)

        'test workspace - File geodatabase type
        If Not pFeaLayer.DataSourceType = "File Geodatabase Feature Class" Then
            MsgBox("Make sure the layer selected is a 'Feature Class' within a 'File Geodatabase'", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Invalid Geodatabase Type")
            ' Setting -1 raises SelectedIndexChanged again, and that pass clears txtOUT and
            ' m_sExFLayer.
            Me.cmbLAYER.SelectedIndex = -1
            Exit Sub
        End If

        m_sExFLayer = Me.cmbLAYER.Text
        ' The default output name, for example "Wells" gives "Wells_E1".
        Me.txtOUT.Text = pFeaLayer.Name + "_E1"

        'selectable - toggle all Feature Layers, but target
        pUID = New UID
        pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
        pEnumLayers = pMxDoc.FocusMap.Layers(pUID, True)
        pLayer = pEnumLayers.Next
        While pLayer Is Nothing = False
            'target layer
            If Not pLayer.Name = pFeaLayer.Name Then
                pFeaLayerAux = pLayer
                pFeaLayerAux.Selectable = False
            End If
            pLayer = pEnumLayers.Next
        End While
        ' An earlier pick may have made the target unselectable.
        pFeaLayer.Selectable = True

    End Sub

    Private Sub txtOUT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOUT.TextChanged
        ' The output name is checked again on every keystroke.
        ValidateString(txtOUT.Text, "Output name", "Source Layer")

    End Sub

    Private Sub btnDRAW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDRAW.Click
        'to select with polygon

        'toggle drawing tool
        If Me.btnDRAW.CheckState = CheckState.Unchecked Then
            ' The button state is set here, and it decides which tool the next click restores.
            Me.btnDRAW.CheckState = CheckState.Checked

            'select polygon tool
            SetSelPolyTool()
        Else
            Me.btnDRAW.CheckState = CheckState.Unchecked

            'reset to generic tool
            SetSelGenTool()
        End If

    End Sub

    Private Sub btnCLEAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLEAR.Click
        'clear selection

        Dim pCItem As ICommandItem
        Dim pUID As UID

        'through UID obj
        pUID = New UID
        pUID.Value = "{37C833F3-DBFD-11D1-AA7E-00C04FA37860}"
        pCItem = m_pApp.Document.CommandBars.Find(pUID, False, False)
        pCItem.Execute()

    End Sub

    Private Sub btnEXPORT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEXPORT.Click
        'export current selection

        'evals if selection was done
        'validates output parameter: name and workspace type
        'checks for target ouput name in source gdb - no file override accepted
        'exports selection, clears selection and adds export to working map
        
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap

        Dim pExFLayer As IFeatureLayer
        Dim bAns As Boolean

        'temp objects
        Dim pStrMSG As String
        Dim vMSGtype As Object
        Dim vMSGtitle As Object
        Dim vMSG As Object

        Dim sInWS As String
        Dim sOutFC As String

        Dim pInFds As IDataset
        Dim pInFC As IFeatureClass
        Dim pInWorkspace As IWorkspace

        Dim pOutFClass As IFeatureClass
        Dim pOutDs As IDataset
        Dim pOutWorkspace As IWorkspace
        Dim pOutGeoDS As IGeoDataset

        'export based on selection objects
        Dim pFeaSelect As IFeatureSelection
        Dim pSelSet As ISelectionSet

        Dim pExportOp As IExportOperation
        Dim pOutFCname As IFeatureClassName

        Dim pInDsNames As IDatasetName
        Dim pInFCname As IFeatureClassName
        Dim pOutDsNames2 As IEnumDataset
        Dim pOutWorkspace2 As IWorkspace
        Dim pOutWorkspaceFact As IWorkspaceFactory
        Dim pOutName As IDatasetName
        Dim pOutWorkspaceName As IWorkspaceName
        Dim pOutFeaWorkspace As IFeatureWorkspace

        Dim pNewLayer As IFeatureLayer

        'evals if target layer is selected
        pDoc = m_pApp.Document
        pMxDoc = pDoc
        pMap = pMxDoc.FocusMap

        pExFLayer = GetFLayerByName(m_sExFLayer)

        ' Both conditions are evaluated, so GetFLayerByName has already run even when nothing is
        ' selected.
        If Me.cmbLAYER.SelectedIndex = -1 Or pExFLayer Is Nothing Then
            MsgBox("Please select feature layer.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Missing Parameter")
            Exit Sub
        End If

        'validates output parameter name and type
        bAns = ValidateString(Me.txtOUT.Text, "Output name", "Source Layer")
        If bAns = False Then
            bAns = False
            Exit Sub
        Else
            bAns = False
        End If

        pInFC = pExFLayer.FeatureClass 'layer to export
        pInFds = pInFC
        pInFCname = pInFds.FullName
        pInDsNames = pInFCname

        'evals if selection was done
        '------------------------------------------------
        'The selection validation rule bypasses selectable and startediting free rule
        '------------------------------------------------
        pFeaSelect = pExFLayer
        pSelSet = pFeaSelect.SelectionSet
        ' Stops before any workspace is opened or any dialog is shown.
        If pSelSet.Count <= 0 Then
            MsgBox("There are no selected features to export.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "No Features")
            Exit Sub
        End If

        '-----------------------------------------------------
        'Checks for target output file name availability on output gdb
        '-----------------------------------------------------
        'Target workspace
        pOutGeoDS = pExFLayer.FeatureClass
        pOutDs = pOutGeoDS
        pInWorkspace = pOutDs.Workspace
        sInWS = pInWorkspace.PathName

        'open workspace
        pOutWorkspaceFact = New FileGDBWorkspaceFactory
        ' The source workspace is opened by its path so the new name can be checked against the
        ' feature classes already in it.
        pOutWorkspace2 = pOutWorkspaceFact.OpenFromFile(sInWS, 0)

        'get FC names
        pOutDsNames2 = pOutWorkspace2.Datasets(esriDatasetType.esriDTFeatureClass)

        'name availability
        pOutDsNames2.Reset()
        pOutDs = pOutDsNames2.Next
        While pOutDs Is Nothing = False
            sOutFC = pOutDs.Name
            ' Case is ignored, so "Wells_E1" and "WELLS_E1" count as the same name.
            If UCase(sOutFC) = UCase(Me.txtOUT.Text) Then
                MsgBox("Output name already exists.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            End If
            pOutDs = pOutDsNames2.Next
        End While

        'pre-execution msg
        pStrMSG = "Export current selection ?"
        vMSGtype = CInt(MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation)
        vMSGtitle = "Export Points"
        vMSG = MsgBox(pStrMSG, vMSGtype, vMSGtitle)

        ' Cancel leaves the selection and the map unchanged.
        If vMSG = MsgBoxResult.Cancel Then Exit Sub

        '-----------------------------------------------
        'Geoprocessing - Export
        '------------------------------------------------
        'set objects
        pOutFCname = New FeatureClassName
        pOutName = pOutFCname
        pOutName.Name = Me.txtOUT.Text 'output name
        pOutWorkspaceName = New WorkspaceName

        ' The output goes into the geodatabase the source came from, opened through the same
        ' factory type as above.
        pOutWorkspaceName.PathName = pInFds.Workspace.PathName
        pOutWorkspaceName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory.1"
        pOutName.WorkspaceName = pOutWorkspaceName

        'set as simple feature class
        pOutFCname.FeatureType = esriFeatureType.esriFTSimple
        pOutFCname.ShapeType = esriGeometryType.esriGeometryAny
        pOutFCname.ShapeFieldName = "Shape"

        'export command
        pExportOp = New ExportOperation
        ' Only the features in pSelSet are exported. The earlier name check stops an existing
        ' class from being overwritten.
        pExportOp.ExportFeatureClass(pInDsNames, Nothing, pSelSet, Nothing, pOutName, 0)

        '----------------------------------------------
        'Add exported layer
        '-----------------------------------------------
        'set target workspace
        sInWS = pOutWorkspaceName.PathName
        pOutWorkspaceFact = New FileGDBWorkspaceFactory
        ' The workspace is opened again after the export, and the new class is opened by the same
        ' txtOUT text the export used.
        pOutWorkspace = pOutWorkspaceFact.OpenFromFile(sInWS, 0)
        pOutFeaWorkspace = pOutWorkspace

        'get target feature class
        pOutFClass = pOutFeaWorkspace.OpenFeatureClass(Me.txtOUT.Text)

        'add new layer
        pNewLayer = New FeatureLayer
        pNewLayer.FeatureClass = pOutFClass
        pNewLayer.Name = Me.txtOUT.Text 'select output name for contact layer
        pMap.AddLayer(pNewLayer)

        'clear selection
        pFeaSelect = pExFLayer
        ' The selection is cleared only after the new layer has been added, so an error earlier in
        ' this method leaves it in place.
        pFeaSelect.Clear()

        'refresh map
        pMxDoc.ActiveView.Refresh()

    End Sub
End Class
