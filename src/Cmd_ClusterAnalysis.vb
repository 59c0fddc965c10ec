Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs

''' <summary>
''' Opens the cluster analysis dialog.
''' </summary>
<ComClass(Cmd_ClusterAnalysis.ClassId, Cmd_ClusterAnalysis.InterfaceId, Cmd_ClusterAnalysis.EventsId), _
 System.Runtime.InteropServices.ProgId("CyviTo.Cmd_ClusterAnalysis")> _
Public NotInheritable Class Cmd_ClusterAnalysis
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "2cce9b49-1160-42ec-8ff6-f39e9a012bc8"
    Public Const InterfaceId As String = "34bea306-0d63-4c0e-8121-b980f9388d36"
    Public Const EventsId As String = "2a05fa31-3dad-4fec-a953-7ecd1a25b5a4"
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
        m_caption = "Cluster Analysis"
        m_message = "Finds clusters of crater points and fits an ellipse to each."
        m_toolTip = "Cluster Analysis"
        m_name = "VELVATECAstroTools_MIROVIOClusterAnalysis"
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
        ' Modal: the form runs its analysis and sets m_fCAForm back to Nothing when it closes.
        m_fCAForm = New Frm_ClusterAnalysis
        m_fCAForm.ShowDialog()
    End Sub
End Class
