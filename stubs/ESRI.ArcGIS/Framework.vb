' Stand-in for ArcGIS Desktop (ArcObjects), which cannot be had here: the application framework, the base
' classes of commands, tools and toolbars, component category registration, the progress dialog and the editor.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.esriSystem
    Public Class UID
        Public Property Value As Object
    End Class

    Public Interface IClone
        Function Clone() As Object
    End Interface

    Public Interface ITrackCancel
        Function [Continue]() As Boolean
        Sub Cancel()
    End Interface

    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Message As String
    End Interface

    Public Interface IName
    End Interface

    Public Interface IExtension
        ReadOnly Property Name As String
    End Interface
End Namespace

Namespace ESRI.ArcGIS.SystemUI
    Public Interface ICommand
        ReadOnly Property Caption As String
        ReadOnly Property Enabled As Boolean
        Sub OnCreate(ByVal hook As Object)
        Sub OnClick()
    End Interface

    Public Interface ITool
        Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Sub OnDblClick()
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As IDocument
        Property CurrentTool As ICommandItem
        Function FindExtensionByName(ByVal extensionName As String) As IExtension
        ReadOnly Property hWnd As Integer
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface ICommandBars
        Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface ICommandItem
        Sub Execute()
    End Interface

    Public Interface IDockableWindowDef
        ReadOnly Property Caption As String
        ReadOnly Property ChildHWND As Integer
        ReadOnly Property Name As String
        Sub OnCreate(ByVal hook As Object)
        Sub OnDestroy()
        ReadOnly Property UserData As Object
    End Interface

    Public Interface IDockableWindow
        Sub Show(ByVal Show As Boolean)
        Function IsVisible() As Boolean
    End Interface

    Public Interface IDockableWindowManager
        Function GetDockableWindow(ByVal guid As UID) As IDockableWindow
    End Interface

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
        esriProgressGlobe = 1
    End Enum

    Public Interface IProgressDialog2
        Property CancelEnabled As Boolean
        Property Title As String
        Property Animation As esriProgressAnimationTypes
        Property Description As String
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ITrackCancel, ByVal hWnd As Integer) As IStepProgressor
    End Interface

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory
        Public Function Create(ByVal trackCancel As ITrackCancel, ByVal hWnd As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            Dim dialog As New ProgressDialog(trackCancel)
            dialog.Show()
            Return dialog
        End Function
    End Class

    Public Class ProgressDialogFactoryClass
        Inherits ProgressDialogFactory
    End Class

    ''' <summary>A small window with the step's description and a Cancel button that stops the tracker.</summary>
    Public Class ProgressDialog
        Inherits Form
        Implements IProgressDialog2, IStepProgressor
        Private ReadOnly m_label As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
        Private ReadOnly m_cancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}

        Public Sub New(ByVal trackCancel As ITrackCancel)
            Size = New Size(360, 130)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(m_label)
            Controls.Add(m_cancel)
            AddHandler m_cancel.Click, Sub() trackCancel.Cancel()
        End Sub
        Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
            Get
                Return m_cancel.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_cancel.Enabled = value
            End Set
        End Property
        Public Property Title As String Implements IProgressDialog2.Title
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property
        ''' <summary>
        ''' Only stored: this stub's dialog shows no animation.
        ''' </summary>
        Public Property Animation As esriProgressAnimationTypes Implements IProgressDialog2.Animation
        Public Property Description As String Implements IProgressDialog2.Description
            Get
                Return m_label.Text
            End Get
            Set(ByVal value As String)
                m_label.Text = value
                Application.DoEvents()
            End Set
        End Property
        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            Close()
        End Sub
        ''' <summary>
        ''' Range, step and message are only stored, so no bar is drawn and Message is never shown.
        ''' In the ArcObjects progressor, these drive and label the progress bar.
        ''' </summary>
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer Implements IStepProgressor.StepValue
        Public Property Message As String Implements IStepProgressor.Message
    End Class
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
        Sub UpdateContents()
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs
    ''' <summary>A component category: the registry keys of the classes registered in it.</summary>
    Public Class ComponentCategory(Of T)
        Public Shared ReadOnly Keys As New List(Of String)
        ''' <summary>
        ''' Keeps the key in an in-memory list that lasts only for this run. In ArcObjects,
        ''' registration writes the class into the component category in the Windows registry.
        ''' </summary>
        Public Shared Sub Register(ByVal regKey As String)
            If Not Keys.Contains(regKey) Then Keys.Add(regKey)
        End Sub
        Public Shared Sub Unregister(ByVal regKey As String)
            Keys.Remove(regKey)
        End Sub
    End Class

    Public NotInheritable Class MxCommands
        Inherits ComponentCategory(Of MxCommands)
    End Class

    Public NotInheritable Class MxCommandBars
        Inherits ComponentCategory(Of MxCommandBars)
    End Class

    Public NotInheritable Class MxDockableWindows
        Inherits ComponentCategory(Of MxDockableWindows)
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.BaseClasses
    Public MustInherit Class BaseCommand
        Implements ESRI.ArcGIS.SystemUI.ICommand
        Protected m_category, m_caption, m_message, m_toolTip, m_name As String
        Protected m_bitmap As Bitmap
        Protected m_enabled As Boolean = True

        Public Overridable ReadOnly Property Caption As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Enabled As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property
        Public ReadOnly Property Tooltip As String
            Get
                Return m_toolTip
            End Get
        End Property
        Public MustOverride Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        Public MustOverride Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ESRI.ArcGIS.SystemUI.ITool
        Protected m_cursor As Cursor

        Public Overridable Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
        End Sub
        Public Overridable Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove
        End Sub
        Public Overridable Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick
        End Sub
    End Class

    Public MustInherit Class BaseToolbar
        ''' <summary>The items' ProgIds in order; an empty string stands for a group separator.</summary>
        Public ReadOnly Items As New List(Of String)
        Public Sub AddItem(ByVal progId As String)
            Items.Add(progId)
        End Sub
        Public Sub BeginGroup()
            Items.Add("")
        End Sub
        Public MustOverride ReadOnly Property Caption As String
        Public MustOverride ReadOnly Property Name As String
    End Class
End Namespace

Namespace ESRI.ArcGIS.Editor
    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
    End Enum

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        Sub StartEditing(ByVal workspace As IWorkspace)
        Sub StopEditing(ByVal saveChanges As Boolean)
        Sub StartOperation()
        Sub StopOperation(ByVal menuText As String)
    End Interface

    Public Interface IEditLayers
        Sub SetCurrentLayer(ByVal layer As IFeatureLayer, ByVal subtype As Integer)
    End Interface

    ''' <summary>The "ESRI Object Editor" extension: an edit session on one workspace at a time.</summary>
    Public Class Editor
        Implements IEditor, IEditLayers, IExtension
        Private m_state As esriEditState = esriEditState.esriStateNotEditing
        Private m_workspace As Workspace
        Public ReadOnly Property Name As String Implements IExtension.Name
            Get
                Return "ESRI Object Editor"
            End Get
        End Property
        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return m_state
            End Get
        End Property
        Public Sub StartEditing(ByVal workspace As IWorkspace) Implements IEditor.StartEditing
            If m_state = esriEditState.esriStateEditing Then Throw New InvalidOperationException("An edit session is already open.")
            m_state = esriEditState.esriStateEditing
            m_workspace = CType(workspace, Workspace)
            m_workspace.Editing = True
        End Sub
        ''' <summary>
        ''' saveChanges is not read, so the workspace's StopEditing runs the same way for True and
        ''' False. In ArcObjects, False discards the session's edits.
        ''' </summary>
        Public Sub StopEditing(ByVal saveChanges As Boolean) Implements IEditor.StopEditing
            m_state = esriEditState.esriStateNotEditing
            m_workspace?.StopEditing()
            m_workspace = Nothing
        End Sub
        ''' <summary>
        ''' Empty, so edits are not grouped into an undoable operation as in ArcObjects, and
        ''' StopOperation adds no undo entry.
        ''' </summary>
        Public Sub StartOperation() Implements IEditor.StartOperation
        End Sub
        Public Sub StopOperation(ByVal menuText As String) Implements IEditor.StopOperation
        End Sub
        ''' <summary>
        ''' Empty, so the layer and subtype are ignored. In ArcObjects, this sets the editor's
        ''' target layer for new features.
        ''' </summary>
        Public Sub SetCurrentLayer(ByVal layer As IFeatureLayer, ByVal subtype As Integer) Implements IEditLayers.SetCurrentLayer
        End Sub
    End Class
End Namespace
