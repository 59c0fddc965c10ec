Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs

''' <summary>
''' Opens the trajectory analysis dialog.
''' </summary>
<ComClass(Cmd_EjectTraject.ClassId, Cmd_EjectTraject.InterfaceId, Cmd_EjectTraject.EventsId), _
 System.Runtime.InteropServices.ProgId("CyviTo.Cmd_EjectTraject")> _
Public NotInheritable Class Cmd_EjectTraject
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4fea93be-1b32-4e33-b94c-4903e086f513"
    Public Const InterfaceId As String = "ad08c990-3cb6-4d19-a282-a987e6063c39"
    Public Const EventsId As String = "f28a3952-953d-48be-9864-b86064a16214"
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
        m_caption = "Trajectory Analysis"
        m_message = "Draws ejecta trajectories from cluster ellipses."
        m_toolTip = "Trajectory Analysis"
        m_name = "VELVATECAstroTools_MIROVIOTrajectoryAnalysis"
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
        ' Modal: the form runs its analysis and sets m_fTAForm back to Nothing when it closes.
        m_fTAForm = New Frm_TrajectoryAnalysis
        m_fTAForm.ShowDialog()
    End Sub
End Class
