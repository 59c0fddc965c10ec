Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB

''' <summary>
''' Dialog that collects ellipse filters, trajectory distance, an optional ejecta velocity and an
''' output name. The name is rebuilt automatically from these inputs. OK validates the inputs, then
''' hides the form, runs the processing and disposes the form.
''' </summary>
Public Class Frm_TrajectoryAnalysis

    Private Sub Frm_TrajectoryAnalysis_Load( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles MyBase.Load

        '************************************************************************************
        'PURPOSE:
        'To initialize the form to generate geodesic trajectories from crater ellipses with a
        '   user-specified distance.
        '************************************************************************************

        '******************************
        'Check if edit session in progress
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor
        pEditor = m_pApp.FindExtensionByName("ESRI Object Editor")

        ' DialogResult Cancel ends the dialog but does not stop this handler. The combo defaults
        ' and help text below are still applied.
        If pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
            MsgBox("You must be out of an edit session to continue.", MsgBoxStyle.Exclamation, "Edit Session in Progress")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

        '******************************
        'Initialize form components

        If cboEMAMOD.SelectedIndex = -1 Then cboEMAMOD.SelectedIndex = 4

        ' Index 3 is "<=". Together with index 4 (">=") for the major axis above, the default
        ' filter is MAJ_AXIS >= 20000 AND INV_FLAT <= 1.4.
        If cboEIFMOD.SelectedIndex = -1 Then cboEIFMOD.SelectedIndex = 3

        ' Index 1 is "180". Setting it raises SelectedIndexChanged, so General_EL_TA_Upd runs here
        ' once. No layer is chosen yet, so no output name is built.
        cboTDDEGVAL.SelectedIndex = 1

        '******************************
        'Initialize help

        Call HELP_Form()

    End Sub

    Private Sub cboLAYER_DropDown( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles cboLAYER.DropDown

        '************************************************************************************
        'PURPOSE:
        'To populate the drop down list of polygon layers to be processed.
        'REQUIRES: 'PublicModule' subs/functions
        '************************************************************************************

        Dim pDoc As ESRI.ArcGIS.Framework.IDocument    'ArcMap Document
        pDoc = m_pApp.Document

        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument    'ArcMap Map Document
        pMxDoc = pDoc

        '******************************
        'Load polygon layers into combo box

        Try

            ' Clearing the items also clears the current selection, which fires
            ' SelectedIndexChanged with -1 and blanks the output name. So each time the list is
            ' opened, the user must pick the layer again.
            cboLAYER.Items.Clear()
            Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
            Dim pLayer As ESRI.ArcGIS.Carto.ILayer
            Dim pGUID As UID = New UID

            pGUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            ' Passing True makes the layer search recurse into group layers.
            pEnumLayer = pMxDoc.FocusMap.Layers(pGUID, True)
            pLayer = pEnumLayer.Next

            Do Until pLayer Is Nothing
                Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
                ' Every layer returned is treated as a feature layer. Any exception in this loop
                ' ends the scan and shows the "No polygon feature layers" message. Items already
                ' added stay in the list. A layer with a broken data source has no feature class
                ' and is left out.
                pFLayer = pLayer

                If Not pFLayer.FeatureClass Is Nothing AndAlso pFLayer.FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                    cboLAYER.Items.Add(pLayer.Name)
                End If
                pLayer = pEnumLayer.Next
            Loop

        Catch ex As Exception
            MsgBox("No polygon feature layers available.", MsgBoxStyle.Exclamation, "No Layers")
        End Try

    End Sub

    Private Sub cboLAYER_DropDownClosed( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles cboLAYER.DropDownClosed

        '************************************************************************************
        'PURPOSE:
        'To reset and disable components if a feature layer is not selected.
        'REQUIRES: 'Frm_TrajectoryAnalysis_Load' sub
        '************************************************************************************

        If cboLAYER.SelectedIndex = -1 Then
            ' Reached when the list closes without a choice. Clearing m_sTAFLayer makes
            ' FormErrorHandler reject OK.
            txtTAOUT.Text = ""
            m_sTAFLayer = Nothing
        End If

    End Sub

    Private Sub cboLAYER_SelectedIndexChanged( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles cboLAYER.SelectedIndexChanged

        '************************************************************************************
        'PURPOSE:
        'To update form based on polygon layer selected.
        'REQUIRES: 'PublicModule' functions,'Frm_TrajectoryAnalysis_Load' sub
        '************************************************************************************

        '******************************
        'Check selected feature layer type and geodatabase type

        If cboLAYER.SelectedIndex <> -1 Then

            '******************************
            'Declarations

            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            pFLayer = GetFLayerByName(cboLAYER.Text)

            '******************************
            'Check selected feature layer type and geodatabase type

            If pFLayer.DataSourceType <> "File Geodatabase Feature Class" Then   'Data from File GDB?

                ' Resetting the index re-enters SelectedIndexChanged with -1. That run takes the
                ' Else branch and clears the output name.
                MsgBox("Make sure the layer selected is a 'Feature Class' within a 'File Geodatabase'", MsgBoxStyle.Exclamation, "Invalid Geodatabase Type")
                cboLAYER.SelectedIndex = -1
                Exit Sub

            End If

            '******************************
            'Check if required fields are present (r:(MAJ_AXIS),(INV_FLAT),(Rotation),(CenterX),(CenterY))

            pFC = pFLayer.FeatureClass

            Dim lCENT_X, lCENT_Y, lMAJ_AXIS, lINV_FLAT, lOPP_AZMTH As Integer

            lMAJ_AXIS = pFC.Fields.FindField("MAJ_AXIS")
            lINV_FLAT = pFC.Fields.FindField("INV_FLAT")
            lOPP_AZMTH = pFC.Fields.FindField("Rotation")
            lCENT_X = pFC.Fields.FindField("CenterX")
            lCENT_Y = pFC.Fields.FindField("CenterY")

            If lMAJ_AXIS = -1 Or lINV_FLAT = -1 Or lOPP_AZMTH = -1 Or lCENT_X = -1 Or lCENT_Y = -1 Then
                'One or more required fields not found

                MsgBox("The layer selected does not contain the necessary fields for the trajectories to be computed:" & vbNewLine & _
                "[MAJ_AXIS], [INV_FLAT], [Rotation], [CenterX], and [CenterY]." & vbNewLine & vbNewLine & _
                "Make sure the layer is a polygon Ellipse layer produced by the 'MIROVIO Cluster Analysis' tool.", MsgBoxStyle.Exclamation, "Missing Field(s)")
                ' On this path the layer stays shown in the list, but the output name and
                ' m_sTAFLayer are cleared, so OK is refused.
                txtTAOUT.Text = ""
                m_sTAFLayer = Nothing
                Exit Sub

            End If

            '******************************
            'Update form components

            'Set public variables
            m_sTAFLayer = cboLAYER.Text

            ' m_sTAFLayer is set first because UpdateFormValues looks the layer up by that stored
            ' name.
            Call UpdateFormValues()

        Else

            txtTAOUT.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Builds the default output name as "G_" + layer + "_EL" + major axis + IF part + distance
    ''' part + velocity part.
    ''' </summary>
    Private Sub UpdateFormValues()

        '************************************************************************************
        'PURPOSE:
        'To automatically update form components.
        'REQUIRE: 'GetFLayerByName' function
        'REQUIRED BY: Other subs and functions
        '************************************************************************************

        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer

        pFLayer = GetFLayerByName(m_sTAFLayer)

        ' The name is built only when the stored layer name still resolves and an item is
        ' selected. Otherwise txtTAOUT is left as it is. Example: layer "Ell" with defaults gives
        ' "G_Ell_EL20000IF1o4_GL180". With a 4000 m/s velocity ticked it becomes
        ' "G_Ell_EL20000IF1o4_GL180_V4000".
        If (pFLayer Is Nothing) = False And cboLAYER.SelectedIndex <> -1 Then
            'Ensure feature layer chosen

            txtTAOUT.Text = "G_" & m_sTAFLayer & "_EL" & txtEMAVAL.Text & IFVal() & GDistVal() & CEVals()

        End If

    End Sub

    Private Function IFVal() As String

        '************************************************************************************
        'PURPOSE:
        'Function replaces "." by "o" in the IF value i.e. "1.4" --> "1o4" for output names.
        'REQUIRE: 'UpdateFormValues' sub
        '************************************************************************************

        Dim sRepCh As String
        sRepCh = Replace(txtEIFVAL.Text, ".", "o")

        IFVal = "IF" & sRepCh

    End Function

    ''' <summary>
    ''' Returns "_GL90" to "_GL360" for degree mode, or "_GLC" plus the metre text, e.g.
    ''' "_GLC500000".
    ''' </summary>
    Private Function GDistVal() As String

        '************************************************************************************
        'PURPOSE:
        'Function parses inital name for geodesic trajectory outputs based on distance.
        'REQUIRE: 'UpdateFormValues' sub
        '************************************************************************************

        Dim sVal As String = ""

        If radTDDEG.Checked Then
            'If trajectory distance is by degree

            Select Case cboTDDEGVAL.SelectedIndex
                ' Cases 0 to 3 follow the order of cboTDDEGVAL.Items (90, 180, 270, 360). If no
                ' item is selected, the distance part of the name is empty.
                Case 0
                    sVal = "_GL90"

                Case 1
                    sVal = "_GL180"

                Case 2
                    sVal = "_GL270"

                Case 3
                    sVal = "_GL360"

            End Select
        Else
            'If trajectory distance is by meters

            sVal = "_GLC" & txtTDDISTVAL.Text

        End If

        GDistVal = sVal

    End Function

    Private Function CEVals() As String

        '************************************************************************************
        'PURPOSE:
        'Function parses inital name for geodesic trajectory outputs based on coriolis effect.
        'REQUIRE: 'UpdateFormValues' sub
        '************************************************************************************

        If chkCEEJV.Checked Then
            ' The velocity text is appended as typed, e.g. "_V4000".
            CEVals = "_V" & txtCEEJVVAL.Text
        Else
            CEVals = ""

        End If

    End Function

    ''' <summary>
    ''' Bound to Click, so enabling follows whichever radio button the user pressed.
    ''' </summary>
    Private Sub RadButtons_TRAJDIST_Upd( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles radTDDIST.Click, radTDDEG.Click

        '************************************************************************************
        'PURPOSE:
        'To update components once user selects a trajectory distance option.
        'REQUIRES: 'UpdateFormValues' sub
        '************************************************************************************

        If radTDDIST.Checked Then
            txtTDDISTVAL.Enabled = True
            cboTDDEGVAL.Enabled = False
        Else
            cboTDDEGVAL.Enabled = True
            txtTDDISTVAL.Enabled = False
        End If

        '******************************
        'Call update form values sub

        Call UpdateFormValues()
        Call HELP_TrajDist()

    End Sub

    ''' <summary>
    ''' Rebuilds the output name after any parameter edit, once the integer fields are normalised.
    ''' </summary>
    Private Sub General_EL_TA_Upd( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles txtEMAVAL.Leave, _
                        txtTDDISTVAL.Leave, _
                        txtCEEJVVAL.Leave, _
                        cboTDDEGVAL.SelectedIndexChanged, _
                        txtEIFVAL.Leave

        '************************************************************************************
        'PURPOSE:
        'To check for proper inputs and updates form when parameters have
        '   been updated.
        'REQUIRES: 'UpdateFormValues' sub
        '************************************************************************************

        '******************************
        'First, check proper inputs given by user

        Try
            ' Each Leave of any of these controls rechecks all three integer fields, even disabled
            ' ones. CInt rounds decimal text, e.g. "20000.6" is rewritten as "20001". Negative
            ' text such as "-5" is left as typed and is rejected later by FormErrorHandler. Empty,
            ' non-numeric or overflowing text (above 2147483647) throws and is reset to "1".
            ' Inverse flattening is not checked here.
            If CInt(txtEMAVAL.Text) > -1 Then
                txtEMAVAL.Text = CInt(txtEMAVAL.Text).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Major axis length' value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtEMAVAL.Text = "1"
        End Try

        Try
            If CInt(txtTDDISTVAL.Text) > -1 Then
                txtTDDISTVAL.Text = CInt(txtTDDISTVAL.Text).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Trajectory distance' value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtTDDISTVAL.Text = "1"
        End Try

        Try
            If CInt(txtCEEJVVAL.Text) > -1 Then
                txtCEEJVVAL.Text = CInt(txtCEEJVVAL.Text).ToString
            End If
        Catch ex As Exception
            MsgBox("Please enter a valid 'Average ejecta velocity' value.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            txtCEEJVVAL.Text = "1"
        End Try

        '******************************
        'Call update form values sub

        Call UpdateFormValues()

    End Sub

    Private Sub chkCEEJV_CheckedChanged( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles chkCEEJV.CheckedChanged

        '************************************************************************************
        'PURPOSE:
        'To update form depending if average ejecta velocity is ticked.
        'REQUIRES: 'UpdateFormValues' sub
        '************************************************************************************

        If chkCEEJV.CheckState = CheckState.Checked Then
            txtCEEJVVAL.Enabled = True
        Else
            txtCEEJVVAL.Enabled = False
        End If

        Call UpdateFormValues()
        Call HELP_Coriolis()

    End Sub

    Private Sub btnOK_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles btnOK.Click

        '************************************************************************************
        'PURPOSE:
        'To send final check verifiying that all user inputs are valid.
        'REQUIRES: 'FormErrorHandler' sub
        '************************************************************************************

        Call FormErrorHandler()

    End Sub

    ''' <summary>
    ''' Validates inputs and checks that neither the plain nor the "_UD" output name already exists
    ''' in the layer's File Geodatabase. Processing starts only if every check passes.
    ''' </summary>
    Private Sub FormErrorHandler()

        '************************************************************************************
        'PURPOSE:
        'Check function that determines if the output names already exist and make sure user
        '   inputs are valid.
        'REQUIRES: 'UpdateFormValues', 'GetFLayerByName', and 'ValidateString' functions
        '************************************************************************************

        '******************************
        'Declarations
        'Other variables
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pEnumDataset As ESRI.ArcGIS.Geodatabase.IEnumDataset
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pWksp As ESRI.ArcGIS.Geodatabase.IWorkspace
        Dim pEditWksp As ESRI.ArcGIS.Geodatabase.IWorkspace
        Dim pWkspFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim sTAOUT As String    'Trajectory analysis output name

        sTAOUT = txtTAOUT.Text & "_UD"  'Temp output name having "_UD"

        '******************************
        'Check for proper inputs given by user

        pFLayer = GetFLayerByName(m_sTAFLayer)

        ' The checks run in order, and only the first failure is reported. The rules are: major
        ' axis at least 1; inverse flattening numeric and above 0; distance at least 1 only when
        ' metres is chosen; velocity at least 1 only when ticked.
        If cboLAYER.SelectedIndex = -1 Or pFLayer Is Nothing = True Then
            MsgBox("Please select feature layer.", MsgBoxStyle.Exclamation, "Missing Parameter")
            Exit Sub
        ElseIf CInt(txtEMAVAL.Text) < 1 Then
            MsgBox("Please enter a valid 'Major axis length' number to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        ElseIf IsNumeric(txtEIFVAL.Text) = False Then
            MsgBox("Please enter a valid 'Inverse flattening' number to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        ElseIf CDbl(txtEIFVAL.Text) <= 0 Then
            MsgBox("Please enter a valid 'Inverse flattening' number to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        ElseIf radTDDIST.Checked = True AndAlso CInt(txtTDDISTVAL.Text) < 1 Then
            MsgBox("Please enter a valid 'Trajectory distance' value to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        ElseIf chkCEEJV.CheckState = CheckState.Checked AndAlso CInt(txtCEEJVVAL.Text) < 1 Then
            MsgBox("Please enter a valid 'Average ejecta velocity' value to continue.", MsgBoxStyle.Exclamation, "Invalid Parameter")
            Exit Sub
        ElseIf ValidateString(txtTAOUT.Text, "Trajectory analysis output name", pFLayer.Name) = False Then
            Exit Sub
        End If

        '******************************
        'Output names check

        'Set variables
        pGeoDataset = pFLayer.FeatureClass
        pDataset = pGeoDataset
        pWksp = pDataset.Workspace
        Dim sWkspPath As String
        sWkspPath = pWksp.PathName

        'Open Geodatabases
        pWkspFact = New FileGDBWorkspaceFactory
        ' The layer's workspace path is reopened as a File Geodatabase. This relies on the
        ' DataSourceType check made when the layer was chosen.
        pEditWksp = pWkspFact.OpenFromFile(sWkspPath, 0)
        pEnumDataset = pEditWksp.Datasets(ESRI.ArcGIS.Geodatabase.esriDatasetType.esriDTFeatureClass)

        pEnumDataset.Reset()
        pDataset = pEnumDataset.Next

        ' Names are compared case-insensitively. Both names are checked because processing writes
        ' the temporary class under the "_UD" name and the dissolved result under the plain name.
        ' A clash with either stops here, before anything is created.
        Do Until pDataset Is Nothing
            Dim sWkspTableName As String
            sWkspTableName = pDataset.Name

            If UCase(sWkspTableName) = UCase(sTAOUT) Then
                'Check against output names with "_UD"

                MsgBox("Trajectory analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub

            ElseIf UCase(sWkspTableName) = UCase(txtTAOUT.Text) Then
                'Check against output names, w/out "_UD"

                MsgBox("Trajectory analysis output name already exists.", MsgBoxStyle.Exclamation, "Invalid Parameter")
                Exit Sub

            End If

            pDataset = pEnumDataset.Next

        Loop

        '******************************
        'Open progress form

        Call LoadProgressForm()

    End Sub

    Private Sub btnSHHELP_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles btnSHHELP.Click

        '************************************************************************************
        'PURPOSE:
        'To open/close the HELP pane.
        '************************************************************************************

        If btnSHHELP.Text = "<< Hide Help" Then
            'If hiding help

            splcHELP.Panel2Collapsed = True
            ' The maximum width is pinned to the minimum width (365) so the form cannot be widened
            ' while the help panel is collapsed. The next line then shrinks the form to that
            ' width.
            Me.MaximumSize = New System.Drawing.Size(Me.MinimumSize.Width, Me.MaximumSize.Height)
            Me.Size = New System.Drawing.Size(Me.MinimumSize.Width, Me.Size.Height)
            btnSHHELP.Text = "Show Help >>"

        Else
            'If showing help

            Me.MaximumSize = New System.Drawing.Size(900, 490)
            ' MaximumSize is raised before Size is set, because Size is clamped to MaximumSize. In
            ' the other order the form would stay at the narrow width left by hiding help.
            Me.Size = New System.Drawing.Size(543, Me.Size.Height)

            splcHELP.Panel2Collapsed = False
            btnSHHELP.Text = "<< Hide Help"

        End If

    End Sub

#Region "HELP CONTENT HANDLER"

    Private Sub Frm_TrajectoryAnalysis_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles Me.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Form' sub.
        '************************************************************************************

        Call HELP_Form()

    End Sub

    Private Sub splcHELP_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles splcHELP.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Form' sub.
        '************************************************************************************

        Call HELP_Form()

    End Sub

    Private Sub lblLAYER_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles lblLAYER.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Layer' sub.
        '************************************************************************************

        Call HELP_Layer()

    End Sub

    Private Sub cboLAYER_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles cboLAYER.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Layer' sub.
        '************************************************************************************

        Call HELP_Layer()

    End Sub

    Private Sub grpELLIPSE_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpELLIPSE.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Ellipse' sub.
        '************************************************************************************

        Call HELP_Ellipse()

    End Sub

    ''' <summary>
    ''' Enter fires on keyboard focus, so tabbing into the group also switches the help text.
    ''' </summary>
    Private Sub grpELLIPSE_Enter( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpELLIPSE.Enter

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Ellipse' sub.
        '************************************************************************************

        Call HELP_Ellipse()

    End Sub

    Private Sub lblEMA_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles lblEMA.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Ellipse' sub.
        '************************************************************************************

        Call HELP_Ellipse()

    End Sub

    Private Sub lblEIF_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles lblEIF.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Ellipse' sub.
        '************************************************************************************

        Call HELP_Ellipse()

    End Sub
    Private Sub grpTRAJDIST_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpTRAJDIST.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_TrajDist' sub.
        '************************************************************************************

        Call HELP_TrajDist()

    End Sub

    Private Sub grpTRAJDIST_Enter( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpTRAJDIST.Enter

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_TrajDist' sub.
        '************************************************************************************

        Call HELP_TrajDist()

    End Sub

    Private Sub grpCOREFF_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpCOREFF.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Coriolis' sub.
        '************************************************************************************

        Call HELP_Coriolis()

    End Sub

    Private Sub grpCOREFF_Enter( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpCOREFF.Enter

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Coriolis' sub.
        '************************************************************************************

        Call HELP_Coriolis()

    End Sub

    Private Sub grpTRJAOUT_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpTRJAOUT.Click

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Form' sub.
        '************************************************************************************

        Call HELP_Form()

    End Sub

    Private Sub grpTRJAOUT_Enter( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs _
                ) _
                Handles grpTRJAOUT.Enter

        '************************************************************************************
        'PURPOSE:
        'Updates help text.
        'REQUIRE: 'HELP_Form' sub.
        '************************************************************************************

        Call HELP_Form()

    End Sub

    Private Sub HELP_Form()

        '************************************************************************************
        'PURPOSE:
        'Function updates text in the help content window regarding the trajectory analysis
        '   tool.
        'REQUIRES: 'HELPCntUpdate' sub
        '************************************************************************************

        Dim sTitle As String    'Title for help content
        Dim sText As String    'Text for help content

        sTitle = "Trajectory Analysis"
        sText = "Generates ejecta trajectories as polylines by extending the major axes of elliptical " & _
                "polygons representing crater clusters. Polyline trajectories are computed from the center of " & _
                "each ellipse and extended a user-specified distance across the planet's surface." & vbNewLine & vbNewLine & _
                "-Requirements:" & vbNewLine & _
                "The input ellipse polygon layer must be a feature class within a File Geodatabase and " & _
                "must be projected in meters. The following fields must be present:" & vbNewLine & _
                "[MAJ_AXIS], [INV_FLAT], [Rotation], [CenterX], and [CenterY]."

        Call HELPCntUpdate(sTitle, sText)

    End Sub

    Private Sub HELP_Layer()

        '************************************************************************************
        'PURPOSE:
        'Function fills text in the help content window regarding the input layer to be
        '   analyzed.
        'REQUIRES: 'HELPCntUpdate' sub
        '************************************************************************************

        Dim sTitle As String    'Title for help content
        Dim sText As String    'Text for help content

        sTitle = "Input Features"
        sText = "The ellipse polygon feature layer to be analyzed" & vbNewLine & vbNewLine & _
                "-Requirements:" & vbNewLine & _
                "The input ellipse polygon layer must be a feature class within a File Geodatabase and " & _
                "must be projected in meters. The following fields must be present:" & vbNewLine & _
                "[MAJ_AXIS], [INV_FLAT], [Rotation], [CenterX], and [CenterY]."

        Call HELPCntUpdate(sTitle, sText)

    End Sub

    Private Sub HELP_Ellipse()

        '************************************************************************************
        'PURPOSE:
        'Function fills text in the help content window regarding the input ellipse parameters.
        'REQUIRES: 'HELPCntUpdate' sub
        '************************************************************************************

        Dim sTitle As String    'Title for help content
        Dim sText As String    'Text for help content

        sTitle = "Cluster Ellipse Requirements"
        sText = "Include only ellipse polygons with the following parameters:" & vbNewLine & vbNewLine & _
                "-Major axis length:" & vbNewLine & _
                "Only ellipse polygons having the specified major axis length will be used to generate " & _
                "the trajectories." & vbNewLine & vbNewLine & _
                "-Inverse flattening:" & vbNewLine & _
                "... or ellipticity = " & vbNewLine & "maj axis/(maj axis - min axis)." & vbNewLine & _
                "Only ellipse polygons having the specified inverse flattening value will be used to " & _
                "generate the trajectories."

        Call HELPCntUpdate(sTitle, sText)

    End Sub

    Private Sub HELP_TrajDist()

        '************************************************************************************
        'PURPOSE:
        'Function fills text in the help content window regarding the extended trajectory
        '   distance.
        'REQUIRES: 'HELPCntUpdate' sub
        '************************************************************************************

        Dim sTitle As String    'Title for help content
        Dim sText As String    'Text for help content

        sTitle = "Trajectory Distance"
        sText = "Distance around the planet of trajectory polylines" & vbNewLine & vbNewLine & _
                "This distance is the total length of the extended polyline in both directions, from " & _
                "the center of the ellipse polygon, and along its major-axis."

        Call HELPCntUpdate(sTitle, sText)

    End Sub

    Private Sub HELP_Coriolis()

        '************************************************************************************
        'PURPOSE:
        'Function fills text in the help content window regarding the computation of trajectories
        '   as a function of the average ejecta velocity to approximate the Coriolis effect.
        'REQUIRES: 'HELPCntUpdate' sub
        '************************************************************************************

        Dim sTitle As String    'Title for help content
        Dim sText As String    'Text for help content

        sTitle = "Coriolis Effect"
        sText = "Applies a 'shift' to the longitudinal component of each trajectory vertex based " & _
            "on the planet's angular velocity due its rotation and the distance of the trajectory " & _
            "away from the ellipse. The average ejecta velocity is used to compute the approximate " & _
            "distance the planet has moved underneath the 'flying' ejecta as a function of time."

        Call HELPCntUpdate(sTitle, sText)
    End Sub

    ''' <summary>
    ''' The title is formatted first, then the body is appended in the box's default font.
    ''' </summary>
    Private Sub HELPCntUpdate( _
                ByVal Title As String, _
                ByVal Text As String _
                )

        '************************************************************************************
        'PURPOSE:
        'Subroutine populates content in the help panel.
        '************************************************************************************

        rtxtHELP_CNT.Clear()
        ' The leading three-space line is the anchor that the Find("   ") call below relies on.
        ' Keep it ahead of the title.
        rtxtHELP_CNT.AppendText("   " & vbNewLine & Title)
        ' Find selects the first occurrence of the title, which is the heading just appended,
        ' since the box was cleared. Only that selection gets the bold 12-point font.
        rtxtHELP_CNT.Find(Title, RichTextBoxFinds.MatchCase)
        rtxtHELP_CNT.SelectionFont = New System.Drawing.Font("Arial", 12, FontStyle.Bold)
        rtxtHELP_CNT.SelectionColor = Color.Black
        rtxtHELP_CNT.DeselectAll()
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine)
        rtxtHELP_CNT.AppendText(Text)
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine & vbNewLine)
        ' The three spaces added at the start of the help text are always the first match. This
        ' moves the caret back to the top so ScrollToCaret shows the title rather than the end of
        ' the text.
        rtxtHELP_CNT.Find("   ", RichTextBoxFinds.MatchCase)
        rtxtHELP_CNT.ScrollToCaret()
        rtxtHELP_CNT.DeselectAll()
        rtxtHELP_CNT.Refresh()

    End Sub

#End Region

    Private Sub LoadProgressForm()

        '************************************************************************************
        'PURPOSE:
        'Disposes form and calls the main processing subroutine.
        'REQUIRES: 'MIROVIO_Trajectory_Analysis_Program' sub.
        '************************************************************************************

        '******************************
        'Close form

        txtTAOUT.Text = txtTAOUT.Text & "_UD"

        ' The form is hidden rather than closed so its controls can still be read into TAPARAM
        ' below. It is closed and disposed only after processing returns.
        Me.Hide()

        '******************************
        'Call processing subroutine

        Dim pUDTA As TAPARAM    'Trajectory analysis parameter variable
        ' TAPARAM is a value type, since its fields are written right after it is set to Nothing.
        ' This assignment resets every field to its default before the controls are copied in.
        pUDTA = Nothing

        pUDTA.sFLAYER = m_sTAFLayer
        pUDTA.sEMAMOD = cboEMAMOD.Text
        pUDTA.sEMAVAL = txtEMAVAL.Text
        pUDTA.sEIFMOD = cboEIFMOD.Text
        pUDTA.sEIFVAL = txtEIFVAL.Text
        pUDTA.bTDDEG = radTDDEG.Checked
        pUDTA.sTDDEGVAL = cboTDDEGVAL.Text
        pUDTA.bTDDIST = radTDDIST.Checked
        pUDTA.sTDDISTVAL = txtTDDISTVAL.Text
        pUDTA.bCEEJV = chkCEEJV.Checked
        pUDTA.sCEEJVVAL = txtCEEJVVAL.Text
        pUDTA.sTAOUT = txtTAOUT.Text

        ' Runs synchronously while the form is hidden. It returns after completion, cancellation
        ' or an error.
        Call MIROVIO_Trajectory_Analysis_Program(pUDTA)

        '******************************
        'Dispose of form

        m_fTAForm = Nothing
        ' Close is followed by Dispose because the form was hidden, not shown again, after
        ' processing.
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Pipeline: select ellipses, create the temporary "_UD" polyline class, add join fields,
    ''' generate geodesics, dissolve into the final class, add parameter fields, remove the
    ''' temporary layer. Every exit path saves the summary.
    ''' </summary>
    Private Sub MIROVIO_Trajectory_Analysis_Program( _
                ByVal TAF As TAPARAM _
                )

        '************************************************************************************
        'PURPOSE:
        'Main processing subroutine generating the trajectories from the selected ellipses.
        'REQUIRES: 'ProgressDialogDispose', 'GetFeatCountSumm', 'GetSelectionCount',
        '   'SelectByAttributes', 'CreateFCGP', 'AddField', 'RunGeodesics', 'DissolveGP',
        '   'Calculator', 'SumProgramHeader', 'SumEndProgram', 'SaveSummaryReport'
        '   and 'RemoveFLayer' functions/subs.
        '************************************************************************************

        '******************************
        'Initialize summary variable

        Dim sSUMMARY As String = ""
        Dim pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel
        Dim pProgressDialogFact As ESRI.ArcGIS.Framework.IProgressDialogFactory
        Dim pProgressDialog As ESRI.ArcGIS.Framework.IProgressDialog2
        Dim pStepProgressor As ESRI.ArcGIS.esriSystem.IStepProgressor
        Dim sTAOUT_FINAL As String    'Final trajectories output w/out "_UD"
        Dim sDateNum As String    'Date of processing
        Dim sTimeStr As String    'Time of processing

        Try

            '******************************
            'Initialize progress dialog

            'Other variables
            ' The same tracker is passed to the progress dialog, so its Cancel button is what the
            ' Continue checks see.
            pTrackCancel = New ESRI.ArcGIS.Display.CancelTracker

            'Progress dialog factory
            pProgressDialogFact = New ESRI.ArcGIS.Framework.ProgressDialogFactory
            pProgressDialog = pProgressDialogFact.Create(pTrackCancel, m_pApp.hWnd)
            pProgressDialog.CancelEnabled = True
            pProgressDialog.Title = "Trajectory Analysis"
            pProgressDialog.Animation = ESRI.ArcGIS.Framework.esriProgressAnimationTypes.esriProgressSpiral

            'Set step progressor
            pStepProgressor = pProgressDialog
            pStepProgressor.MinRange = 0
            pStepProgressor.MaxRange = 10
            pStepProgressor.StepValue = 1
            pStepProgressor.Message = "Progress:"

            '******************************
            'Summary output inital values

            ' InStrRev is 1-based and String.Remove is 0-based, hence the -1. The last "_UD", the
            ' suffix, is the one taken out, e.g. "G_Ell_EL20000IF1o4_GL180_UD" becomes
            ' "G_Ell_EL20000IF1o4_GL180". This name must match the one FormErrorHandler checked
            ' without the suffix.
            sTAOUT_FINAL = TAF.sTAOUT.Remove(InStrRev(TAF.sTAOUT, "_UD") - 1, 3)    'Accurate output name w/out "_UD"
            sDateNum = Now.Month.ToString & "/" & Now.Day.ToString & "/" & Now.Year.ToString
            ' The date and time fields are not zero-padded, and seconds carry the millisecond
            ' fraction, e.g. "9:5:7.25".
            sTimeStr = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & (Now.Second + (Now.Millisecond / 1000)).ToString

            'Put initial program header in summary variable
            sSUMMARY = sSUMMARY & SumProgramHeader("MIROVIO_Trajectory_Analysis_Program", sDateNum, sTimeStr)

            '******************************
            'Begin processing trajectories

            sSUMMARY = sSUMMARY & vbNewLine & vbNewLine & " TRAJECTORY ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")

            'Select ellipse polygons based on inputs
            pProgressDialog.Description = "Selecting by ellipse parameters..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Selecting by ellipse parameters...]"

            ' The where clause is built by plain concatenation with unquoted values, e.g.
            ' "MAJ_AXIS>=20000 AND INV_FLAT<=1.4". Both values must therefore be numeric text.
            ' FormErrorHandler checks this before processing starts.
            SelectByAttributes( _
                    TAF.sFLAYER, _
                    "MAJ_AXIS, INV_FLAT", _
                    "MAJ_AXIS" & TAF.sEMAMOD & TAF.sEMAVAL & " AND " & "INV_FLAT" & TAF.sEIFMOD & TAF.sEIFVAL, _
                    True _
                    )

            'Put select by attributes feature count summary into summary variable
            sSUMMARY = sSUMMARY & GetFeatCountSumm("Ellipses with major-axis " & TAF.sEMAMOD & " " & _
                        TAF.sEMAVAL & " and inverse flattening " & TAF.sEIFMOD & " " & TAF.sEIFVAL, _
                        TAF.sFLAYER)

            ' When nothing matches, no feature class is created. The summary is still saved under
            ' the final output name.
            If GetSelectionCount(TAF.sFLAYER) <= 0 Then
                'If no ellipse meet the parameters

                MsgBox("There are no ellipses with major-axis " & TAF.sEMAMOD & " " & TAF.sEMAVAL & _
                        " and inverse flattening " & TAF.sEIFMOD & " " & TAF.sEIFVAL, _
                        MsgBoxStyle.Information, "Trajectory Analysis Interrupted" _
                        )
                sSUMMARY = sSUMMARY & SumEndProgram("INTERRUPTED: No ellipses to compute trajectories.", sDateNum, sTimeStr)
                Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
                Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)
                Exit Sub

            End If

            'Create new trajectories feature class
            pProgressDialog.Description = "Creating new trajectories feature class..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Creating new trajectories feature class...]"

            ' The temporary polyline class uses the "_UD" name. It is later removed from the map
            ' but stays in the geodatabase, as the I/O summary lists it under "NOT ON MAP".
            CreateFCGP( _
                    TAF.sFLAYER, _
                    TAF.sTAOUT, _
                    "POLYLINE" _
                    )

            'Add ellipse parameters fields
            pProgressDialog.Description = "Adding ellipse parameters fields..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Adding ellipse parameters fields...]"

            Call AddField(TAF.sTAOUT, "E_JOID", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, 0, 0, 0)
            Call AddField(TAF.sTAOUT, "E_LON", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, 0, 0, 0)
            Call AddField(TAF.sTAOUT, "E_LAT", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, 0, 0, 0)

            ' Cancellation is checked only between stages. A stage already running finishes before
            ' the request is seen.
            If pTrackCancel.Continue = False Then
                sSUMMARY = sSUMMARY & SumEndProgram("CANCELED: Trajectory analysis canceled.", sDateNum, sTimeStr)
                Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
                Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)
                Exit Sub
            End If

            'Compute ellipse trajectories
            pProgressDialog.Description = "Generating trajectories..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Generating trajectories...]"

            Call RunGeodesics( _
                    TAF.sFLAYER, _
                    TAF.sTAOUT, _
                    TAF.bCEEJV, _
                    TAF.sCEEJVVAL, _
                    TAF.bTDDEG, _
                    TAF.sTDDEGVAL, _
                    TAF.bTDDIST, _
                    TAF.sTDDISTVAL _
                    )

            ' The return values are discarded here. Cancellation is acted on only by the separate
            ' check that follows.
            For i As Integer = 1 To 4
                pTrackCancel.Continue()
            Next

            If pTrackCancel.Continue = False Then
                sSUMMARY = sSUMMARY & SumEndProgram("CANCELED: Trajectory analysis canceled.", sDateNum, sTimeStr)
                Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
                Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)
                Exit Sub
            End If

            'Dissolve trajectories
            pProgressDialog.Description = "Dissolving trajectories..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Dissolving trajectories...]"

            ' The dissolve fields are the three added before RunGeodesics. Dissolve gives one
            ' output feature per distinct E_JOID/E_LON/E_LAT combination. These fields must exist
            ' on the temporary class before it is filled.
            Call DissolveGP( _
                    TAF.sTAOUT, _
                    sTAOUT_FINAL, _
                    True, _
                    "E_JOID;E_LON;E_LAT", _
                    True _
                    )

            'Put dissolve feature count summary into summary variable
            sSUMMARY = sSUMMARY & GetFeatCountSumm( _
                    "Total number of generated trajectories", _
                    sTAOUT_FINAL _
                    )

            For i As Integer = 1 To 3
                pTrackCancel.Continue()
            Next

            If pTrackCancel.Continue = False Then
                sSUMMARY = sSUMMARY & SumEndProgram("CANCELED: Trajectory analysis canceled.", sDateNum, sTimeStr)
                Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
                Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)
                Exit Sub
            End If

            'Add field for trajectory ellipse parameters
            pProgressDialog.Description = "Updating trajectories table..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Updating trajectories table...]"

            'Add trajectory distance field
            Dim sGDISTVAL As String    'Trajectory distance value
            sGDISTVAL = ""

            ' The case strings must match the cboTDDEGVAL items exactly, or G_DIST is written
            ' empty. For example, "180" becomes "180deg", and metres "500000" becomes "500000m".
            If TAF.bTDDEG = True Then
                Select Case TAF.sTDDEGVAL
                    Case "90"
                        sGDISTVAL = "90deg"
                    Case "180"
                        sGDISTVAL = "180deg"
                    Case "270"
                        sGDISTVAL = "270deg"
                    Case "360"
                        sGDISTVAL = "360deg"
                End Select
            ElseIf TAF.bTDDIST = True Then
                sGDISTVAL = TAF.sTDDISTVAL & "m"
            End If

            Call AddField(sTAOUT_FINAL, "E_MAJAXIS", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, 0, 0, 0)
            ' The stored text includes the operator, e.g. ">=20000", so these fields are strings
            ' rather than numbers.
            Call Calculator(sTAOUT_FINAL, "E_MAJAXIS", TAF.sEMAMOD & TAF.sEMAVAL, False, "")
            Call AddField(sTAOUT_FINAL, "E_INVFLAT", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, 0, 0, 0)
            Call Calculator(sTAOUT_FINAL, "E_INVFLAT", TAF.sEIFMOD & TAF.sEIFVAL, False, "")
            Call AddField(sTAOUT_FINAL, "G_DIST", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, 0, 0, 0)
            Call Calculator(sTAOUT_FINAL, "G_DIST", sGDISTVAL, False, "")

            'Add coriolis effect velocity if specified by user
            If TAF.bCEEJV = True Then
                Call AddField(sTAOUT_FINAL, "G_CEEJECTVEL", ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, 0, 0, 0)
                Call Calculator(sTAOUT_FINAL, "G_CEEJECTVEL", TAF.sCEEJVVAL & "m/s", False, "")
            End If

            If pTrackCancel.Continue = False Then
                sSUMMARY = sSUMMARY & SumEndProgram("CANCELED: Trajectory analysis canceled.", sDateNum, sTimeStr)
                Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
                Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)
                Exit Sub
            End If

            'Remove temporary layer and update map
            pProgressDialog.Description = "Removing extra layers..."
            sSUMMARY = sSUMMARY & vbNewLine & " [Removing extra layers...]"

            ' Only the temporary "_UD" layer is taken off the map. The dissolved layer remains.
            Call RemoveFLayer(TAF.sTAOUT)

            '******************************
            'Finish main processing subroutine

            sSUMMARY = sSUMMARY & vbNewLine
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & "I/O SUMMARY"
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & StrDup(81, "*")
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & "INPUT FEATURE LAYER (1)"
            sSUMMARY = sSUMMARY & vbNewLine & Space(3) & "Ellipse polygons:"
            sSUMMARY = sSUMMARY & vbNewLine & Space(4) & TAF.sFLAYER
            sSUMMARY = sSUMMARY & vbNewLine
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (2)"
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & "-ON MAP:"
            sSUMMARY = sSUMMARY & vbNewLine & Space(3) & "Trajectory polylines:"
            sSUMMARY = sSUMMARY & vbNewLine & Space(4) & sTAOUT_FINAL
            sSUMMARY = sSUMMARY & vbNewLine & Space(1) & "-NOT ON MAP:"
            sSUMMARY = sSUMMARY & vbNewLine & Space(3) & "Trajectory polylines:"
            sSUMMARY = sSUMMARY & vbNewLine & Space(4) & TAF.sTAOUT

            'Update summary file, progess and notify user of completion
            sSUMMARY = sSUMMARY & SumEndProgram("COMPLETE: Trajectory analysis complete.", sDateNum, sTimeStr)
            Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
            Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)

        Catch ex As Exception
            'Error tracker code

            sSUMMARY = sSUMMARY & SumEndProgram("ERROR: Trajectory analysis error.", sDateNum, sTimeStr)
            Call ProgressDialogDispose(pProgressDialog, pStepProgressor, pTrackCancel, pProgressDialogFact)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Trajectory Analysis Error")
            Clipboard.Clear()
            ' On any exception the error is shown and ends the summary, which is put on the
            ' clipboard and offered for saving.
            Clipboard.SetText(sSUMMARY)
            Call SaveSummaryReport(sTAOUT_FINAL, sSUMMARY)

        End Try

    End Sub

End Class
