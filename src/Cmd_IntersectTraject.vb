Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs

''' <summary>
''' Opens the intersection analysis dialog.
''' </summary>
<ComClass(Cmd_IntersectTraject.ClassId, Cmd_IntersectTraject.InterfaceId, Cmd_IntersectTraject.EventsId), _
 System.Runtime.InteropServices.ProgId("CyviTo.Cmd_IntersectTraject")> _
Public NotInheritable Class Cmd_IntersectTraject
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7c062189-4cd3-4f7a-88ce-bc9dbbf631b0"
    Public Const InterfaceId As String = "cc526156-4eef-4780-9680-e9fc549c163f"
    Public Const EventsId As String = "fdf81c97-26f7-4c44-b077-b6826e110fdf"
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
        m_caption = "Intersection Analysis"
        m_message = "Finds where trajectories cross and the centres of the crossing clusters."
        m_toolTip = "Intersection Analysis"
        m_name = "VELVATECAstroTools_MIROVIOIntersectionAnalysis"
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
        ' Modal: the form runs its analysis and sets m_fIAForm back to Nothing when it closes.
        m_fIAForm = New Frm_IntersectionAnalysis
        m_fIAForm.ShowDialog()
    End Sub
End Class
