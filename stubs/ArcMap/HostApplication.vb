' Stand-in for ArcMap, the application of ArcGIS Desktop, which cannot be had here: the application object, its
' document and command bars, ArcMap's own Select and Clear Selected Features commands, dockable windows, and the
' install of the add-in as regasm and the component category registrar would do it.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses

''' <summary>The application: one map with a layer per class of a geodatabase, and the add-in installed in it.</summary>
Public Class HostApplication
    Implements IApplication, IMxApplication, IDockableWindowManager

    Public Const SelectToolId As String = "esriArcMapUI.SelectTool"
    Public Const ClearSelectionId As String = "{37C833F3-DBFD-11D1-AA7E-00C04FA37860}"

    Private ReadOnly m_addIn As Assembly = GetType(CyviTo.Toolbar_CyviTo).Assembly
    Private ReadOnly m_map As New Map
    Private ReadOnly m_document As HostDocument
    Private ReadOnly m_editor As New ESRI.ArcGIS.Editor.Editor
    Private ReadOnly m_items As New Dictionary(Of Type, CommandItem)
    Private ReadOnly m_selectTool As CommandItem
    Private ReadOnly m_clearSelection As CommandItem
    Private m_currentTool As ICommandItem
    Public ReadOnly Toolbars As New List(Of BaseToolbar)
    Public ReadOnly DockableWindows As New List(Of DockableWindow)
    Public ReadOnly MainForm As MainForm

    ''' <summary>Opens the geodatabase and installs the add-in; the main window is made but not shown.</summary>
    Public Sub New(ByVal gdbPath As String)
        Dim classes As New List(Of IFeatureClass)
        Dim datasets = Workspace.Open(gdbPath).Datasets(esriDatasetType.esriDTFeatureClass)
        Dim ds = datasets.Next()
        While ds IsNot Nothing
            classes.Add(CType(ds, IFeatureClass))
            ds = datasets.Next()
        End While
        ' Polygons first, points last: AddLayer puts each new layer on top.
        For Each fc In classes.OrderByDescending(Function(c) c.ShapeType).ThenByDescending(Function(c) CType(c, IDataset).Name)
            m_map.AddLayer(New FeatureLayer With {.Name = CType(fc, IDataset).Name, .FeatureClass = fc})
        Next
        ESRI.ArcGIS.Geoprocessor.Geoprocessor.FocusMap = m_map
        m_document = New HostDocument(Me)
        m_selectTool = New CommandItem(Me, New SelectTool())
        m_clearSelection = New CommandItem(Me, AddressOf ClearSelection)
        MainForm = New MainForm(Me, IO.Path.GetFileName(IO.Path.GetFullPath(Workspace.LocalPath(gdbPath)).TrimEnd(IO.Path.DirectorySeparatorChar)))
        Install()
        CurrentTool = m_selectTool
    End Sub

    Public ReadOnly Property Map As Map
        Get
            Return m_map
        End Get
    End Property

    ''' <summary>Calls each ComRegisterFunction of the add-in, then builds the toolbars and dockable windows registered.</summary>
    Private Sub Install()
        For Each t In m_addIn.GetExportedTypes()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                If m.IsDefined(GetType(ComRegisterFunctionAttribute), False) Then m.Invoke(Nothing, New Object() {t})
            Next
        Next
        For Each t In Registered(MxCommandBars.Keys)
            Dim bar = CType(Activator.CreateInstance(t), BaseToolbar)
            Toolbars.Add(bar)
            Dim items As New List(Of CommandItem)
            For Each id In bar.Items
                Dim item = If(id = "", Nothing, GetItem(FindAddInType(id)))
                If id = "" OrElse item IsNot Nothing Then items.Add(item) Else Trace.WriteLine("No command class for " & id, "ArcMap")
            Next
            MainForm.AddToolbar(bar.Caption, items)
        Next
        For Each t In Registered(MxDockableWindows.Keys)
            Dim def = CType(Activator.CreateInstance(t), IDockableWindowDef)
            def.OnCreate(Me)
            DockableWindows.Add(New DockableWindow(MainForm, t, def))
        Next
    End Sub

    ''' <summary>The add-in's classes whose "HKEY_CLASSES_ROOT\CLSID\{guid}" keys a component category holds.</summary>
    Private Function Registered(ByVal keys As IEnumerable(Of String)) As List(Of Type)
        Dim types = m_addIn.GetExportedTypes()
        Return keys.Select(Function(k) New Guid(k.Substring(k.LastIndexOf("{"c)))).
            Select(Function(g) types.FirstOrDefault(Function(t) t.GUID = g)).Where(Function(t) t IsNot Nothing).ToList()
    End Function

    ''' <summary>A class's ProgId: its ProgIdAttribute, else its full name.</summary>
    Public Shared Function ProgIdOf(ByVal t As Type) As String
        Dim a = t.GetCustomAttribute(Of ProgIdAttribute)()
        Return If(a Is Nothing, t.FullName, a.Value)
    End Function

    ''' <summary>The add-in class named by a ProgId, a full class name or "{guid}".</summary>
    Public Function FindAddInType(ByVal id As String) As Type
        Return m_addIn.GetExportedTypes().FirstOrDefault(
            Function(t) String.Equals(ProgIdOf(t), id, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(t.FullName, id, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals("{" & t.GUID.ToString() & "}", id, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The one command item of a command class: made and given OnCreate the first time.</summary>
    Public Function GetItem(ByVal t As Type) As CommandItem
        If t Is Nothing OrElse Not GetType(ICommand).IsAssignableFrom(t) Then Return Nothing
        If Not m_items.ContainsKey(t) Then
            Dim command = CType(Activator.CreateInstance(t), ICommand)
            command.OnCreate(Me)
            m_items(t) = New CommandItem(Me, command)
        End If
        Return m_items(t)
    End Function

    ''' <summary>ICommandBars.Find: ArcMap's Select tool and Clear Selected Features, or a command registered under MxCommands.</summary>
    Public Function FindItem(ByVal identifier As Object) As ICommandItem
        Dim id = CStr(If(TypeOf identifier Is UID, CType(identifier, UID).Value, identifier))
        If String.Equals(id, SelectToolId, StringComparison.OrdinalIgnoreCase) Then Return m_selectTool
        If String.Equals(id, ClearSelectionId, StringComparison.OrdinalIgnoreCase) Then Return m_clearSelection
        Dim t = FindAddInType(id)
        If t Is Nothing OrElse Not Registered(MxCommands.Keys).Contains(t) Then Return Nothing
        Return GetItem(t)
    End Function

    ''' <summary>Presses the toolbar button of the command with this ProgId, as a click would.</summary>
    Public Sub Press(ByVal progId As String)
        Dim item = GetItem(FindAddInType(progId))
        Dim button = MainForm.Buttons.FirstOrDefault(Function(b) b.Tag Is item)
        If button Is Nothing Then Throw New ArgumentException("No toolbar button for " & progId)
        button.PerformClick()
    End Sub

    Private Sub ClearSelection()
        For Each layer In m_map.LayerList.OfType(Of IFeatureSelection)()
            layer.Clear()
        Next
        m_map.Refresh()
    End Sub

    Public ReadOnly Property Document As IDocument Implements IApplication.Document
        Get
            Return m_document
        End Get
    End Property

    ''' <summary>Making a tool current activates it: its OnClick runs, and the map view hands it the mouse.</summary>
    Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
        Get
            Return m_currentTool
        End Get
        Set(ByVal value As ICommandItem)
            m_currentTool = value
            Dim item = TryCast(value, CommandItem)
            If item IsNot Nothing AndAlso item.Command IsNot Nothing Then item.Command.OnClick()
            MainForm.ToolChanged()
        End Set
    End Property

    ''' <summary>The current tool, if the current item is one.</summary>
    Public ReadOnly Property Tool As ITool
        Get
            Dim item = TryCast(m_currentTool, CommandItem)
            Return If(item Is Nothing, Nothing, TryCast(item.Command, ITool))
        End Get
    End Property

    Public Function FindExtensionByName(ByVal extensionName As String) As IExtension Implements IApplication.FindExtensionByName
        Return If(extensionName = m_editor.Name, m_editor, Nothing)
    End Function

    Public ReadOnly Property hWnd As Integer Implements IApplication.hWnd
        Get
            Return MainForm.Handle.ToInt32()
        End Get
    End Property

    ''' <summary>The dockable window of the add-in class named by uid.Value (ProgId or "{guid}").</summary>
    Public Function GetDockableWindow(ByVal guid As UID) As IDockableWindow Implements IDockableWindowManager.GetDockableWindow
        Dim t = FindAddInType(CStr(guid.Value))
        Return DockableWindows.FirstOrDefault(Function(w) w.WindowType Is t)
    End Function
End Class

''' <summary>The map document: the focus map, which is also the active view, and the command bars.</summary>
Public Class HostDocument
    Implements IDocument, IMxDocument, ICommandBars
    Private ReadOnly m_app As HostApplication

    Public Sub New(ByVal app As HostApplication)
        m_app = app
    End Sub
    Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
        Get
            Return Me
        End Get
    End Property
    Public Function Find(ByVal identifier As Object, Optional ByVal noRecurse As Boolean = False, Optional ByVal noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
        Return m_app.FindItem(identifier)
    End Function
    Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
        Get
            Return m_app.Map
        End Get
    End Property
    Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
        Get
            Return m_app.Map
        End Get
    End Property
    Public Sub UpdateContents() Implements IMxDocument.UpdateContents
        m_app.MainForm.UpdateLayerList()
    End Sub
End Class

''' <summary>A command on a toolbar or found by ICommandBars.Find; a tool becomes the current tool when run.</summary>
Public Class CommandItem
    Implements ICommandItem
    Private ReadOnly m_app As HostApplication
    Private ReadOnly m_action As Action
    Public ReadOnly Command As ICommand

    Public Sub New(ByVal app As HostApplication, ByVal command As ICommand)
        m_app = app
        Me.Command = command
    End Sub
    Public Sub New(ByVal app As HostApplication, ByVal action As Action)
        m_app = app
        m_action = action
    End Sub
    Public Sub Execute() Implements ICommandItem.Execute
        If m_action IsNot Nothing Then
            m_action()
        ElseIf TypeOf Command Is ITool Then
            m_app.CurrentTool = Me
        Else
            Command.OnClick()
        End If
    End Sub
End Class

''' <summary>ArcMap's Select Features tool, the default tool; here it does nothing on the map.</summary>
Public Class SelectTool
    Inherits BaseTool
    Public Sub New()
        m_caption = "Select Features"
        m_name = "esriArcMapUI.SelectTool"
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
    End Sub
    Public Overrides Sub OnClick()
    End Sub
End Class

''' <summary>A dockable window: Show(True) docks its control beside the map under its caption, Show(False) hides it.</summary>
Public Class DockableWindow
    Implements IDockableWindow
    Private ReadOnly m_form As MainForm
    Private m_panel As Panel
    Public ReadOnly WindowType As Type
    Public ReadOnly Def As IDockableWindowDef

    Public Sub New(ByVal form As MainForm, ByVal windowType As Type, ByVal def As IDockableWindowDef)
        m_form = form
        Me.WindowType = windowType
        Me.Def = def
    End Sub
    Public Sub Show(ByVal Show As Boolean) Implements IDockableWindow.Show
        If Show AndAlso m_panel Is Nothing Then
            Dim control = CType(Def, Control)
            control.Dock = DockStyle.Fill
            m_panel = New Panel With {.Dock = DockStyle.Top, .Height = control.Height + 24}
            m_panel.Controls.Add(control)
            m_panel.Controls.Add(New Label With {.Text = Def.Caption, .Dock = DockStyle.Top, .Height = 20, .UseMnemonic = False,
                                                 .Font = New Font(m_form.Font, FontStyle.Bold), .BackColor = SystemColors.ActiveCaption})
            m_form.DockPanel.Width = Math.Max(m_form.DockPanel.Width, control.Width + 8)
            m_form.DockPanel.Controls.Add(m_panel)
        End If
        If m_panel Is Nothing Then Exit Sub
        ' Tag holds whether the window is shown (Visible reads False while the main window is hidden).
        m_panel.Tag = Show
        m_panel.Visible = Show
        m_form.DockPanel.Visible = m_form.DockPanel.Controls.Cast(Of Control)().Any(Function(c) CBool(c.Tag))
    End Sub
    Public Function IsVisible() As Boolean Implements IDockableWindow.IsVisible
        Return m_panel IsNot Nothing AndAlso CBool(m_panel.Tag)
    End Function
End Class
