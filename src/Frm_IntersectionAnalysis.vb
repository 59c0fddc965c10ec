' Collects the parameters for a trajectory intersection cluster analysis in ArcMap, derives the
' output names from them, checks those names, and then runs the analysis as a chain of
' geoprocessing steps behind a cancellable progress dialog. The chosen polyline layer's name is
' stored in the shared m_sIAFLayer. UpdateFormValues and the Leave handlers rebuild the chained
' names I_…, B_… and M_… whenever an input changes. The OK button runs FormErrorHandler, which
' validates the inputs and looks for name collisions in the layer's file geodatabase. Only when
' every check passes does it call LoadProgressForm, which packs the values into an IAPARAM and
' runs MIROVIO_Intersection_Analysis_Program. Clicking or entering controls fills the side help
' panel through the HELP_ routines.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor

''' <summary>
''' The chosen layer name lives in the module field m_sIAFLayer, not in the combo box. It is set on
''' a valid selection and cleared when the drop-down closes empty. FormErrorHandler and
''' LoadProgressForm read it later, so it must stay in step with cboLAYER.
''' </summary>
Public Class Frm_IntersectionAnalysis

    ''' <summary>
    ''' Runs the edit-session check, seeds the two operator combo boxes, matches the merge panel to
    ''' the checkbox state and shows the general help text.
    ''' </summary>
    Private Sub Frm_IntersectionAnalysis_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim pEditor As IEditor
        Dim fEditSession As Boolean

        ' FindExtensionByName returns a plain object, which is late-bound into IEditor, so
        ' EditState is read from whatever extension carries that name.
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        ' The rest of this Load handler still runs after DialogResult Cancel ends the dialog.
        fEditSession = pEditor.EditState = esriEditState.esriStateEditing
        If fEditSession = True Then
            MsgBox("You must be out of an edit session to continue.", MsgBoxStyle.Exclamation, "Edit Session in Progress")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

        ' Index -1 means no item is chosen, so the defaults apply only on first display and pick
        ' the fourth and fifth designer items. The selected text is later concatenated directly in
        ' front of txtNQUERY and txtCPNUM to build selection expressions.
        If cboNMOD.SelectedIndex = -1 Then cboNMOD.SelectedIndex = 3
        If cboCMOD.SelectedIndex = -1 Then cboCMOD.SelectedIndex = 4

        ' Applies the same layout rules as chkLAYMERGE_CheckedChanged, so the panel and its
        ' add/remove buttons match a checkbox value set in the designer.
        If chkLAYMERGE.Checked = False Then
            splcLAYMER.Panel1Collapsed = True
            btnLMADD.Enabled = False
            btnLMREM.Enabled = False
        Else
            splcLAYMER.Panel1Collapsed = False
            btnLMADD.Enabled = True
            btnLMREM.Enabled = True
        End If

        Call HELP_Form()

    End Sub

    ''' <summary>
    ''' Rebuilds the list on every opening, so it reflects layers added to or removed from the focus
    ''' map since the last time. Clearing first prevents duplicate entries.
    ''' </summary>
    Private Sub cboLAYER_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.DropDown
        Dim pDoc As IDocument
        Dim pMxDoc As IMxDocument
        pDoc = m_pApp.Document
        pMxDoc = pDoc

        Try
            Dim pUID As UID
            Dim pEnumLayer As IEnumLayer
            Dim pLayer As ILayer
            Dim pFLayer As IFeatureLayer

            cboLAYER.Items.Clear()
            pUID = New UID
            ' Layers is given this UID as a type filter. The True argument asks the map for
            ' matching layers nested inside group layers as well.
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            pEnumLayer = pMxDoc.FocusMap.Layers(pUID, True)

            pLayer = pEnumLayer.Next
            While Not pLayer Is Nothing
                ' A COM cast from ILayer to IFeatureLayer. If a returned layer does not support
                ' it, or its FeatureClass cannot be read, control jumps to the Catch block and the
                ' names already added stay in the list.
                pFLayer = pLayer
                ' Layers with a broken source have no FeatureClass and are skipped. Only polyline
                ' layers are listed, and they are listed by name, which is why later code finds
                ' the layer again through GetFLayerByName.
                If Not pFLayer.FeatureClass Is Nothing AndAlso pFLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    cboLAYER.Items.Add(pLayer.Name)
                End If
                pLayer = pEnumLayer.Next
            End While
        Catch ex As Exception
            ' Any exception ends the scan early, so the list can be partly filled when this
            ' message appears.
            MsgBox("No polyine feature layers available.", MsgBoxStyle.Exclamation, "No Layers")
        End Try
    End Sub

    ''' <summary>
    ''' When the list closes with nothing chosen, m_sIAFLayer is forgotten so OK reports a missing
    ''' layer. The derived names are cleared only if the merge list cannot still supply a base name.
    ''' </summary>
    Private Sub cboLAYER_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.DropDownClosed
        If cboLAYER.SelectedIndex = -1 Then
            If lstbLAYMER.Items.Count = 0 Then
                txtLMOUT.Text = ""
                txtIOUT.Text = ""
                txtBDOUT.Text = ""
                txtCOUT.Text = ""
            End If
            m_sIAFLayer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rejects any source that is not a file geodatabase feature class. Setting SelectedIndex to -1
    ''' raises this event again, and that second pass takes the ElseIf branch and clears the names
    ''' when the merge list is empty.
    ''' </summary>
    Private Sub cboLAYER_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLAYER.SelectedIndexChanged
        If cboLAYER.SelectedIndex <> -1 Then
            Dim pFLayer As IFeatureLayer

            pFLayer = GetFLayerByName(cboLAYER.Text)

            ' DataSourceType is compared as an exact string. Any other wording, such as a
            ' shapefile or enterprise geodatabase source, fails here.
            If pFLayer.DataSourceType <> "File Geodatabase Feature Class" Then
                MsgBox("Make sure the layer selected is a 'Feature Class' within a 'File Geodatabase'", MsgBoxStyle.Exclamation, "Invalid Source Type")
                cboLAYER.SelectedIndex = -1
                Exit Sub
            End If

            ' Stored before UpdateFormValues runs, so the name used for output naming and the name
            ' used by the OK path come from the same accepted selection.
            m_sIAFLayer = cboLAYER.Text
            UpdateFormValues()
        ElseIf lstbLAYMER.Items.Count = 0 Then
            txtLMOUT.Text = ""
            txtIOUT.Text = ""
            txtBDOUT.Text = ""
            txtCOUT.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Unchecking discards the merge list and the merge output name. The derived names are then
    ''' cleared when no single layer is chosen, or rebuilt from the chosen layer otherwise.
    ''' </summary>
    Private Sub chkLAYMERGE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAYMERGE.CheckedChanged
        If chkLAYMERGE.CheckState = CheckState.Checked Then
            splcLAYMER.Panel1Collapsed = False
            btnLMADD.Enabled = True
            btnLMREM.Enabled = True
        Else
            splcLAYMER.Panel1Collapsed = True
            btnLMADD.Enabled = False
            btnLMREM.Enabled = False
            lstbLAYMER.Items.Clear()
            txtLMOUT.Text = ""
            If cboLAYER.SelectedIndex = -1 Then
                txtIOUT.Text = ""
                txtBDOUT.Text = ""
                txtCOUT.Text = ""
            Else
                UpdateFormValues()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the layer shown in the combo box to the merge list, at most once. The duplicate test
    ''' compares the display text of each item against cboLAYER.Text.
    ''' </summary>
    Private Sub btnLMADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLMADD.Click
        If cboLAYER.SelectedIndex = -1 Then
            MsgBox("No layer selected from the 'Layer:' menu.", MsgBoxStyle.Exclamation, "Empty Selection")
            Exit Sub
        Else
            Dim lstblist As Boolean
            lstblist = False

            If lstbLAYMER.Items.Count <> 0 Then
                For i = 0 To lstbLAYMER.Items.Count - 1
                    If cboLAYER.Text = lstbLAYMER.Items.Item(i) Then
                        lstblist = True
                        MsgBox("The layer is already in the list.", MsgBoxStyle.Information, "Multiple Layers")
                        Exit For
                    End If
                Next i
            End If

            If lstblist = False Then
                lstbLAYMER.Items.Add(cboLAYER.Text)
                If lstbLAYMER.Items.Count >= 1 Then
                    ' The merge output name defaults to the most recently added layer's name. For
                    ' example, adding "TracksA" and then "TracksB" sets txtLMOUT to "TracksB", and
                    ' UpdateFormValues then gives "I_TracksB".
                    txtLMOUT.Text = lstbLAYMER.Items.Item(lstbLAYMER.Items.Count - 1)
                End If
                UpdateFormValues()
            End If
        End If
        Call HELP_Layer()
    End Sub

    ''' <summary>
    ''' Removes only the highlighted entry. The merge output box is emptied once the list is empty,
    ''' while txtIOUT and the other derived names keep their text until another handler rebuilds
    ''' them.
    ''' </summary>
    Private Sub btnLMREM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLMREM.Click
        If lstbLAYMER.SelectedIndex <> -1 Then
            lstbLAYMER.Items.RemoveAt(lstbLAYMER.SelectedIndex)
            If lstbLAYMER.Items.Count = 0 Then
                txtLMOUT.Text = ""
            End If
        End If

        Call HELP_Layer()
    End Sub

    ''' <summary>
    ''' Leaving the merge output box pushes an edited name through all three derived output names.
    ''' </summary>
    Private Sub txtLMOUT_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLMOUT.Leave
        UpdateFormValues()
    End Sub

    ''' <summary>
    ''' Each name is built from the one before it, so the three assignments must run in this order.
    ''' Example: layer "Paths", Custom distance 500, txtNQUERY "2000" and txtCPNUM "3" give I_Paths,
    ''' then B_I_Paths_N2000_D500, then M_B_I_Paths_N2000_D500_P3.
    ''' </summary>
    Private Sub UpdateFormValues()
        'Intersect output:
        'I_LAYER_NAME
        txtIOUT.Text = "I_" & SingleOrMultiLName()

        'Buffer output:
        'B_I_LAYER_NAME_N30000_DFF1o7
        'It contains:   name;nearest neighbor distance;buffering distance option
        txtBDOUT.Text = "B_" & txtIOUT.Text & "_N" & txtNQUERY.Text & BuffDistOpt()

        'Centroid output:
        'M_B_I_LAYER_NAME_N30000_DFF1o7_P5
        'It contains:   name;nearest neighbor distance;buffering distance option;points per cluster
        txtCOUT.Text = "M_" & txtBDOUT.Text & "_P" & txtCPNUM.Text
    End Sub

    ''' <summary>
    ''' Shared by several Leave and radio Click events. It tidies the numeric boxes, resets unusable
    ''' text to a default, and rebuilds only the buffer and centroid names. It starts from the
    ''' current txtIOUT text and does not call UpdateFormValues, so a hand-edited intersect name is
    ''' kept and carried forward without a new "I_" prefix.
    ''' </summary>
    Private Sub LMINB_NumTBoxNRadsUpd(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNQUERY.Leave, txtBDDISTFVAL.Leave, txtBDDISTVAL.Leave, txtIOUT.Leave, radBDDISTF.Click, radBDDIST.Click, radBDFIELD.Click
        'Check for proper input:
        Try
            ' CInt throws on text it cannot convert, and the Catch relies on that. Writing the
            ' result back normalises the text: " 0250 " becomes "250" and "12.6" becomes "13".
            ' Negative text such as "-5" converts but fails the test, so it stays as typed until
            ' FormErrorHandler rejects anything below 1.
            If (CInt(txtNQUERY.Text) > -1) Then
                txtNQUERY.Text = (CInt(txtNQUERY.Text)).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Distance to closest point' value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtNQUERY.Text = "1"
        End Try

        Try
            ' Only checks that the factor converts to Double; its text is never rewritten. For
            ' example, "1.70" stays as typed and yields "DFF1o70" in the buffer name.
            If (CDbl(txtBDDISTFVAL.Text) > -1) Then
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Nearest neighbor field x' factor value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtBDDISTFVAL.Text = "1.7"
        End Try

        Try
            If (CInt(txtBDDISTVAL.Text) > -1) Then
                txtBDDISTVAL.Text = (CInt(txtBDDISTVAL.Text)).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Custom' buffering distance value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtBDDISTVAL.Text = "1"
        End Try

        'Buffer output:
        'B_I_LAYER_NAME_N30000_DFF1o7
        'It contains:   name;nearest neighbor distance;buffering distance option
        txtBDOUT.Text = "B_" & txtIOUT.Text & "_N" & txtNQUERY.Text & BuffDistOpt()

        'Centroid output:
        'M_B_I_LAYER_NAME_N30000_DFF1o7_P5
        'It contains:   name;nearest neighbor distance;buffering distance option;points per cluster
        txtCOUT.Text = "M_" & txtBDOUT.Text & "_P" & txtCPNUM.Text
    End Sub

    ''' <summary>
    ''' Same pattern for points per cluster. Only the centroid name is rebuilt, and it starts from
    ''' the current txtBDOUT text, so a hand-edited buffer name carries into the centroid name.
    ''' </summary>
    Private Sub BC_NumTBoxUpd(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBDOUT.Leave, txtCPNUM.Leave
        'Check for proper input:
        Try
            If (CInt(txtCPNUM.Text) > -1) Then
                txtCPNUM.Text = (CInt(txtCPNUM.Text)).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Points per cluster' value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtCPNUM.Text = "5"
        End Try

        'Centroid output:
        'M_B_I_LAYER_NAME_N30000_DFF1o7_P5
        'It contains:   name;nearest neighbor distance;buffering distance option;points per cluster
        txtCOUT.Text = "M_" & txtBDOUT.Text & "_P" & txtCPNUM.Text
    End Sub

    ''' <summary>
    ''' Uses the merge output name only when merging is on and the list has at least one layer.
    ''' Otherwise it falls back to the combo box text, which is empty when no layer is chosen.
    ''' </summary>
    Private Function SingleOrMultiLName() As String
        If chkLAYMERGE.Checked = False Then
            SingleOrMultiLName = cboLAYER.Text
        Else
            If lstbLAYMER.Items.Count = 0 Then
                SingleOrMultiLName = cboLAYER.Text
            Else
                SingleOrMultiLName = txtLMOUT.Text
            End If
        End If
    End Function

    ''' <summary>
    ''' Encodes the buffer option into the name. "DF" is the nearest-neighbor field, "DFF" plus the
    ''' factor with "." replaced by "o" is the factored field (e.g. "2.25" gives "DFF2o25"), and "D"
    ''' plus the value is the custom distance. With no radio checked it returns "DF", matching the
    ''' field fallback used by the analysis.
    ''' </summary>
    Private Function BuffDistOpt() As String
        If radBDFIELD.Checked = True Then
            BuffDistOpt = "DF"
        ElseIf radBDDISTF.Checked = True Then
            BuffDistOpt = "DFF" & Replace(txtBDDISTFVAL.Text, ".", "o")
        ElseIf radBDDIST.Checked = True Then
            BuffDistOpt = "D" & txtBDDISTVAL.Text
        Else
            BuffDistOpt = "DF"
        End If
    End Function

    ''' <summary>
    ''' The button caption doubles as the panel state. Hiding collapses the help panel and pins the
    ''' form to its minimum width. Showing restores a 900 x 590 maximum and a width of 543.
    ''' </summary>
    Private Sub btnSHHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSHHELP.Click
        If btnSHHELP.Text = "<< Hide Help" Then
            'Collapse the second child control in the SplitContainer control (the help text box).
            splcHELP.Panel2Collapsed = True
            ' The maximum is lowered before the size is set. When showing, it is raised before the
            ' width grows to 543, so the new Size is never clamped by the old limit.
            Me.MaximumSize = New System.Drawing.Size(Me.MinimumSize.Width, Me.MaximumSize.Height())
            Me.Size = New System.Drawing.Size(Me.MinimumSize.Width, Me.Size.Height())
            btnSHHELP.Text = "Show Help >>"
        Else
            Me.MaximumSize = New System.Drawing.Size(900, 590)
            Me.Size = New System.Drawing.Size(543, Me.Size.Height())
            splcHELP.Panel2Collapsed = False
            btnSHHELP.Text = "<< Hide Help"
        End If
    End Sub

    ''' <summary>
    ''' OK runs only the checks. Validation, collision testing and the hand-off to LoadProgressForm
    ''' all happen inside FormErrorHandler.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Call FormErrorHandler()

    End Sub

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure shows a message and returns with the form
    ''' still open for correction. After the field checks, the layer's file geodatabase is reopened
    ''' from its path and every feature class name is compared with each planned output name.
    ''' </summary>
    Private Sub FormErrorHandler()
        Dim pFLayer As IFeatureLayer
        Dim pGDataset As IGeoDataset
        Dim pDataset As IDataset
        Dim pWorkspace As IWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim pWorkspaceGDB As IWorkspace
        Dim pEnumDataset As IEnumDataset
        Dim sBDOUT_MP As String
        Dim sIOUT_MP As String

        ' These "_MP" names are the ones LoadProgressForm writes into txtIOUT and txtBDOUT for the
        ' first-stage outputs. They are checked alongside the final names so that neither form of
        ' either output can overwrite an existing class.
        sIOUT_MP = txtIOUT.Text & "_MP"
        sBDOUT_MP = txtBDOUT.Text & "_MP"

        pFLayer = GetFLayerByName(m_sIAFLayer)
        ' Both a selected combo item and a resolvable layer are required. A cleared m_sIAFLayer or
        ' a layer since removed from the map stops the run here.
        If cboLAYER.SelectedIndex = -1 Or pFLayer Is Nothing Then
            MsgBox("Please select feature layer.", MsgBoxStyle.Exclamation, "Missing Parameter")
            Exit Sub
        End If

        'Merge Layers
        If chkLAYMERGE.Checked = True And lstbLAYMER.Items.Count <= 1 Then
            MsgBox("Please make sure there's more than one layer in the 'Merge multiple layers' list.", MsgBoxStyle.Exclamation, "Missing Parameters")
            Exit Sub
        ElseIf chkLAYMERGE.Checked = True Then
            If ValidateString(txtLMOUT.Text, "Merge output name", pFLayer.Name) = False Then
                Exit Sub
            End If
        End If
        'Intersect Points
        If ValidateString(txtIOUT.Text, "Intersect analysis output name", pFLayer.Name) = False Then
            Exit Sub
        End If
        'Near Analysis
        If CInt(txtNQUERY.Text) < 1 Then
            MsgBox("Please enter a valid 'Nearest neighbor distance' number to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        End If
        'Buffer Distance Options
        If radBDDIST.Checked = True Then
            If CInt(txtBDDISTVAL.Text) < 1 Then
                MsgBox("Please enter a valid 'Custom' distance value to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            End If
        ElseIf radBDDISTF.Checked = True Then
            ' IsNumeric runs first, so the CDbl conversion below only sees numeric text. The
            ' factor must then be strictly positive, so "0" and "-1.5" are refused.
            If IsNumeric(txtBDDISTFVAL.Text) = False Then
                MsgBox("Please enter a valid factor value to continue.", MsgBoxStyle.Exclamation, "Missing Parameter")
                Exit Sub
            ElseIf CDbl(txtBDDISTFVAL.Text) <= 0 Then
                MsgBox("Please enter a valid factor value to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            End If
        End If
        'Buffer Analysis
        If ValidateString(txtBDOUT.Text, "Buffer analysis output name", pFLayer.Name) = False Then
            Exit Sub
        End If
        'Centroid Analysis
        If CDbl(txtCPNUM.Text) < 1 Then
            MsgBox("Please enter a valid 'Points per cluster' number to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        End If
        If ValidateString(txtCOUT.Text, "Centroid analysis output name", pFLayer.Name) = False Then
            Exit Sub
        End If

        ' The layer's feature class is viewed as IDataset to reach its workspace. A fresh
        ' workspace is then opened from that path with the file geodatabase factory, which matches
        ' the source type enforced when the layer was chosen.
        pGDataset = pFLayer.FeatureClass
        pDataset = pGDataset
        pWorkspace = pDataset.Workspace
        Dim strPathName As String = pWorkspace.PathName
        pWorkspaceFactory = New FileGDBWorkspaceFactoryClass
        pWorkspaceGDB = pWorkspaceFactory.OpenFromFile(strPathName, 0)
        pEnumDataset = pWorkspaceGDB.Datasets(esriDatasetType.esriDTFeatureClass)
        pEnumDataset.Reset()

        pDataset = pEnumDataset.Next
        Do Until pDataset Is Nothing
            Dim strFCName As String = pDataset.Name

            ' The merge output name can only collide when merging is on, so it is compared only
            ' then.
            If chkLAYMERGE.Checked = True Then
                If UCase(strFCName) = UCase(txtLMOUT.Text) Then
                    MsgBox("Merge output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                    Exit Sub
                End If
            End If

            ' Comparison is case-insensitive through UCase, so an existing "i_tracks_mp" blocks
            ' "I_Tracks_MP". The first match found ends the scan with its own message.
            If UCase(strFCName) = UCase(sIOUT_MP) Then
                MsgBox("Intersect analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            ElseIf UCase(strFCName) = UCase(txtIOUT.Text) Then
                MsgBox("Intersect analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            ElseIf UCase(strFCName) = UCase(sBDOUT_MP) Then
                MsgBox("Buffer analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            ElseIf UCase(strFCName) = UCase(txtBDOUT.Text) Then
                MsgBox("Buffer analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            ElseIf UCase(strFCName) = UCase(txtCOUT.Text) Then
                MsgBox("Centroid analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub
            End If

            pDataset = pEnumDataset.Next
        Loop

        ' Reached only when every check passed and no feature class in the workspace shares a
        ' planned output name.
        Call LoadProgressForm()
    End Sub

    Private Sub LoadProgressForm()
        ' The first-stage intersect and buffer outputs get an "_MP" suffix, e.g. "I_Tracks"
        ' becomes "I_Tracks_MP". The analysis strips the suffix again to name its final outputs.
        txtIOUT.Text = txtIOUT.Text & "_MP"
        txtBDOUT.Text = txtBDOUT.Text & "_MP"

        ' Hidden rather than closed, so the controls can still be read while IAFPARAM is filled.
        Me.Hide()
        Dim IAFPARAM As IAPARAM
        IAFPARAM = New IAPARAM
        IAFPARAM.sFLAYER = m_sIAFLayer
        IAFPARAM.bLAYMERGE = chkLAYMERGE.Checked
        ' The first list entry is passed separately in sLMLAYREF, and all entries are joined with
        ' ";". For example, items A, B and C give sLMLIST "A;B;C". Items(0) exists because
        ' FormErrorHandler requires more than one entry when merging.
        If IAFPARAM.bLAYMERGE = True Then
            Dim lstbItem = lstbLAYMER.Items(0)
            IAFPARAM.sLMLAYREF = lstbItem
            For i = 1 To lstbLAYMER.Items.Count - 1
                lstbItem += ";" & lstbLAYMER.Items(i)
            Next
            IAFPARAM.sLMLIST = lstbItem
        End If
        IAFPARAM.sLMOUT = txtLMOUT.Text
        IAFPARAM.sIOUT = txtIOUT.Text
        IAFPARAM.sNMOD = cboNMOD.Text
        IAFPARAM.sNQUERY = txtNQUERY.Text
        IAFPARAM.bBDFIELD = radBDFIELD.Checked
        IAFPARAM.bBDDISTF = radBDDISTF.Checked
        IAFPARAM.sBDDISTFVAL = txtBDDISTFVAL.Text
        IAFPARAM.bBDDIST = radBDDIST.Checked
        IAFPARAM.sBDDISTVAL = txtBDDISTVAL.Text
        IAFPARAM.sBDOUT = txtBDOUT.Text
        IAFPARAM.sCMOD = cboCMOD.Text
        IAFPARAM.sCPNUM = txtCPNUM.Text
        IAFPARAM.sCOUT = txtCOUT.Text

        ' Runs the whole analysis synchronously and returns after the summary report is saved,
        ' whether the run completed, was canceled or failed.
        MIROVIO_Intersection_Analysis_Program(IAFPARAM)

        ' m_fIAForm is set to Nothing before this form is closed and disposed.
        m_fIAForm = Nothing

        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Runs each stage in turn: merge, intersect, nearest neighbor, buffer, cluster statistics,
    ''' centroids, cleanup and I/O summary. Each step sets the progress text and appends the same
    ''' bracketed line to sSummary. Between stages the cancel tracker is checked, and a cancel adds
    ''' a CANCELED ending, disposes the dialog and saves the report under the centroid name sCOUT.
    ''' Outputs already created by earlier steps remain.
    ''' </summary>
    Private Sub MIROVIO_Intersection_Analysis_Program(ByVal IAF As IAPARAM)
        Dim sSummary As String = ""
        Dim iAdjCount As Integer
        Dim pProDlg As IProgressDialog2
        Dim pProDlgFact As IProgressDialogFactory
        Dim pStepPro As IStepProgressor
        Dim pTrkCan As ITrackCancel
        Dim sDate, sTime, sBuffName, sBDist, sInLayer, sIntName, sIntUCName As String
        Dim iField As Integer
        Dim sBuffType, sBuffDist As String

        Try
            pTrkCan = New CancelTrackerClass
            pProDlgFact = New ProgressDialogFactoryClass
            ' The progress dialog is parented to the application window and shares pTrkCan, so
            ' pressing its Cancel button makes pTrkCan.Continue return False at the next check.
            pProDlg = pProDlgFact.Create(pTrkCan, m_pApp.hWnd)
            pProDlg.CancelEnabled = True
            pProDlg.Title = "Intersection Analysis"
            pProDlg.Animation = esriProgressAnimationTypes.esriProgressSpiral

            ' The same dialog object is used through its IStepProgressor interface for range, step
            ' and message settings.
            pStepPro = pProDlg
            pStepPro.MinRange = 0
            pStepPro.MaxRange = 10
            pStepPro.StepValue = 1
            pStepPro.Message = "Progress:"

            iAdjCount = 0
            sInLayer = ""
            ' InStrRev is 1-based and String.Remove is 0-based, hence the -1. For "I_Tracks_MP",
            ' InStrRev gives 9 and Remove(8, 3) leaves "I_Tracks". Only the last "_MP", the
            ' suffix, is removed, and sBuffName below is derived the same way.
            sIntName = IAF.sIOUT.Remove(InStrRev(IAF.sIOUT, "_MP") - 1, 3)
            sIntUCName = sIntName & "_UC"
            sBuffName = IAF.sBDOUT.Remove(InStrRev(IAF.sBDOUT, "_MP") - 1, 3)

            ' Captured once and passed to the header and every SumEndProgram call, so all endings
            ' show the start time. Seconds carry a fraction: second 7 with millisecond 250 gives
            ' "7.25".
            sDate = Now.Month.ToString & "/" & Now.Day.ToString & "/" & Now.Year.ToString
            sTime = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & (Now.Second + Now.Millisecond / 1000).ToString
            sSummary += SumProgramHeader("MIROVIO_Intersection_Analysis_Program", sDate, sTime)

            'Merge Layers
            If IAF.bLAYMERGE Then
                sInLayer = IAF.sLMOUT
                pProDlg.Description = "Merging input layers..."
                sSummary += vbNewLine & " [Merging input layers...]"
                MergeGP(IAF.sLMLAYREF, IAF.sLMLIST, IAF.sLMOUT)
            Else
                sInLayer = IAF.sFLAYER
            End If

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Intersect Points
            sSummary = sSummary & vbNewLine & vbNewLine & " INTERSECTION ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
            pProDlg.Description = "Intersecting trajectories..."
            sSummary += vbNewLine & " [Intersecting trajectories...]"
            ' Three-step naming chain. Intersections go to sIOUT, e.g. "I_Tracks_MP". The
            ' single-part result goes to "I_Tracks_UC", and the collected events go to the final
            ' "I_Tracks" used by every later step.
            IntersectGP(sInLayer, IAF.sIOUT, "POINT")
            pProDlg.Description = "Multipart to singlepart intersections..."
            sSummary += vbNewLine & " [Multipart to singlepart intersections...]"
            MPart2SPartGP(IAF.sIOUT, sIntUCName)
            pProDlg.Description = "Collecting coincident intersections..."
            sSummary += vbNewLine & " [Collecting coincident intersections...]"
            CollectEventsGP(sIntUCName, sIntName)
            sSummary += GetFeatCountSumm("Total number of intersections", sIntName)
            pProDlg.Description = "Changing intersections layer symbology..."
            sSummary += vbNewLine & " [Changing intersections layer symbology...]"
            ChangePointSymbol(sIntName)

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Near Analysis
            sSummary = sSummary & vbNewLine & vbNewLine & " NEAREST NEIGHBOR ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
            pProDlg.Description = "Near analysis..."
            sSummary += vbNewLine & " [Near analysis...]"
            ' Failures in the statistics summaries are swallowed at this and later CalcStats
            ' calls, so a report section cannot stop the analysis.
            NearGP(sIntName)
            Try
                sSummary += CalcStats("Intersections Near Distance", sIntName, "NEAR_DIST")
            Catch ex As Exception
            End Try

            ' The factored field is added only when missing, so a rerun against an existing layer
            ' overwrites it. The factor text is inserted verbatim into the expression: "1.7" gives
            ' "[NEAR_DIST]*1.7".
            If IAF.bBDDISTF Then
                iField = FindField(sIntName, "NDIST_FACT")
                If iField = -1 Then
                    pProDlg.Description = "Adding factored near distance field..."
                    sSummary += vbNewLine & " [Adding factored near distance field...]"
                    AddField(sIntName, "NDIST_FACT", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                    pProDlg.Description = "Calculating factored near distance..."
                    sSummary += vbNewLine & " [Calculating factored near distance...]"
                    Calculator(sIntName, "NDIST_FACT", "[NEAR_DIST]*" & IAF.sBDDISTFVAL, False, "")
                Else
                    pProDlg.Description = "Recalculating factored near distance..."
                    sSummary += vbNewLine & " [Recalculating factored near distance...]"
                    Calculator(sIntName, "NDIST_FACT", "[NEAR_DIST]*" & IAF.sBDDISTFVAL, False, "")
                End If
            End If

            pProDlg.Description = "Selecting by nearest neighbor distance..."
            sSummary += vbNewLine & " [Selecting by nearest neighbor distance...]"
            ' Operator text from cboNMOD and the distance are concatenated with no space, so "<"
            ' and "500" become "<500". The resulting selection on sIntName is what the buffer step
            ' works from.
            SelectByAttributes(sIntName, "NEAR_DIST", IAF.sNMOD & IAF.sNQUERY, False)
            sSummary += GetFeatCountSumm("Number of intersections with selected distance " & IAF.sNMOD & " " & IAF.sNQUERY, sIntName)

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Buffer Analysis
            Try
                sSummary = sSummary & vbNewLine & vbNewLine & " BUFFER ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
                pProDlg.Description = "Creating buffer feautre class..."
                sSummary += vbNewLine & " [Creating buffer feautre class...]"
                CreateFCGP(sIntName, IAF.sBDOUT, "POLYGON")

                sBuffType = ""
                sBuffDist = ""
                ' Maps the chosen option to a buffer type and distance. Field and no-option both
                ' use NEAR_DIST, custom uses the entered value, and factored uses NDIST_FACT,
                ' which is filled only when the factored option is set.
                If IAF.bBDFIELD Then
                    sBuffType = "FIELD"
                    sBuffDist = "NEAR_DIST"
                ElseIf IAF.bBDDIST Then
                    sBuffType = "CUSTOM"
                    sBuffDist = IAF.sBDDISTVAL
                ElseIf IAF.bBDDISTF Then
                    sBuffType = "FIELD"
                    sBuffDist = "NDIST_FACT"
                Else
                    sBuffType = "FIELD"
                    sBuffDist = "NEAR_DIST"
                End If

                pProDlg.Description = "Buffering selected points..."
                sSummary += vbNewLine & " [Buffering selected points...]"
                Buffer(sIntName, IAF.sBDOUT, sBuffType, sBuffDist, sBuffDist)

                If Not pTrkCan.Continue Then
                    sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                    ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                    SaveSummaryReport(IAF.sCOUT, sSummary)
                    Exit Sub
                End If

                pProDlg.Description = "Dissolving buffer polygons..."
                sSummary += vbNewLine & " [Dissolving buffer polygons...]"
                ' The dissolve writes to sBuffName, the buffer name without "_MP". That layer
                ' holds the clusters used by all later steps.
                DissolveGP(IAF.sBDOUT, sBuffName, False, "", False)

                If Not pTrkCan.Continue Then
                    sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                    ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                    SaveSummaryReport(IAF.sCOUT, sSummary)
                    Exit Sub
                End If

                pProDlg.Description = "Checking for adjacent buffer polygons..."
                sSummary += vbNewLine & " [Checking for adjacent buffer polygons...]"
                ' When any dissolved polygons are adjacent, they are dissolved again into a "_AD"
                ' copy. sBuffName is emptied and refilled from that copy, so later steps keep
                ' using the same layer name with the merged polygons.
                iAdjCount = SelectAdjF(sBuffName)
                sSummary = sSummary & vbNewLine & vbNewLine & Space(3) & ">> Number of adjacent polygons: " & iAdjCount.ToString & vbNewLine

                If Not pTrkCan.Continue Then
                    sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                    ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                    SaveSummaryReport(IAF.sCOUT, sSummary)
                    Exit Sub
                End If

                If iAdjCount <> 0 Then
                    pProDlg.Description = "Dissolving adjacent buffer polygons..."
                    sSummary += vbNewLine & " [Dissolving adjacent buffer polygons...]"
                    DissolveGP(sBuffName, sBuffName & "_AD", False, "", False)
                    DelFeaturesGP(sBuffName)
                    AppendGP(sBuffName & "_AD", sBuffName)
                End If

                pProDlg.Description = "Performing clear selection..."
                sSummary += vbNewLine & " [Performing clear selection...]"
                ' Clears the nearest-neighbor selection on the intersections, so the steps after
                ' this work on that layer without it.
                ClearSelection(sIntName)
            Catch ex As Exception
                sSummary += SumEndProgram("ERROR: Buffer analysis error.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End Try

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Cluster statistics
            pProDlg.Description = "Adding point count field..."
            sSummary += vbNewLine & " [Adding point count field...]"
            ' Each cluster gets its intersection count, its area and their ratio. For example, 12
            ' points in 0.5 km² gives PNT_DENS 24. The fields must be filled in this order because
            ' the density expression reads the other two.
            AddField(sBuffName, "PNT_COUNT", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
            pProDlg.Description = "Obtaining cluster intersection count..."
            sSummary += vbNewLine & " [Obtaining cluster intersection count...]"
            PointCount(sBuffName, sIntName, esriSpatialRelEnum.esriSpatialRelIntersects, "PNT_COUNT")
            Try
                sSummary += CalcStats("Number of Intersections per Cluster", sBuffName, "PNT_COUNT")
            Catch ex As Exception
            End Try

            pProDlg.Description = "Adding area (km2) field..."
            sSummary += vbNewLine & " [Adding area (km2) field...]"
            AddField(sBuffName, "B_AREA_KM2", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
            pProDlg.Description = "Obtaining cluster area (km2)..."
            sSummary += vbNewLine & " [Obtaining cluster area (km2)...]"
            PolygonAreaKm2(sBuffName, "B_AREA_KM2")

            pProDlg.Description = "Adding intersection density field..."
            sSummary += vbNewLine & " [Adding intersection density field...]"
            AddField(sBuffName, "PNT_DENS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
            pProDlg.Description = "Calculating cluster intersection density..."
            sSummary += vbNewLine & " [Calculating cluster intersection density...]"
            Calculator(sBuffName, "PNT_DENS", "[PNT_COUNT] / [B_AREA_KM2]", False, "")

            pProDlg.Description = "Adding buffer join ID field..."
            sSummary += vbNewLine & " [Adding buffer join ID field...]"
            AddField(sBuffName, "B_JOID", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
            pProDlg.Description = "Obtaining buffer join ID..."
            sSummary += vbNewLine & " [Obtaining buffer join ID...]"
            ' B_JOID copies each cluster's ObjectID so that id survives into the spatial join and
            ' the mean-center output, where it groups records and keys the later attribute join.
            Calculator(sBuffName, "B_JOID", "[ObjectID]", False, "")

            pProDlg.Description = "Performing spatial join..."
            sSummary += vbNewLine & " [Performing spatial join...]"
            ' The join output is named from both layers, e.g.
            ' "I_Tracks_B_I_Tracks_N2000_D500_JOIN". One-to-many keeps a record per intersection
            ' and cluster pair.
            SpatialJoinGP(sIntName, sBuffName, sIntName & "_" & sBuffName & "_JOIN", "JOIN_ONE_TO_MANY")

            pProDlg.Description = "Selecting clusters by number of intersections..."
            sSummary += vbNewLine & " [Selecting clusters by number of intersections...]"
            ' Same operator-plus-number pattern as the near selection. With no qualifying
            ' clusters, the run ends as INTERRUPTED after the intersection and buffer outputs have
            ' already been written.
            SelectByAttributes(sIntName & "_" & sBuffName & "_JOIN", "PNT_COUNT", IAF.sCMOD & IAF.sCPNUM, False)

            If GetSelectionCount(sIntName & "_" & sBuffName & "_JOIN") <= 0 Then
                MsgBox("There are no intersection clusters with " & IAF.sCMOD & IAF.sCPNUM & " intersections.", MsgBoxStyle.Information, "Centroid Analysis Interrupted")
                sSummary += SumEndProgram("INTERRUPTED: No clusters to compute centroid.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            ' Repeats the selection on the cluster layer only to count qualifying clusters for the
            ' report, then clears it.
            SelectByAttributes(sBuffName, "PNT_COUNT", IAF.sCMOD & IAF.sCPNUM, False)
            sSummary = sSummary & GetFeatCountSumm("Number of clusters/centroids with " & IAF.sCMOD & " " & IAF.sCPNUM & " intersections", sBuffName)
            ClearSelection(sBuffName)

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Centroid Analysis
            sSummary = sSummary & vbNewLine & vbNewLine & " CLUSTER CENTROID ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
            pProDlg.Description = "Generating cluster centriods..."
            sSummary += vbNewLine & " [Generating cluster centriods...]"
            ' Mean centers are computed from the selected join records, grouped by B_JOID, so each
            ' qualifying cluster yields one centroid in sCOUT.
            MeanCenterGP(sIntName & "_" & sBuffName & "_JOIN", IAF.sCOUT, "B_JOID")
            pProDlg.Description = "Performing clear selection..."
            sSummary += vbNewLine & " [Performing clear selection...]"
            ClearSelection(sIntName & "_" & sBuffName & "_JOIN")

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            pProDlg.Description = "Updating centroid table..."
            sSummary += vbNewLine & " [Updating centroid table...]"
            ' The target fields must exist before the join. The join must stay in place while the
            ' three calculations read table-qualified names such as
            ' "[B_I_Tracks_N2000_D500.PNT_COUNT]", and it is removed afterwards.
            AddField(IAF.sCOUT, "B_PNT_COUNT", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
            AddField(IAF.sCOUT, "B_AREA_KM2", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
            AddField(IAF.sCOUT, "B_PNT_DENS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
            AddJoinGP(IAF.sCOUT, sBuffName, "B_JOID", "B_JOID")
            Calculator(IAF.sCOUT, "B_PNT_COUNT", "[" & sBuffName & ".PNT_COUNT]", True, "")
            Calculator(IAF.sCOUT, "B_AREA_KM2", "[" & sBuffName & ".B_AREA_KM2]", True, "")
            Calculator(IAF.sCOUT, "B_PNT_DENS", "[" & sBuffName & ".PNT_DENS]", True, "")
            RemoveJoinGP(IAF.sCOUT, sBuffName)

            ' Text fields record the run's parameters on every centroid: the near threshold, the
            ' buffer distance rule (NEAR_DIST, "FIX_DIST=" plus value, or NEAR_DIST times the
            ' factor) and the points-per-cluster threshold.
            AddField(IAF.sCOUT, "B_NEAR", esriFieldType.esriFieldTypeString, 0, 0, 0)
            Calculator(IAF.sCOUT, "B_NEAR", IAF.sNMOD & IAF.sNQUERY, False, "")

            If IAF.bBDFIELD Then
                sBDist = "[NEAR_DIST]"
            ElseIf IAF.bBDDIST Then
                sBDist = "FIX_DIST=" & IAF.sBDDISTVAL
            ElseIf IAF.bBDDISTF Then
                sBDist = "[NEAR_DIST]*" & IAF.sBDDISTFVAL
            Else
                sBDist = "[NEAR_DIST]"
            End If
            AddField(IAF.sCOUT, "B_DIST", esriFieldType.esriFieldTypeString, 0, 0, 0)
            Calculator(IAF.sCOUT, "B_DIST", sBDist, False, "")

            AddField(IAF.sCOUT, "M_PNTCOUNT", esriFieldType.esriFieldTypeString, 0, 0, 0)
            Calculator(IAF.sCOUT, "M_PNTCOUNT", IAF.sCMOD & IAF.sCPNUM, False, "")

            Try
                sSummary += CalcStats("Number of Intersections per Centroid", IAF.sCOUT, "B_PNT_COUNT")
            Catch ex As Exception
            End Try
            Try
                sSummary += CalcStats("Centroid Intersection Density", IAF.sCOUT, "B_PNT_DENS")
            Catch ex As Exception
            End Try

            ' The header describes the ordering GetTopResTable applies: intersection count
            ' descending, then cluster area ascending.
            sSummary = sSummary & vbNewLine & vbNewLine & Space(3) & "TOP BEST RESULTS: based on intersection count per cluster and cluster area"
            sSummary = sSummary & vbNewLine & vbNewLine & Space(7) & "Intersection count: descending order"
            sSummary = sSummary & vbNewLine & Space(7) & "Cluster area (km2): ascending order"
            sSummary += vbNewLine
            sSummary += GetTopResTable(IAF.sCOUT, "B_PNT_COUNT", "B_AREA_KM2")

            If Not pTrkCan.Continue Then
                sSummary += SumEndProgram("CANCELED: Intersection analysis canceled.", sDate, sTime)
                ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
                SaveSummaryReport(IAF.sCOUT, sSummary)
                Exit Sub
            End If

            'Remove extra layers
            pProDlg.Description = "Removing extra layers from map..."
            sSummary += vbNewLine & " [Removing extra layers from map...]"
            Try
                RemoveFLayer(IAF.sIOUT)
                RemoveFLayer(sIntName & "_" & sBuffName & "_JOIN")
                RemoveFLayer(sIntUCName)
                RemoveFLayer(IAF.sBDOUT)
                If iAdjCount <> 0 Then
                    RemoveFLayer(sBuffName & "_AD")
                End If
            Catch ex As Exception
            End Try

            'I/O Summary
            sSummary += vbNewLine
            sSummary = sSummary & vbNewLine & Space(1) & "I/O SUMMARY"
            sSummary = sSummary & vbNewLine & Space(1) & StrDup(81, "*")
            sSummary = sSummary & vbNewLine & Space(1) & "INPUT FEATURE LAYER (1)"
            sSummary = sSummary & vbNewLine & Space(3) & "Trajectory polylines:"
            sSummary = sSummary & vbNewLine & Space(4) & sInLayer
            sSummary += vbNewLine
            ' The count matches the names listed below: three on the map plus four off it gives 7,
            ' and the "_AD" layer makes 8.
            If iAdjCount <> 0 Then
                sSummary = sSummary & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (8)"
            Else
                sSummary = sSummary & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (7)"
            End If
            sSummary = sSummary & vbNewLine & Space(1) & "-ON MAP:"
            sSummary = sSummary & vbNewLine & Space(3) & "Intersection points:"
            sSummary = sSummary & vbNewLine & Space(4) & sIntName
            sSummary = sSummary & vbNewLine & Space(3) & "Buffer polygons:"
            sSummary = sSummary & vbNewLine & Space(4) & sBuffName
            sSummary = sSummary & vbNewLine & Space(3) & "Centroid points:"
            sSummary = sSummary & vbNewLine & Space(4) & IAF.sCOUT
            sSummary = sSummary & vbNewLine & Space(1) & "-NOT ON MAP:"
            sSummary = sSummary & vbNewLine & Space(3) & "Intersection points:"
            sSummary = sSummary & vbNewLine & Space(4) & IAF.sIOUT
            sSummary = sSummary & vbNewLine & Space(4) & sIntUCName
            sSummary = sSummary & vbNewLine & Space(4) & "(layer1_name_layer2_name)..._JOIN"
            sSummary = sSummary & vbNewLine & Space(3) & "Buffer polygons:"
            sSummary = sSummary & vbNewLine & Space(4) & IAF.sBDOUT
            If iAdjCount <> 0 Then
                sSummary = sSummary & vbNewLine & Space(4) & sBuffName & "_AD"
            End If

            ' The success ending is written last, after the dialog is released and before the
            ' report is saved under the centroid name.
            sSummary += SumEndProgram("COMPLETE: Intersection analysis complete.", sDate, sTime)
            ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
            SaveSummaryReport(IAF.sCOUT, sSummary)
        Catch ex As Exception
            ' Outside the buffer stage, an unexpected failure is shown and ends the report as an
            ' error; the summary built so far is also put on the clipboard.
            sSummary += SumEndProgram("ERROR: Intersection analysis error.", sDate, sTime)
            ProgressDialogDispose(pProDlg, pStepPro, pTrkCan, pProDlgFact)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Intersection Analysis Error")
            Clipboard.Clear()
            Clipboard.SetText(sSummary)
            SaveSummaryReport(IAF.sCOUT, sSummary)
        End Try
    End Sub

    ''' <summary>
    ''' Each HELP_ routine only builds a title and body and passes them to HELPCntUpdate, which
    ''' formats and displays them. The event handlers at the end of the class choose which topic to
    ''' show.
    ''' </summary>
    Private Sub HELP_Form()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Intersection Analysis"
        sText = "Generates intersection points from trajectory polylines. The tool identifies " &
                "clusters of intersections and calculates a centroid point for intersection clusters " &
                "that meet user-specified thresholds."
        sText = sText & vbNewLine & vbNewLine & "-Requirements:"
        sText = sText & vbNewLine & "The input trajectory polyline layer(s) must be a feature class within " &
                        "a File Geodatabase and must be projected in meters."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    Private Sub HELP_Layer()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Input Features"
        sText = "The trajectory polyline feature layer to be analyzed. Optionally, " &
                "multiple layers can be used. When adding multiple layers check the " &
                "'Merge multiple layers' checkbox. To add a layer click the 'plus' button once a " &
                "layer is selected. Use the 'minus' button to remove layers from the merge list."
        sText = sText & vbNewLine & vbNewLine & "-Requirements:"
        sText = sText & vbNewLine & "The input trajectory polyline layer(s) must be a feature class within " &
                        "a File Geodatabase and must be projected in meters."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    Private Sub HELP_Intersect()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Intersect"
        sText = "The intersection output layer name."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    Private Sub HELP_Near()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Nearest Neighbor Distance"
        sText = "Only intersections points that are within the specified distance from their " &
                "nearest neighbor will be included in the cluster analysis. Intersection points " &
                "outside this threshold are considered outliers and are excluded from subsequent analyses."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    Private Sub HELP_Buffer()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Buffer Distance"
        sText = "Each intersection point included within the nearest neighbor distance threshold " &
                "will be buffered by one of the following distance options: "
        sText = sText & vbNewLine & vbNewLine & "-Nearest neighbor field:"
        sText = sText & vbNewLine & "Points are buffered based on their distances from their nearest neighbor " &
                "(field used: [NEAR_DIST])."
        sText = sText & vbNewLine & vbNewLine & "-Neares neighbor field x factor:"
        sText = sText & vbNewLine & "Points are buffered based on their distances from their nearest " &
                "neighbor times a factor. e.g.: 1,000 m x 1.5 = 1,500 m (fields used: [NEAR_DIST] * " &
                "(factor) = [NDIST_FACT])."
        sText = sText & vbNewLine & vbNewLine & "-Custom:"
        sText = sText & vbNewLine & "All intersection points are buffered by the same distance."
        sText = sText & vbNewLine & vbNewLine & "After buffering, resulting circular polygons for " &
                "each intersection point will be merged with other overlapping polygons to enclose and " &
                "identify individual intersection clusters."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    Private Sub HELP_Centroid()
        Dim sTitle As String
        Dim sText As String

        sTitle = "Cluster Centroid"
        sText = "An intersection cluster centroid will be computed for those " &
                "clusters within the 'Points per cluster' threshold."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    ''' <summary>
    ''' Replaces the help panel text with a bold 12-point Arial title followed by the body. The
    ''' leading three spaces act as a marker for scrolling back to the top.
    ''' </summary>
    Private Sub HELPCntUpdate(ByVal Title As String, ByVal Text As String)
        rtxtHELP_CNT.Clear()

        'Title
        rtxtHELP_CNT.AppendText("   " & vbNewLine & Title)
        ' Find selects the title's first occurrence. That is the copy just appended, since the
        ' body has not been added yet, so only the title gets the bold font.
        rtxtHELP_CNT.Find(Title, RichTextBoxFinds.MatchCase)
        rtxtHELP_CNT.SelectionFont = New Font("Arial", 12, FontStyle.Bold)
        rtxtHELP_CNT.SelectionColor = Color.Black
        rtxtHELP_CNT.DeselectAll()

        'Text
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine)
        rtxtHELP_CNT.AppendText(Text)
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine & vbNewLine)

        ' Finding the three-space marker puts the caret at the start of the text, so ScrollToCaret
        ' shows the title even when the body is long.
        rtxtHELP_CNT.Find("   ", RichTextBoxFinds.MatchCase)

        rtxtHELP_CNT.ScrollToCaret()
        rtxtHELP_CNT.DeselectAll()
        rtxtHELP_CNT.Refresh()
    End Sub

    ''' <summary>
    ''' Click and Enter handlers map each control to its help topic. Enter also fires when keyboard
    ''' focus arrives, so tabbing through a group updates the panel as clicking does.
    ''' </summary>
    Private Sub Frm_IntersectionAnalysis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Call HELP_Form()
    End Sub

    Private Sub splcHELP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles splcHELP.Click
        Call HELP_Form()
    End Sub

    Private Sub lblLAYER_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLAYER.Click
        Call HELP_Layer()
    End Sub

    Private Sub cboLAYER_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.Click
        Call HELP_Layer()
    End Sub

    Private Sub chkLAYMERGE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAYMERGE.Click
        Call HELP_Layer()
    End Sub

    Private Sub lstbLAYMER_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstbLAYMER.Enter
        Call HELP_Layer()
    End Sub

    Private Sub lblLMOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLMOUT.Click
        Call HELP_Layer()
    End Sub

    Private Sub grpINTERSECT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpINTERSECT.Click
        Call HELP_Intersect()
    End Sub

    Private Sub grpINTERSECT_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpINTERSECT.Enter
        Call HELP_Intersect()
    End Sub

    Private Sub txtIOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIOUT.Click
        Call HELP_Intersect()
    End Sub

    Private Sub grpNEAR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpNEAR.Click
        Call HELP_Near()
    End Sub

    Private Sub grpNEAR_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpNEAR.Enter
        Call HELP_Near()
    End Sub

    Private Sub lblNDIST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNDIST.Click
        Call HELP_Near()
    End Sub

    Private Sub grpBUFF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpBUFFDIST.Click
        Call HELP_Buffer()
    End Sub

    Private Sub grpBUFF_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpBUFFDIST.Enter
        Call HELP_Buffer()
    End Sub

    Private Sub lblBOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBDOUT.Click
        Call HELP_Buffer()
    End Sub

    Private Sub grpCENTROID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpCENTROID.Click
        Call HELP_Centroid()
    End Sub

    Private Sub grpCENTROID_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpCENTROID.Enter
        Call HELP_Centroid()
    End Sub

    Private Sub lblCPNTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCPNTS.Click
        Call HELP_Centroid()
    End Sub

    Private Sub txtCOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCOUT.Click
        Call HELP_Centroid()
    End Sub
End Class
