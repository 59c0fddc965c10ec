Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

<ComClass("74d9e2f0-254c-4082-9477-b863d57f2078", "a7c75e70-de30-4f98-b279-deb63a063bb1", "4e3b32d3-6642-4af0-98c2-79de3dcc840e")> _
<ProgId("CyviTo.DWin_ExportSel")> _
Partial Public Class DWin_ExportSel
    Inherits System.Windows.Forms.UserControl
    Implements ESRI.ArcGIS.Framework.IDockableWindowDef

#Region "Dockable Window Registration"

    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComVisible(False)> _
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are literal braces, so the key reads as
        ' "HKEY_CLASSES_ROOT\CLSID\{guid}" for this class's GUID.
        Dim strRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxDockableWindows.Register(strRegKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxDockableWindows.Unregister(strRegKey)

    End Sub

#End Region

#Region "Member Variables"

#End Region

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ReadOnly Property Caption() As String Implements ESRI.ArcGIS.Framework.IDockableWindowDef.Caption
        Get
            Caption = "Spatial Select & Export"

        End Get
    End Property

    ReadOnly Property ChildHWND() As Integer Implements ESRI.ArcGIS.Framework.IDockableWindowDef.ChildHWND
        Get
            ChildHWND = Me.Handle.ToInt32()
        End Get
    End Property

    Public Overloads Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.Framework.IDockableWindowDef.OnCreate
        m_pApp = CType(hook, IApplication)

    End Sub

    Public Overloads Sub OnDestroy() Implements ESRI.ArcGIS.Framework.IDockableWindowDef.OnDestroy

    End Sub

    ReadOnly Property Name1() As String Implements ESRI.ArcGIS.Framework.IDockableWindowDef.Name
        Get
            ' Named Name1 because Name is already taken by the inherited control property.
            Name1 = Me.Name
        End Get
    End Property

    ReadOnly Property UserData() As Object Implements ESRI.ArcGIS.Framework.IDockableWindowDef.UserData
        Get
            UserData = Nothing
        End Get
    End Property

    Private Sub cmbLAYER_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLAYER.DropDown
        Dim pEnumLayer As IEnumLayer
        Dim pLayer As ILayer
        Dim pFLayer As IFeatureLayer
        Dim pID As UID

        pID = New UID
        ' The list is rebuilt on every drop-down so it always matches the current map without
        ' duplicate entries.
        cmbLAYER.Items.Clear() 'Remove all previous entries

        'Pragmatically set application and map variables
        m_pDoc = m_pApp.Document
        m_pMxDoc = m_pDoc

        'Populate selector with all point layers in focus map
        pID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
        ' True also walks into group layers, so nested point layers are listed.
        pEnumLayer = m_pMxDoc.FocusMap.Layers(pID, True)
        pLayer = pEnumLayer.Next
        Do While Not pLayer Is Nothing
            pFLayer = pLayer
            If pFLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                cmbLAYER.Items.Add(pLayer.Name)
            End If
            pLayer = pEnumLayer.Next
        Loop

        'Clean objects
        pID = Nothing
        pEnumLayer = Nothing
        pLayer = Nothing
        pFLayer = Nothing

    End Sub

    Private Sub cmbLAYER_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLAYER.SelectedIndexChanged
        Dim pEnumLayer As IEnumLayer
        Dim pLayer As ILayer
        Dim pFLayer As IFeatureLayer, pTemp As IFeatureLayer
        Dim pID As UID

        'Set the Selected layer to proper variable
        pID = New UID
        pFLayer = GetLayerByName(cmbLAYER.Text)
        ' Only this exact data source type string is accepted; any other source is rejected and
        ' the selection cleared.
        If Not (pFLayer.DataSourceType = "File Geodatabase Feature Class") Then
            MsgBox("Make sure the layer selected is a 'Feature Class' within a 'File Geodatabase'", MsgBoxStyle.Exclamation, "Invalid Geodatabase Type")
            cmbLAYER.SelectedIndex = -1
            Exit Sub
        End If
        m_pExLayer = pFLayer
        ' The default output name adds "_E1" to the layer name, so layer "Wells" gives "Wells_E1".
        txtOUT.Text = pFLayer.Name & "_E1"

        'Only the Exporting Layer should receive the selection
        'Therefore all other layers are made not 'Selectable'
        pID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
        pEnumLayer = m_pMxDoc.FocusMap.Layers(pID, True)
        pLayer = pEnumLayer.Next
        Do While Not pLayer Is Nothing
            ' Layers are matched by name, so any other layer with the same name as the export
            ' layer is left as it was.
            If Not pLayer.Name = pFLayer.Name Then
                pTemp = pLayer
                pTemp.Selectable = False
            End If
            pLayer = pEnumLayer.Next
        Loop

        'Clean objects 
        pFLayer = Nothing
        pID = Nothing
        pEnumLayer = Nothing
        pLayer = Nothing
        pTemp = Nothing

    End Sub

    Private Sub txtOUT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOUT.TextChanged
        ' The output name is checked again on every keystroke.
        ValidateString(txtOUT.Text, "Output name", "Source Layer")

    End Sub

    Private Sub btnDRAW_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDRAW.Click
        Dim pID As UID
        Dim cmdItem As ICommandItem
        Dim cBars As ICommandBars

        'Set application and command variables
        cBars = m_pApp.Document.CommandBars
        pID = New UIDClass

        'Activate the appropriate tool
        pID.Value = "CyviTo.Tool_SelectByPoly"
        ' The tool is looked up by its ProgID, so it must be registered under exactly this string.
        cmdItem = cBars.Find(pID, False, False)
        m_pApp.CurrentTool = cmdItem

    End Sub

End Class
