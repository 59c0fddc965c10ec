Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs

''' <summary>
''' Shows the Spatial Select & Export dockable window.
''' </summary>
<ComClass(DWin_ExportSelCommand.ClassId, DWin_ExportSelCommand.InterfaceId, DWin_ExportSelCommand.EventsId), _
 System.Runtime.InteropServices.ProgId("CyviTo.DWin_ExportSelCommand")> _
Public NotInheritable Class DWin_ExportSelCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "51e88a13-e8b0-4860-b3d3-7079aea89455"
    Public Const InterfaceId As String = "a419c8d8-76f7-446e-9f22-0319b38b3dbc"
    Public Const EventsId As String = "045c5c71-e4c9-4a35-b541-4dc13ba15f34"
#End Region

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
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering under MxCommands is what lets ArcMap place this command on a toolbar.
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
        m_caption = "Spatial Select & Export"
        m_message = "Shows the window to select points by polygon and export them."
        m_toolTip = "Spatial Select & Export"
        m_name = "VELVATECAstroTools_MIROVIOSpatialSelectExport"
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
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
        Dim pDWinMgr As IDockableWindowManager
        Dim pUID As UID
        Dim pDWin As IDockableWindow

        ' The window is found by the ProgId it was registered with under MxDockableWindows.
        pDWinMgr = m_pApp
        pUID = New UID
        pUID.Value = "CyviTo.DWin_ExportSel"
        pDWin = pDWinMgr.GetDockableWindow(pUID)
        pDWin.Show(True)
    End Sub
End Class
