Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices

''' <summary>
''' Toolbar that groups the MIROVIO analysis commands.
''' </summary>
<ComClass(Toolbar_CyviTo.ClassId, Toolbar_CyviTo.InterfaceId, Toolbar_CyviTo.EventsId), _
 ProgId("CyviTo.Toolbar_CyviTo")> _
Public NotInheritable Class Toolbar_CyviTo
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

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
        ' Registering under MxCommandBars is what lets ArcMap offer this toolbar.
        MxCommandBars.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)

    End Sub

#End Region
#End Region

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "43414f69-dc72-433d-b4d5-5ee948f1343a"
    Public Const InterfaceId As String = "7776227f-c522-45de-995c-c980900922cd"
    Public Const EventsId As String = "dfb81562-c25b-4384-a921-f650e5eb4188"
#End Region

    Public Sub New()
        MyBase.New()

        ' Items are named by ProgId, so each string must match the ProgId of a registered command
        ' class.
        AddItem("CyviTo.DWin_ExportSelCommand")
        ' The separator sets the export command apart from the three analysis commands that
        ' follow.
        BeginGroup()
        AddItem("CyviTo.Cmd_ClusterAnalysis")
        AddItem("CyviTo.Cmd_EjectTraject")
        AddItem("CyviTo.Cmd_IntersectTraject")


    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' Title shown on the toolbar and in the toolbar list.
            Return "MIROVIO Analysis Tools"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Internal name of the toolbar, separate from the caption shown to users.
            Return "CyviTo"
        End Get
    End Property

End Class
