' Collects the settings for a crater point cluster analysis, checks them, and then runs the
' analysis with a progress dialog and a text summary report. The chosen layer's name is kept in
' m_sCAFLayer. The two output feature class names are rebuilt from the other controls whenever
' those controls change. OK calls FormErrorHandler, which either stops with a message or calls
' LoadProgressForm; that hides the form, gathers the settings into a CAPARAM, runs
' MIROVIO_Cluster_Analysis_Program to the end, and then closes and disposes the form. The analysis
' takes one of two paths: near distances, buffers, dissolves, a spatial join and then ellipses, or
' ellipses grouped directly by an integer cluster ID field. Clicking labels and group boxes
' rewrites the help pane.
Imports ESRI
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.Geoprocessor

Public Class Frm_ClusterAnalysis

    ''' <summary>
    ''' Runs before the form first appears. It refuses to work during an edit session, picks default
    ''' comparison operators, arranges the panels for whichever method button is checked, and fills
    ''' the help pane with the general description.
    ''' </summary>
    Private Sub Frm_ClusterAnalysis_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check for edit session
        Dim pEditor As IEditor = m_pApp.FindExtensionByName("ESRI Object Editor")
        ' The rest of Load still runs after this. DialogResult Cancel, the Close button's own, ends
        ' the dialog as if the user had pressed Close (a click cannot, as the form is not shown yet).
        If pEditor.EditState = esriEditState.esriStateEditing Then
            MsgBox("You must be out of an edit session to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Edit Session in Progress")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

        'Intial parameters
        If cboNMOD.SelectedIndex = -1 Then cboNMOD.SelectedIndex = 3
        ' Defaults are set only while nothing is selected, so a choice already made in these combo
        ' boxes is kept. The numbers 3 and 4 are positions in the item lists defined on the
        ' designer.
        If cboDDMOD.SelectedIndex = -1 Then cboDDMOD.SelectedIndex = 4
        ' Collapsing Panel1 of a split container hides the section it holds. The nearest neighbor
        ' method hides the cluster ID section and shows the directional distribution and point
        ' density sections; the cluster ID method does the reverse. RadButtons_METHOD_Upd repeats
        ' this layout on every method click.
        If radMETHNN.Checked = True Then
            splcCLUSTID.Panel1Collapsed = True
            splcDIRDIS.Panel1Collapsed = False
            splcPNTDENS.Panel1Collapsed = False
        Else
            splcCLUSTID.Panel1Collapsed = False
            splcDIRDIS.Panel1Collapsed = True
            splcPNTDENS.Panel1Collapsed = True
        End If

        'Initial Help content
        HELP_Form()

    End Sub

    ''' <summary>
    ''' The list is rebuilt from the focus map each time it opens, so layers added or removed since
    ''' the last opening are reflected. Only layers whose feature class has point geometry are
    ''' offered.
    ''' </summary>
    Private Sub cboLAYER_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.DropDown

        'Variables
        Dim pDoc As IDocument = m_pApp.Document
        Dim pMxDoc As IMxDocument = pDoc

        'List point feature layers
        Try
            cboLAYER.Items.Clear()
            Dim pUID As New UID
            ' Layers returns only layers of the interface kind that this UID identifies. The True
            ' argument asks for layers nested inside group layers as well. Each item returned is
            ' then read through IFeatureLayer.
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            Dim pEnumLayer As IEnumLayer = pMxDoc.FocusMap.Layers(pUID, True)
            Dim pLayer As ILayer
            pLayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                ' An exception anywhere in the walk ends the listing and shows the no-layers
                ' message. Names already added stay in the list. A layer with a broken data source
                ' has no feature class and is left out.
                Dim pFLayer As IFeatureLayer = pLayer
                ' The AndAlso guard matters: ShapeType is read only once FeatureClass is known to
                ' exist.
                If Not pFLayer.FeatureClass Is Nothing AndAlso pFLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                    cboLAYER.Items.Add(pLayer.Name)
                End If
                pLayer = pEnumLayer.Next
            Loop
        Catch ex As Exception
            MsgBox("No point feature layers available.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Layers")
        End Try

    End Sub

    ''' <summary>
    ''' Closing the list with no entry picked blanks both output names and clears m_sCAFLayer. After
    ''' that, the later lookups through GetFLayerByName no longer name any layer.
    ''' </summary>
    Private Sub cboLAYER_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.DropDownClosed

        If cboLAYER.SelectedIndex = -1 Then
            txtBDOUT.Text = ""
            txtDDOUT.Text = ""
            m_sCAFLayer = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Validates a newly chosen layer and refreshes the output names. Cluster ID field choices
    ''' belong to the previous layer, so they are discarded first. Setting SelectedIndex to -1 on a
    ''' rejected layer raises this handler again, which then takes the Else branch and blanks the
    ''' names. On that path m_sCAFLayer keeps its earlier value, which is why the other handlers
    ''' test cboLAYER.SelectedIndex as well as the layer lookup.
    ''' </summary>
    Private Sub cboLAYER_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLAYER.SelectedIndexChanged

        'Variables
        Dim pFLayer As IFeatureLayer

        'Reset cboCIDFIELD
        cboCIDFIELD.Items.Clear()

        'Enter content
        If cboLAYER.SelectedIndex <> -1 Then

            'Get selected layer
            ' Only file geodatabase feature classes are accepted, compared exactly against the
            ' data source type text. The later name checks open the workspace with
            ' FileGDBWorkspaceFactory.
            pFLayer = GetFLayerByName(cboLAYER.Text)

            'Check layer type
            If pFLayer.DataSourceType <> "File Geodatabase Feature Class" Then
                MsgBox("Make sure the layer selected is a 'Feature Class' within a 'File Geodatabase'", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Geodatabase Type")
                cboLAYER.SelectedIndex = -1
                Exit Sub
            End If

            'Update form
            m_sCAFLayer = cboLAYER.Text
            ' For nearest neighbor, both names come from UpdateFormValues. For cluster ID only the
            ' ellipse name is used, built straight from the layer name: layer Craters with 2
            ' standard deviations gives E_Craters_S2.
            If radMETHNN.Checked = True Then
                UpdateFormValues()
            Else
                txtDDOUT.Text = "E_" & m_sCAFLayer & "_" & StdDevOpt()
            End If

        Else
            txtBDOUT.Text = ""
            txtDDOUT.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Shared Click handler for both method buttons. It swaps the visible sections, refreshes the
    ''' output names for the new method and shows the method help. In the cluster ID case only
    ''' txtDDOUT is rewritten, as E_&lt;layer&gt;_&lt;S1, S2 or S3&gt;; txtBDOUT keeps whatever it
    ''' held before.
    ''' </summary>
    Private Sub RadButtons_METHOD_Upd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radMETHNN.Click, radMETHCID.Click

        If radMETHNN.Checked = True Then
            splcCLUSTID.Panel1Collapsed = True
            splcDIRDIS.Panel1Collapsed = False
            splcPNTDENS.Panel1Collapsed = False
            UpdateFormValues()
        Else
            splcCLUSTID.Panel1Collapsed = False
            splcDIRDIS.Panel1Collapsed = True
            splcPNTDENS.Panel1Collapsed = True
            Dim pFLayer As IFeatureLayer = GetFLayerByName(m_sCAFLayer)
            If Not pFLayer Is Nothing And cboLAYER.SelectedIndex <> -1 Then txtDDOUT.Text = "E_" & pFLayer.Name & "_" & StdDevOpt()
        End If

        HELP_Method()

    End Sub

    ''' <summary>
    ''' Offers only fields of type esriFieldTypeInteger, so short integer, double and text fields
    ''' cannot be picked as the cluster ID. The list is rebuilt from the current layer's feature
    ''' class on every opening. Any exception while reading the fields shows the no-fields message.
    ''' A layer that simply has no integer fields shows an empty list without a message.
    ''' </summary>
    Private Sub cboCIDFIELD_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCIDFIELD.DropDown

        'If layer has been selected
        Dim pFLayer As IFeatureLayer = GetFLayerByName(m_sCAFLayer)
        If Not pFLayer Is Nothing And cboLAYER.SelectedIndex <> -1 Then

            'Add integer fields to combo box
            Try
                Dim pFClass As IFeatureClass
                Dim pFields As IFields
                Dim nfields As Integer
                pFClass = pFLayer.FeatureClass
                pFields = pFClass.Fields
                nfields = 0
                cboCIDFIELD.Items.Clear()

                For nfields = 0 To (pFields.FieldCount - 1)
                    If pFields.Field(nfields).Type = esriFieldType.esriFieldTypeInteger Then
                        cboCIDFIELD.Items.Add(pFields.Field(nfields).Name)
                    End If
                Next

            Catch ex As Exception
                MsgBox("No integer fields found.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Fields")
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Builds both nearest neighbor output names; it does nothing until a layer is chosen. Example:
    ''' layer Craters, distance 1000, nearest neighbor field option, 10 points per cluster and 1
    ''' standard deviation give B_Craters_N1000DF and E_B_Craters_N1000DF_P10S1. The ellipse name is
    ''' built from the buffer name written on the line before, so those two lines must stay in this
    ''' order.
    ''' </summary>
    Private Sub UpdateFormValues()

        'If layer has been selected
        Dim pFLayer As IFeatureLayer = GetFLayerByName(m_sCAFLayer)
        If Not pFLayer Is Nothing And cboLAYER.SelectedIndex <> -1 Then
            txtBDOUT.Text = "B_" & pFLayer.Name & "_N" & txtNQUERY.Text & BuffDistOpt()
            txtDDOUT.Text = "E_" & txtBDOUT.Text & "_P" & txtDDPNUM.Text & StdDevOpt()
        End If

    End Sub

    ''' <summary>
    ''' Returns the standard deviation part of the ellipse name. When no deviation button is checked
    ''' the result is S1, matching the 1 Standard Deviation fallback the analysis itself uses.
    ''' </summary>
    Private Function StdDevOpt() As String

        If rad1SD.Checked = True Then
            StdDevOpt = "S1"
        ElseIf rad2SD.Checked = True Then
            StdDevOpt = "S2"
        ElseIf rad3SD.Checked = True Then
            StdDevOpt = "S3"
        Else
            StdDevOpt = "S1"
        End If

    End Function

    ''' <summary>
    ''' Returns the buffer distance part of the buffer name: DF for the near distance field, DFF
    ''' plus the factor with each period turned into the letter o (1.5 gives DFF1o5), or D plus the
    ''' custom distance (500 gives D500). When no option is checked the result falls back to DF.
    ''' </summary>
    Private Function BuffDistOpt() As String

        If radBDFIELD.Checked = True Then
            BuffDistOpt = "DF"
        ElseIf radBDDISTF.Checked = True Then
            ' The period is swapped for the letter o so that the factor can sit inside a feature
            ' class name.
            BuffDistOpt = "DFF" & Replace(txtBDDISTFVAL.Text, ".", "o") 'Replace period with letter o
        ElseIf radBDDIST.Checked = True Then
            BuffDistOpt = "D" & txtBDDISTVAL.Text
        Else
            BuffDistOpt = "DF"
        End If

    End Function

    ''' <summary>
    ''' Runs when focus leaves the neighbor distance, factor or custom distance box, or when a
    ''' buffer option is clicked. Each time, it normalizes both integer boxes and then rebuilds the
    ''' names. CInt rounds to the nearest integer with halves going to even, so 2.5 becomes 2 and
    ''' 2.7 becomes 3. A negative value fails the &gt; -1 test and is left as typed, for
    ''' FormErrorHandler to reject. Text CInt cannot convert, including an empty box, shows the
    ''' message and resets the box to 1. The factor box is not converted here; only its name suffix
    ''' changes.
    ''' </summary>
    Private Sub TextBoxes_BOUT_DDOUT_Upd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNQUERY.Leave, txtBDDISTFVAL.Leave, txtBDDISTVAL.Leave, radBDDISTF.Click, radBDDIST.Click, radBDFIELD.Click

        Try
            If CInt(txtNQUERY.Text) > -1 Then txtNQUERY.Text = CInt(txtNQUERY.Text).ToString
        Catch ex As Exception
            MsgBox("Please enter a valid 'Distance to closest point' value.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
            txtNQUERY.Text = "1"
        End Try

        Try
            If CInt(txtBDDISTVAL.Text) > -1 Then txtBDDISTVAL.Text = CInt(txtBDDISTVAL.Text).ToString
        Catch ex As Exception
            MsgBox("Please enter a valid 'Custom' buffering distance value.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
            txtBDDISTVAL.Text = "1"
        End Try

        UpdateFormValues()

    End Sub

    ''' <summary>
    ''' Does the same normalization for points per cluster, falling back to 10 on text that cannot
    ''' be converted. Only the ellipse name is rebuilt. Because this handler also runs when txtBDOUT
    ''' loses focus, a buffer name typed by hand carries into the nearest neighbor ellipse name.
    ''' </summary>
    Private Sub TextBox_DDOUT_Upd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBDOUT.Leave, txtDDPNUM.Leave, rad3SD.Click, rad2SD.Click, rad1SD.Click

        Try
            If CInt(txtDDPNUM.Text) > -1 Then txtDDPNUM.Text = CInt(txtDDPNUM.Text).ToString
        Catch ex As Exception
            MsgBox("Please enter a valid 'Points per cluster' value.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
            txtDDPNUM.Text = "10"
        End Try

        If cboLAYER.SelectedIndex <> -1 Then
            If radMETHNN.Checked = True Then
                txtDDOUT.Text = "E_" & txtBDOUT.Text & "_P" & txtDDPNUM.Text & StdDevOpt()
            Else
                txtDDOUT.Text = "E_" & m_sCAFLayer & "_" & StdDevOpt()
            End If
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        FormErrorHandler()

    End Sub

    ''' <summary>
    ''' Runs the checks in order. The first failure shows a message and returns without running
    ''' anything, so only a clean pass reaches LoadProgressForm. The numeric tests compare box text
    ''' with a number, which makes VB convert the text to a number first. For the factor, IsNumeric
    ''' runs before the &lt;= 0 test, so that comparison only converts numeric text; 0.5 passes,
    ''' while 0 or -1 is refused. sBDOUT_MP is taken from txtBDOUT before any suffix is added, and
    ''' it equals the name LoadProgressForm later gives the buffer output.
    ''' </summary>
    Private Sub FormErrorHandler()

        'Variables
        Dim pFLayer As IFeatureLayer
        Dim sBDOUT_MP As String = txtBDOUT.Text & "_MP"

        'Check fields for errors, finally load progress form if no errors are found

        'If no layer selected
        pFLayer = GetFLayerByName(m_sCAFLayer)
        ' Both conditions are needed because m_sCAFLayer can still hold an older name after the
        ' combo box has been reset.
        If Me.cboLAYER.SelectedIndex = -1 Or pFLayer Is Nothing Then
            MsgBox("Please select feature layer.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Parameter")
            Exit Sub

            'Selected cluster nn analysis (using near distance)
        ElseIf radMETHNN.Checked = True Then

            'Nearest neighbor distance value
            If txtNQUERY.Text < 1 Then
                MsgBox("Please enter a valid 'Nearest neighbor distance' number to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                Exit Sub
            End If

            'Buffer distance parameter
            If radBDDIST.Checked = True Then

                'Custom buffering distance
                If txtBDDISTVAL.Text < 1 Then
                    MsgBox("Please enter a valid 'Custom' distance value to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                End If

            ElseIf radBDDISTF.Checked = True Then

                'Factored buffering distance
                If Not IsNumeric(txtBDDISTFVAL.Text) Then
                    MsgBox("Please enter a valid factor value to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Parameter")
                    Exit Sub
                ElseIf txtBDDISTFVAL.Text <= 0 Then
                    MsgBox("Please enter a valid factor value to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                End If

            End If

            'If invalid output file name or existing feature class with same name
            If ValidateString(txtBDOUT.Text, "Buffer analysis output name", pFLayer.Name) = False Then Exit Sub

            'Point density analysis parameters
            If txtDDPNUM.Text < 1 Then
                MsgBox("Please enter a valid 'Points per cluster' number to continue.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                Exit Sub
            End If

            'If invalid output file name or existing feature class with same name
            If ValidateString(txtDDOUT.Text, "Directional distribution analysis output name", pFLayer.Name) = False Then Exit Sub

            'Check for existing feature classes with same name (case insensitive)
            Dim pGeoDS As IGeoDataset = pFLayer.FeatureClass
            ' The layer's own workspace is reopened from its path as a file geodatabase. Each
            ' feature class name it enumerates is then compared with the output names in upper
            ' case, so Craters and CRATERS count as the same. A match stops the run before any
            ' tool creates anything.
            Dim pDataset As IDataset = pGeoDS
            Dim pWorkspace As IWorkspace = pDataset.Workspace
            Dim pWorkspaceFactory As IWorkspaceFactory
            Dim pPath As String = pWorkspace.PathName
            pWorkspaceFactory = New FileGDBWorkspaceFactory
            pWorkspace = pWorkspaceFactory.OpenFromFile(pPath, 0)
            Dim pEnumDS As IEnumDataset = pWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
            pEnumDS.Reset()
            pDataset = pEnumDS.Next
            Dim sName As String
            Do Until pDataset Is Nothing
                sName = pDataset.Name
                If UCase(sName) = UCase(txtBDOUT.Text) Then
                    MsgBox("Buffer output name already exists.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                ElseIf UCase(sName) = UCase(txtDDOUT.Text) Then
                    MsgBox("Directional distribution output name already exists.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                End If
                pDataset = pEnumDS.Next
            Loop

            'Selected cluster ID
        Else

            'Check cluster ID parameters
            If cboCIDFIELD.SelectedIndex = -1 Then
                MsgBox("Please select cluster ID field.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Missing Parameter")
                Exit Sub
            End If

            'If invalid output file name or existing feature class with same name
            If ValidateString(txtDDOUT.Text, "Directional distribution analysis output name", pFLayer.Name) = False Then Exit Sub

            'Check for existing feature classes with same name (case insensitive)
            Dim pGeoDS As IGeoDataset = pFLayer.FeatureClass
            ' Same name lookup as the nearest neighbor branch. Here the ellipse name is tested
            ' along with the buffer name in both its plain and _MP forms, using whatever text
            ' txtBDOUT currently holds.
            Dim pDataset As IDataset = pGeoDS
            Dim pWorkspace As IWorkspace = pDataset.Workspace
            Dim pWorkspaceFactory As IWorkspaceFactory
            Dim pPath As String = pWorkspace.PathName
            pWorkspaceFactory = New FileGDBWorkspaceFactory
            pWorkspace = pWorkspaceFactory.OpenFromFile(pPath, 0)
            Dim pEnumDS As IEnumDataset = pWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
            pEnumDS.Reset()
            pDataset = pEnumDS.Next
            Dim sName As String
            Do Until pDataset Is Nothing
                sName = pDataset.Name
                If UCase(sName) = UCase(sBDOUT_MP) Then
                    MsgBox("Buffer output name already exists.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                ElseIf UCase(sName) = UCase(txtBDOUT.Text) Then
                    MsgBox("Buffer output name already exists.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                ElseIf UCase(sName) = UCase(txtDDOUT.Text) Then
                    MsgBox("Directional distribution output name already exists.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Parameter")
                    Exit Sub
                End If
                pDataset = pEnumDS.Next
            Loop

        End If

        'Load progress form
        LoadProgressForm()

    End Sub

    Private Sub btnSHHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSHHELP.Click

        'Collapse parameters form
        If btnSHHELP.Text = "<< Hide Help" Then
            ' Hiding the help makes the maximum width equal to the minimum, so the form cannot be
            ' widened while the help pane is hidden.
            splcHELP.Panel2Collapsed = True
            Me.MaximumSize = New Drawing.Size(Me.MinimumSize.Width, Me.MaximumSize.Height)
            Me.Size = New Drawing.Size(Me.MinimumSize.Width, Me.Size.Height)
            btnSHHELP.Text = "Show Help >>"
        Else
            ' The maximum is raised before the width is set. Done the other way round, the 543
            ' width would be held to the narrow maximum left behind by hiding the help.
            Me.MaximumSize = New Drawing.Size(900, 490)
            Me.Size = New Drawing.Size(543, Me.Size.Height)
            splcHELP.Panel2Collapsed = False
            btnSHHELP.Text = "<< Hide Help"
        End If

    End Sub

    ''' <summary>
    ''' Clicks on the form, labels and group boxes, and focus entering a group box, each load the
    ''' matching help topic into the pane.
    ''' </summary>
    Private Sub Frm_ClusterAnalysis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        HELP_Form()
    End Sub
    Private Sub splcHELP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles splcHELP.Click
        HELP_Form()
    End Sub
    Private Sub lblLAYER_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLAYER.Click
        HELP_Layer()
    End Sub
    Private Sub cboLAYER_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLAYER.Click
        HELP_Layer()
    End Sub
    Private Sub lblMETHOD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMETHOD.Click
        HELP_Method()
    End Sub
    Private Sub grpNEAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpNEAR.Click
        HELP_Near()
    End Sub
    Private Sub grpNEAR_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpNEAR.Enter
        HELP_Near()
    End Sub
    Private Sub lblNDIST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNDIST.Click
        HELP_Near()
    End Sub
    Private Sub grpBUFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpBUFFDIST.Click
        HELP_Buffer()
    End Sub
    Private Sub grpBUFF_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpBUFFDIST.Enter
        HELP_Buffer()
    End Sub
    Private Sub lblBOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBDOUT.Click
        HELP_Buffer()
    End Sub
    Private Sub grpDIRDIS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpDIRDIS.Click
        HELP_DirDis()
    End Sub
    Private Sub grpDIRDIS_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpDIRDIS.Enter
        HELP_DirDis()
    End Sub
    Private Sub lblDDPNTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDDPNTS.Click
        HELP_DirDis()
    End Sub
    Private Sub lblDDELLS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDDELLS.Click
        HELP_DirDis()
    End Sub
    Private Sub txtDDOUT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDDOUT.Click
        HELP_DirDis()
    End Sub
    Private Sub grpCLUSTID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpCLUSTID.Click
        HELP_ClustID()
    End Sub
    Private Sub grpCLUSTID_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpCLUSTID.Enter
        HELP_ClustID()
    End Sub
    Private Sub lblCIDFIELD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCIDFIELD.Click
        HELP_ClustID()
    End Sub

    ''' <summary>
    ''' Each HELP_ routine only composes a title and a body text and passes them to HELPCntUpdate,
    ''' which does all the formatting.
    ''' </summary>
    Private Sub HELP_Form()
        Dim sTEXT As String = "Identifies clusters of crater points and generates elliptical polygons fitted to each cluster. Optionally, only elliptical polygons are generated provided a case field (or cluster ID field) for the point data." + vbNewLine + vbNewLine + _
                                 "-Requirements:" + vbNewLine + "The input crater point layer must be a feature class within a File Geodatabase and must be projected in meters."
        HELPCntUpdate("Cluster Analysis", sTEXT)
    End Sub
    Private Sub HELP_Layer()
        Dim sTEXT As String = "The point feature layer to be analyzed" + vbNewLine + vbNewLine + _
                              "-Requirements:" + vbNewLine + "The input crater point layer must be a feature class within a File Geodatabase and must be projected in meters."
        HELPCntUpdate("Input Features", sTEXT)
    End Sub
    Private Sub HELP_Method()
        Dim sTEXT As String = "Determines analysis to be done on the crater point data" + vbNewLine + vbNewLine + _
                              "-By nearest neighbor:" + vbNewLine + "Crater points within a certain distance from their nearest neighbor are buffered and resulting buffers merged to identify crater point clusters. Elliptical polygons are then fitted to each identified cluster." + vbNewLine + vbNewLine + _
                              "-By cluster ID:" + vbNewLine + "Elliptical polygons are fitted to crater points belonging to a pre-identified cluster. Each crater point should have a cluster number assigned to it on the selected case field (cluster ID field) to be used for the analysis."
        HELPCntUpdate("Analysis Method", sTEXT)
    End Sub
    Private Sub HELP_Near()
        Dim sTEXT As String = "Only crater points that are within the specified distance from their nearest neighbor will be included in the cluster analysis. Crater points outside this threshold are considered outliers and are excluded from subsequent analyses."
        HELPCntUpdate("Nearest Neighbor Distance", sTEXT)
    End Sub
    Private Sub HELP_Buffer()
        Dim sTEXT As String = "Each crater point included within the nearest neighbor distance threshold will be buffered by one of the following distance options: " + vbNewLine + vbNewLine + _
                              "-Nearest neighbor field:" + vbNewLine + "Points are buffered based on their distances from their nearest neighbor (field used: [NEAR_DIST])." + vbNewLine + vbNewLine + _
                              "-Neares neighbor field x factor:" + vbNewLine + "Points are buffered based on their distances from their nearest neighbor times a factor. e.g.: 1,000 m x 1.5 = 1,500 m (fields used: [NEAR_DIST] * (factor) = [NDIST_FACT])." + vbNewLine + vbNewLine + _
                              "-Custom:" + vbNewLine + "All crater points are buffered by the same distance." + vbNewLine + vbNewLine + _
                              "After buffering, resulting circular polygons for each crater point will be merged with other overlapping polygons to enclose and identify individual crater clusters."
        HELPCntUpdate("Buffer Distance", sTEXT)
    End Sub
    Private Sub HELP_DirDis()
        Dim sTEXT As String = "An ellipse polygon will be fitted to 1, 2 or 3 standard deviations of the total crater points within each identified cluster" + vbNewLine + vbNewLine + _
                              "-When using the 'By nearest neighbor' method:" + vbNewLine + "Elliptical polygons are generated only for crater clusters containing a certain number of crater points. This is specified by the 'Points per cluster' parameter."
        HELPCntUpdate("Cluster Directional Distribution", sTEXT)
    End Sub
    Private Sub HELP_ClustID()
        Dim sTEXT As String = "Case field (or cluster ID field) in which crater points have been given a cluster number."
        HELPCntUpdate("Cluster ID", sTEXT)
    End Sub

    ''' <summary>
    ''' Rewrites the help pane. It writes a line of three spaces and the title, makes the title bold
    ''' Arial 12 black, adds the body, and scrolls back to the top.
    ''' </summary>
    Private Sub HELPCntUpdate(ByVal Title As String, ByVal Text As String)

        rtxtHELP_CNT.Clear()
        rtxtHELP_CNT.AppendText("   " & vbNewLine & Title)
        ' The pane was just cleared, so the first case-sensitive match is the title just written.
        ' Find selects it so that the font and colour change applies to the title only.
        rtxtHELP_CNT.Find(Title, RichTextBoxFinds.MatchCase)
        rtxtHELP_CNT.SelectionFont = New Drawing.Font("Arial", 12, FontStyle.Bold)
        rtxtHELP_CNT.SelectionColor = Drawing.Color.Black
        rtxtHELP_CNT.DeselectAll()
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine)
        rtxtHELP_CNT.AppendText(Text)
        rtxtHELP_CNT.AppendText(vbNewLine & vbNewLine & vbNewLine)
        ' The three spaces written first are matched at the very start of the text. This puts the
        ' caret there, so ScrollToCaret shows the top of the help rather than the end left by the
        ' appends.
        rtxtHELP_CNT.Find("   ", RichTextBoxFinds.MatchCase)
        rtxtHELP_CNT.ScrollToCaret()
        rtxtHELP_CNT.DeselectAll()
        rtxtHELP_CNT.Refresh()

    End Sub

    ''' <summary>
    ''' Hands the checked settings to the analysis. _MP is appended to the buffer name before it is
    ''' copied, so CAF.sBDOUT carries the suffix and the analysis strips it again to name the
    ''' dissolve output. Example: B_Craters_N1000DF becomes B_Craters_N1000DF_MP.
    ''' </summary>
    Private Sub LoadProgressForm()

        'Makes form invisible
        txtBDOUT.Text = txtBDOUT.Text & "_MP"
        Me.Hide()

        'Parameters set on form are passed to module
        Dim CAF As CAPARAM
        ' The analysis reads its settings only from these CAPARAM members and never from the
        ' controls. Operator combo texts and box texts are passed as strings and later joined into
        ' query and calculation expressions.
        With CAF
            .sFLAYER = m_sCAFLayer
            .bMETHODNN = radMETHNN.Checked
            .bMETHODCID = radMETHCID.Checked
            .sCIDFIELD = cboCIDFIELD.Text
            .sNMOD = cboNMOD.Text
            .sNQUERY = txtNQUERY.Text
            .bBDFIELD = radBDFIELD.Checked
            .bBDDISTF = radBDDISTF.Checked
            .sBDDISTFVAL = txtBDDISTFVAL.Text
            .bBDDIST = radBDDIST.Checked
            .sBDDISTVAL = txtBDDISTVAL.Text
            .sBDOUT = txtBDOUT.Text
            .sDDMOD = cboDDMOD.Text
            .sDDPNUM = txtDDPNUM.Text
            .b1SD = rad1SD.Checked
            .b2SD = rad2SD.Checked
            .b3SD = rad3SD.Checked
            .sDDOUT = txtDDOUT.Text
        End With
        ' Runs the whole analysis before returning. Only after it finishes is the shared m_fCAForm
        ' reference cleared and the form closed and disposed.
        MIROVIO_Cluster_Analysis_Program(CAF)

        'Close parameters form
        m_fCAForm = Nothing
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Runs the chosen method, writes a text summary as it goes, and checks the progress dialog's
    ''' cancel tracker between steps. Early exits all follow the same pattern: append a closing line
    ''' to the summary, dispose the dialog, save the report under the ellipse output name, and
    ''' return. Outputs already created are left where they are. An exception outside the two inner
    ''' error traps reaches the outer Catch instead.
    ''' </summary>
    Private Sub MIROVIO_Cluster_Analysis_Program(ByVal CAF As CAPARAM)

        'Variables
        Dim pSumFile As String = ""
        Dim pTrkCan As ITrackCancel
        Dim pPFDFact As IProgressDialogFactory
        Dim pPDialog As IProgressDialog2
        Dim pStepPro As IStepProgressor
        Dim sDATE As String
        Dim sSTIME As String
        ' Any unhandled error leaves through the outer Catch, which shows it, closes the progress
        ' dialog and saves the report; the summary built so far also goes on the clipboard.
        Try

            'Initialize progress dialog
            pTrkCan = New CancelTracker
            pPFDFact = New ProgressDialogFactory
            ' The dialog is parented to the application window and allows Cancel. Its step
            ' progressor runs from 0 to 16 in steps of 1.
            pPDialog = pPFDFact.Create(pTrkCan, m_pApp.hWnd)
            pPDialog.CancelEnabled = True
            pPDialog.Title = "Cluster Analysis"
            pPDialog.Animation = esriProgressAnimationTypes.esriProgressSpiral
            pStepPro = pPDialog
            pStepPro.MinRange = 0
            pStepPro.MaxRange = 16
            pStepPro.StepValue = 1
            pStepPro.Message = "Progress:"

            'Log start time
            sDATE = Now.Month.ToString & "/" & Now.Day.ToString & "/" & Now.Year.ToString
            ' Date and time are written without zero padding, and the seconds keep a fraction. For
            ' example, 9:05:07 and 250 ms on 3 March is written as 3/3/<year> and 9:5:7.25.
            sSTIME = Now.Hour.ToString & ":" & Now.Minute.ToString & ":" & (Now.Second + (Now.Millisecond / 1000)).ToString
            pSumFile = pSumFile & SumProgramHeader("MIROVIO_Cluster_Analysis_Program", sDATE, sSTIME)

            'Define other variables
            Dim sDISSOLVE As String
            Dim nDCount As Integer, nNCount As Integer
            Dim nVerDP As Integer
            Dim nAF As Integer
            Dim bEll As Boolean

            'METHOD: Nearest Neighbor (Near Analysis)
            If CAF.bMETHODNN = True Then

                ' nAF counts adjacent polygons and later decides whether the _AD layer is removed
                ' and listed. The dissolve name is the buffer name with its last _MP taken out.
                ' For B_Craters_N1000DF_MP, InStrRev returns 18, so Remove(17, 3) drops the three
                ' characters starting at zero-based index 17 and leaves B_Craters_N1000DF.
                nAF = 0

                'Dissolve name is the same as BDOUT with _MP removed
                sDISSOLVE = CAF.sBDOUT.Remove(InStrRev(CAF.sBDOUT, "_MP") - 1, 3)

                'Cancel point 1: check
                If pTrkCan.Continue = False Then
                    ' A cancel found here returns before any output exists; only the summary
                    ' report is saved.
                    pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                    Exit Sub
                End If

                'Perform Near Analysis
                pSumFile = pSumFile & vbNewLine & vbNewLine & " NEAREST NEIGHBOR ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
                pPDialog.Description = "Near analysis..."
                pSumFile = pSumFile & vbNewLine & " [Near analysis...]"
                ' NearGP must run first, because the duplicate check, the statistics, the
                ' selection and the NEAR_DIST buffering all read NEAR_DIST from the input layer.
                NearGP(CAF.sFLAYER)

                'Cancel point 2: check
                If pTrkCan.Continue = False Then
                    pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                    Exit Sub
                End If

                'Check for existing duplicate features in layer
                pPDialog.Description = "Cheking for duplicate features..."
                pSumFile = pSumFile & vbNewLine & " [Cheking for duplicate features...]"
                ' Any count above zero stops the whole run with an INTERRUPTED summary before
                ' anything is buffered.
                nDCount = DuplicateCheck(CAF.sFLAYER)

                'If there is existing duplicate features, terminate tool
                If nDCount > 0 Then
                    MsgBox("Number of duplicate crater points: " & nDCount.ToString & vbNewLine & vbNewLine & "Please remove any duplicate input crater points before running the tool again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cluster Analysis Interrupted")
                    pSumFile = pSumFile & SumEndProgram("INTERRUPTED: Number of duplicate crater points found: " & nDCount.ToString, sDATE, sSTIME)
                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                    Exit Sub

                    'If there are no duplicate features, proceed with analysis
                Else

                    'Add near distance statistics to summary
                    pSumFile = pSumFile & vbNewLine & vbNewLine & Space(3) & ">> No duplicate features found." & vbNewLine
                    Try
                        ' Statistics are optional. If CalcStats throws, the summary just lacks
                        ' this block and the run continues. The same empty Catch pattern is used
                        ' for every CalcStats call below.
                        pSumFile = pSumFile & CalcStats("Craters Near Distance", CAF.sFLAYER, "NEAR_DIST")
                    Catch ex As Exception
                    End Try

                    'If vertex weight is set to buffering field x factor, add near distance x factor field
                    If CAF.bBDDISTF = True Then

                        'If near distance x factor field is not found in the input table
                        nVerDP = FindField(CAF.sFLAYER, "NDIST_FACT")
                        ' FindField returns -1 when the field is missing, and only then is
                        ' NDIST_FACT added. It is recalculated in both cases, so a changed factor
                        ' always takes effect. Example: NEAR_DIST 1000 with factor 1.5 gives the
                        ' expression [NEAR_DIST]*1.5 and the value 1500.
                        If nVerDP = -1 Then
                            pPDialog.Description = "Adding factored near distance field..."
                            pSumFile = pSumFile & vbNewLine & " [Adding factored near distance field...]"
                            AddField(CAF.sFLAYER, "NDIST_FACT", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                            pPDialog.Description = "Calculating factored near distance..."
                            pSumFile = pSumFile & vbNewLine & " [Calculating factored near distance...]"
                            Calculator(CAF.sFLAYER, "NDIST_FACT", "[NEAR_DIST]*" & CAF.sBDDISTFVAL, False, "")
                        Else
                            pPDialog.Description = "Recalculating factored near distance..."
                            pSumFile = pSumFile & vbNewLine & " [Recalculating factored near distance...]"
                            Calculator(CAF.sFLAYER, "NDIST_FACT", "[NEAR_DIST]*" & CAF.sBDDISTFVAL, False, "")
                        End If
                    End If

                    'Select all craters within near distance parameter
                    pPDialog.Description = "Selecting by nearest neighbor distance..."
                    pSumFile = pSumFile & vbNewLine & " [Selecting by nearest neighbor distance...]"
                    ' The operator text and the distance are joined with no space between them. If
                    ' the operator combo shows < and the distance is 1000, the criterion passed is
                    ' <1000. The summary line then records how many craters were selected.
                    SelectByAttributes(CAF.sFLAYER, "NEAR_DIST", CAF.sNMOD & CAF.sNQUERY, False)
                    pSumFile = pSumFile & GetFeatCountSumm("Number of craters with selected distance " & CAF.sNMOD & " " & CAF.sNQUERY, CAF.sFLAYER)

                    'Cancel point 3: check
                    If pTrkCan.Continue = False Then
                        pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                        ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                        SaveSummaryReport(CAF.sDDOUT, pSumFile)
                        Exit Sub
                    End If

                    'If number of selected craters is greater than 3000, prompt user of long processing time
                    nNCount = GetSelectionCount(CAF.sFLAYER)
                    Dim pMsgBox As MsgBoxResult
                    ' pMsgBox keeps its default value when 3000 or fewer craters are selected.
                    ' That value is not MsgBoxResult.No, so the run goes on without asking. A
                    ' count of exactly 3000 does not prompt.
                    If nNCount > 3000 Then
                        pMsgBox = MsgBox("The number of craters within the specified nearest neighbor distance threshold is greater than 3,000." & vbNewLine & "Number of selected craters = " & nNCount.ToString & vbNewLine & "The buffer analysis process may take longer than expected." & vbNewLine & vbNewLine & "Do you wish to continue?", MsgBoxStyle.YesNo, "Number of Craters Exceeded")
                    End If

                    'If user chooses to cancel process
                    If pMsgBox = MsgBoxResult.No Then

                        'Clear selected points
                        ClearSelection(CAF.sFLAYER)

                        'Cancel program
                        pSumFile = pSumFile & SumEndProgram("INTERRUPTED: Number of craters exceed 3,000.", sDATE, sSTIME)
                        ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                        SaveSummaryReport(CAF.sDDOUT, pSumFile)
                        Exit Sub

                        'Proceed with buffer analysis
                    Else

                        'Perform buffering analysis
                        Try

                            'Create buffer output feature class with point and buffer method selection
                            pSumFile = pSumFile & vbNewLine & vbNewLine & " BUFFER ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
                            ' Failures inside this Try end the run with a buffer error line in the
                            ' summary. Unlike the outer Catch, they show no message box and put
                            ' nothing on the clipboard.
                            pPDialog.Description = "Creating buffer feautre class..."
                            pSumFile = pSumFile & vbNewLine & " [Creating buffer feautre class...]"
                            CreateFCGP(CAF.sFLAYER, CAF.sBDOUT, "POLYGON")
                            Dim sBMETHOD As String = ""
                            Dim sBDIST As String = ""
                            ' Chooses how Buffer gets its distance. The field option reads
                            ' NEAR_DIST, the custom option passes the typed distance with method
                            ' CUSTOM, and the factor option reads the NDIST_FACT field filled
                            ' earlier. With no option checked it falls back to NEAR_DIST.
                            If CAF.bBDFIELD = True Then
                                sBMETHOD = "FIELD"
                                sBDIST = "NEAR_DIST"
                            ElseIf CAF.bBDDIST = True Then
                                sBMETHOD = "CUSTOM"
                                sBDIST = CAF.sBDDISTVAL
                            ElseIf CAF.bBDDISTF = True Then
                                sBMETHOD = "FIELD"
                                sBDIST = "NDIST_FACT"
                            Else
                                sBMETHOD = "FIELD"
                                sBDIST = "NEAR_DIST"
                            End If

                            'Buffer selected craters by specified distance
                            pPDialog.Description = "Buffering selected points..."
                            pSumFile = pSumFile & vbNewLine & " [Buffering selected points...]"
                            ' Only the selected craters are buffered into the _MP polygon class;
                            ' the distance value is passed twice.
                            Buffer(CAF.sFLAYER, CAF.sBDOUT, sBMETHOD, sBDIST, sBDIST)
                            For i As Integer = 1 To 2
                                ' Each Continue call polls the cancel tracker. The calls here, and
                                ' the four before cancel point 5, give a Cancel click made during
                                ' the long geoprocessing steps a chance to register before the
                                ' real check.
                                pTrkCan.Continue()
                            Next

                            'Cancel point 4: check
                            If pTrkCan.Continue = False Then
                                pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                Exit Sub
                            End If

                            'Dissolve buffer polygons
                            pPDialog.Description = "Dissolving buffer polygons..."
                            pSumFile = pSumFile & vbNewLine & " [Dissolving buffer polygons...]"
                            ' Overlapping buffers are merged into the class named without _MP;
                            ' this class becomes the cluster polygon layer used for every later
                            ' step.
                            DissolveGP(CAF.sBDOUT, sDISSOLVE, False, "", False)

                            'Cancel point 5: wait
                            For i As Integer = 1 To 4
                                pTrkCan.Continue()
                            Next
                            If pTrkCan.Continue = False Then
                                pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                Exit Sub
                            End If

                            'Select adjacent buffer polygons
                            pPDialog.Description = "Checking for adjacent buffer polygons..."
                            pSumFile = pSumFile & vbNewLine & " [Checking for adjacent buffer polygons...]"
                            ' SelectAdjF returns how many dissolved polygons touch another one;
                            ' the count is also written to the summary.
                            nAF = SelectAdjF(sDISSOLVE)
                            pSumFile = pSumFile & vbNewLine & vbNewLine & Space(3) & ">> Number of adjacent polygons: " & nAF.ToString & vbNewLine

                            'Cancel point 6: check
                            If pTrkCan.Continue = False Then
                                pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                Exit Sub
                            End If

                            'If no adjacent polygons are selected, skip
                            If nAF <> 0 Then

                                'Dissolve adjacent buffer polygons
                                pPDialog.Description = "Dissolving adjacent buffer polygons..."
                                pSumFile = pSumFile & vbNewLine & " [Dissolving adjacent buffer polygons...]"
                                ' Touching polygons are dissolved into sDISSOLVE_AD, then deleted
                                ' from sDISSOLVE, then appended back as merged shapes. The _AD
                                ' copy must exist before the delete, or those clusters would be
                                ' lost.
                                DissolveGP(sDISSOLVE, sDISSOLVE & "_AD", False, "", False)

                                'Remove adjacent buffer features from dissolve layer
                                DelFeaturesGP(sDISSOLVE)

                                'Append dissolved adjacent polygons back to dissolve layer
                                AppendGP(sDISSOLVE & "_AD", sDISSOLVE)
                            End If

                            'Clear selection
                            pPDialog.Description = "Performing clear selection..."
                            pSumFile = pSumFile & vbNewLine & " [Performing clear selection...]"
                            ' Clears the NEAR_DIST selection on the input layer before the
                            ' counting and joins below read it.
                            ClearSelection(CAF.sFLAYER)

                        Catch ex As Exception
                            pSumFile = pSumFile & SumEndProgram("ERROR: Buffer analysis error.", sDATE, sSTIME)
                            ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                            SaveSummaryReport(CAF.sDDOUT, pSumFile)
                            Exit Sub
                        End Try

                        'Cancel point 7: check
                        pTrkCan.Continue()
                        ' One more poll before the check, since the dissolve and append steps just
                        ' before it can take a while.
                        If pTrkCan.Continue = False Then
                            pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                            ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                            SaveSummaryReport(CAF.sDDOUT, pSumFile)
                            Exit Sub
                        End If

                        'Add point count field to output buffer polygons
                        pPDialog.Description = "Adding point count field..."
                        pSumFile = pSumFile & vbNewLine & " [Adding point count field...]"
                        ' Each cluster polygon receives its crater count in PNT_COUNT, counting
                        ' points that intersect it.
                        AddField(sDISSOLVE, "PNT_COUNT", esriFieldType.esriFieldTypeInteger, 0, 0, 0)

                        'Obtain crater count per polygon
                        pPDialog.Description = "Obtaining cluster crater count..."
                        pSumFile = pSumFile & vbNewLine & " [Obtaining cluster crater count...]"
                        PointCount(sDISSOLVE, CAF.sFLAYER, esriSpatialRelEnum.esriSpatialRelIntersects, "PNT_COUNT")

                        'Add crater count statistics to summary
                        Try
                            pSumFile = pSumFile & CalcStats("Number of Craters per Cluster", sDISSOLVE, "PNT_COUNT")
                        Catch ex As Exception
                        End Try

                        'Add field to output polygon dissolve geometry for surface area
                        pPDialog.Description = "Adding area (km2) field..."
                        pSumFile = pSumFile & vbNewLine & " [Adding area (km2) field...]"
                        AddField(sDISSOLVE, "B_AREA_KM2", esriFieldType.esriFieldTypeDouble, 0, 0, 0)

                        'Obtain the surface area for each polygon
                        pPDialog.Description = "Obtaining cluster area (km2)..."
                        pSumFile = pSumFile & vbNewLine & " [Obtaining cluster area (km2)...]"
                        PolygonAreaKm2(sDISSOLVE, "B_AREA_KM2")

                        'Add crater density field
                        pPDialog.Description = "Adding crater density field..."
                        pSumFile = pSumFile & vbNewLine & " [Adding crater density field...]"
                        AddField(sDISSOLVE, "PNT_DENS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)

                        'Calculate crater density
                        pPDialog.Description = "Calculating cluster crater density..."
                        pSumFile = pSumFile & vbNewLine & " [Calculating cluster crater density...]"
                        ' Density is craters per square kilometre, using the area calculated just
                        ' above. Example: 12 craters in a 3 km² cluster give 4.
                        Calculator(sDISSOLVE, "PNT_DENS", "[PNT_COUNT] / [B_AREA_KM2]", False, "")

                        'Add buffer join ID
                        pPDialog.Description = "Adding buffer join ID field..."
                        pSumFile = pSumFile & vbNewLine & " [Adding buffer join ID field...]"
                        AddField(sDISSOLVE, "B_JOID", esriFieldType.esriFieldTypeInteger, 0, 0, 0)

                        'Calculate ObjectID to JOin ID
                        pPDialog.Description = "Obtaining buffer join ID..."
                        pSumFile = pSumFile & vbNewLine & " [Obtaining buffer join ID...]"
                        ' B_JOID copies each cluster's ObjectID. It later serves both as the case
                        ' field that gives one ellipse per cluster and as the key that joins the
                        ' ellipses back to the clusters.
                        Calculator(sDISSOLVE, "B_JOID", "[ObjectID]", False, "")

                        'Perform spatial join to get number of craters encompassed within cluster polygon
                        pPDialog.Description = "Performing spatial join..."
                        pSumFile = pSumFile & vbNewLine & " [Performing spatial join...]"
                        ' Each crater gets the attributes of the cluster it falls in, including
                        ' PNT_COUNT and B_JOID. Example output name:
                        ' Craters_B_Craters_N1000DF_JOIN.
                        SpatialJoinGP(CAF.sFLAYER, sDISSOLVE, CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN", "JOIN_ONE_TO_MANY")

                        'Select joined craters based on PNT_COUNT (No. of craters) value
                        pPDialog.Description = "Selecting clusters by number of craters..."
                        pSumFile = pSumFile & vbNewLine & " [Selecting clusters by number of craters...]"
                        ' Selects joined craters whose cluster count meets the points-per-cluster
                        ' criterion, such as >=10 if that operator is chosen. When nothing
                        ' matches, the run ends with an INTERRUPTED summary and no ellipses.
                        SelectByAttributes(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN", "PNT_COUNT", CAF.sDDMOD & CAF.sDDPNUM, False)

                        'Checks number of selected shapes to generate cluster/ellipse
                        If GetSelectionCount(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN") <= 0 Then
                            MsgBox("There are no crater clusters with " & CAF.sDDMOD & CAF.sDDPNUM & " craters.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Cluster Analysis Interrupted")
                            pSumFile = pSumFile & SumEndProgram("INTERRUPTED: No clusters to compute directional distributions.", sDATE, sSTIME)
                            ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                            SaveSummaryReport(CAF.sDDOUT, pSumFile)
                            Exit Sub

                            'If more than one selected dissolved cluster/ellipse is to be generated, run the directional distribution analysis
                        Else

                            'Add cluster/ellipse statistics to summary
                            SelectByAttributes(sDISSOLVE, "PNT_COUNT", CAF.sDDMOD & CAF.sDDPNUM, False)
                            ' The same criterion applied to the cluster polygons only produces the
                            ' cluster count for the summary. That selection is cleared straight
                            ' away.
                            pSumFile = pSumFile & GetFeatCountSumm("Number of clusters/ellipses with " & CAF.sDDMOD & " " & CAF.sDDPNUM & " craters", sDISSOLVE)
                            ClearSelection(sDISSOLVE)

                            'Cancel point 8: check
                            If pTrkCan.Continue = False Then
                                pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                Exit Sub
                            End If

                            'Generate cluster directional distributions
                            pSumFile = pSumFile & vbNewLine & vbNewLine & " CLUSTER DIRECTIONAL DISTRIBUTION ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
                            pPDialog.Description = "Generating cluster directional ellipses..."
                            pSumFile = pSumFile & vbNewLine & " [Generating cluster directional ellipses...]"

                            'Check if there are 2 or more selected craters to generate an ellipse
                            bEll = False
                            ' An ellipse needs more than one selected crater. With one or none,
                            ' bEll stays False, no ellipse table is built, and the I/O summary
                            ' reports too few points.
                            If GetSelectionCount(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN") > 1 Then

                                'Generate directional distributions
                                Dim sSD As String
                                bEll = True
                                ' The deviation text is the label passed to DirDisGP. With no
                                ' button checked it falls back to one standard deviation.
                                If CAF.b1SD = True Then
                                    sSD = "1 Standard Deviation"
                                ElseIf CAF.b2SD = True Then
                                    sSD = "2 Standard Deviations"
                                ElseIf CAF.b3SD = True Then
                                    sSD = "3 Standard Deviations"
                                Else
                                    sSD = "1 Standard Deviation"
                                End If
                                ' B_JOID as the case field yields one ellipse per cluster from the
                                ' selected joined craters only.
                                DirDisGP(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN", CAF.sDDOUT, sSD, "B_JOID")

                                'Clear selection
                                pPDialog.Description = "Performing clear selection..."
                                pSumFile = pSumFile & vbNewLine & " [Performing clear selection...]"
                                ClearSelection(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN")

                                'Cancel point 9: check
                                If pTrkCan.Continue = False Then
                                    pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                    Exit Sub
                                End If

                                'Update ellipse table
                                pPDialog.Description = "Updating ellipse table..."
                                pSumFile = pSumFile & vbNewLine & " [Updating ellipse table...]"

                                'Add major and minor axis fields to inverse flattening
                                Dim sMAJORAXISRULE As String = "Dim Output As Double" & vbNewLine & "If [XStdDist] > [YStdDist] Then" & vbNewLine & "Output = [XStdDist] * 2" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] * 2" & vbNewLine & "End If"
                                Dim sMINORAXISRULE As String = "Dim Output As Double" & vbNewLine & "If [XStdDist] < [YStdDist] Then" & vbNewLine & "Output = [XStdDist] * 2" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] * 2" & vbNewLine & "End If"
                                Dim sINVFLATRULE As String = "Dim Output As Double" & vbNewLine & "If [XStdDist] > [YStdDist] Then" & vbNewLine & "Output = [XStdDist] / ([XStdDist] - [YStdDist])" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] / ([YStdDist] - [XStdDist])" & vbNewLine & "End If"
                                AddField(CAF.sDDOUT, "MAJ_AXIS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "MAJ_AXIS", "Output", False, sMAJORAXISRULE)
                                AddField(CAF.sDDOUT, "MIN_AXIS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "MIN_AXIS", "Output", False, sMINORAXISRULE)
                                AddField(CAF.sDDOUT, "INV_FLAT", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "INV_FLAT", "Output", False, sINVFLATRULE)

                                'Add necessary fields to ellipse table
                                'Add point count
                                AddField(CAF.sDDOUT, "PNT_COUNT", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
                                'Add crater density
                                AddField(CAF.sDDOUT, "PNT_DENS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                                'Add join to ellipse output
                                AddJoinGP(CAF.sDDOUT, sDISSOLVE, "B_JOID", "B_JOID")
                                'Populate add fields
                                Calculator(CAF.sDDOUT, "PNT_COUNT", "[" & sDISSOLVE & ".PNT_COUNT]", True, "")
                                ' Both calculations read fields through the join added above,
                                ' qualified by the dissolve table's name, as in
                                ' [B_Craters_N1000DF.PNT_COUNT]. They must run before
                                ' RemoveJoinGP.
                                Calculator(CAF.sDDOUT, "PNT_DENS", "[" & sDISSOLVE & ".PNT_DENS]", True, "")
                                RemoveJoinGP(CAF.sDDOUT, sDISSOLVE)
                                'Add ellipse statistics to summary
                                Try
                                    pSumFile = pSumFile & CalcStats("Ellipse Major Axis", CAF.sDDOUT, "MAJ_AXIS")
                                Catch ex As Exception
                                End Try
                                Try
                                    pSumFile = pSumFile & CalcStats("Ellipse Inverse Flattening", CAF.sDDOUT, "INV_FLAT")
                                Catch ex As Exception
                                End Try

                                'Update ellipse table
                                pPDialog.Description = "Updating ellipse table..."
                                pSumFile = pSumFile & vbNewLine & " [Updating ellipse table...]"

                                'Add geodatabase fields to ellipse output
                                Dim sFITRULE As String
                                ' The text fields below record the run's settings on every
                                ' ellipse. B_NEAR gets the neighbor criterion, and E_PNTCOUNT gets
                                ' the points-per-cluster criterion, each as operator plus value.
                                AddField(CAF.sDDOUT, "B_NEAR", esriFieldType.esriFieldTypeString, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "B_NEAR", CAF.sNMOD & CAF.sNQUERY, False, "")
                                ' B_DIST receives one of three forms depending on the buffer
                                ' option: [NEAR_DIST], FIX_DIST= plus the custom distance, or
                                ' [NEAR_DIST]* plus the factor.
                                If CAF.bBDFIELD = True Then
                                    sFITRULE = "[NEAR_DIST]"
                                ElseIf CAF.bBDDIST = True Then
                                    sFITRULE = "FIX_DIST=" & CAF.sBDDISTVAL
                                ElseIf CAF.bBDDISTF = True Then
                                    sFITRULE = "[NEAR_DIST]*" & CAF.sBDDISTFVAL
                                Else
                                    sFITRULE = "[NEAR_DIST]"
                                End If
                                AddField(CAF.sDDOUT, "B_DIST", esriFieldType.esriFieldTypeString, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "B_DIST", sFITRULE, False, "")
                                AddField(CAF.sDDOUT, "E_PNTCOUNT", esriFieldType.esriFieldTypeString, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "E_PNTCOUNT", CAF.sDDMOD & CAF.sDDPNUM, False, "")
                                If CAF.b1SD = True Then
                                    sFITRULE = "1"
                                ElseIf CAF.b2SD = True Then
                                    sFITRULE = "2"
                                ElseIf CAF.b3SD = True Then
                                    sFITRULE = "3"
                                Else
                                    sFITRULE = "1"
                                End If
                                ' E_STDDEV stores 1, 2 or 3 as an integer, defaulting to 1 like
                                ' the label used for DirDisGP.
                                AddField(CAF.sDDOUT, "E_STDDEV", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
                                Calculator(CAF.sDDOUT, "E_STDDEV", sFITRULE, False, "")

                                'Cancel point 10: check
                                If pTrkCan.Continue = False Then
                                    pSumFile = pSumFile & SumEndProgram("CANCELED: Cluster analysis canceled.", sDATE, sSTIME)
                                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                                    Exit Sub
                                End If
                            End If

                        End If

                        'Remove outputs other than craters, ellipses and error layers
                        pPDialog.Description = "Removing extra layers from map..."
                        pSumFile = pSumFile & vbNewLine & " [Removing extra layers from map...]"
                        Try
                            ' The _MP buffers, the join layer and, when present, the _AD layer are
                            ' taken off the map. All three removals share one Try, so a failure
                            ' skips the ones after it without any message.
                            RemoveFLayer(CAF.sBDOUT)
                            RemoveFLayer(CAF.sFLAYER & "_" & sDISSOLVE & "_JOIN")
                            If nAF <> 0 Then RemoveFLayer(sDISSOLVE & "_AD")
                        Catch ex As Exception
                        End Try

                        'Add I/O summary
                        pSumFile = pSumFile & vbNewLine
                        pSumFile = pSumFile & vbNewLine & Space(1) & "I/O SUMMARY"
                        pSumFile = pSumFile & vbNewLine & Space(1) & StrDup(81, "*")
                        pSumFile = pSumFile & vbNewLine & Space(1) & "INPUT FEATURE LAYER (1)"
                        pSumFile = pSumFile & vbNewLine & Space(3) & "Crater points:"
                        pSumFile = pSumFile & vbNewLine & Space(4) & CAF.sFLAYER
                        pSumFile = pSumFile & vbNewLine
                        ' The output count combines the three intermediate layers always made with
                        ' the _AD layer when adjacent polygons existed and the ellipse layer when
                        ' it was built: 5, 4 or 3. The branches do not cover adjacent polygons
                        ' being absent while ellipses exist.
                        If nAF <> 0 And bEll = True Then
                            pSumFile = pSumFile & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (5)"
                        ElseIf nAF <> 0 And bEll = False Then
                            pSumFile = pSumFile & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (4)"
                        Else
                            pSumFile = pSumFile & vbNewLine & Space(1) & "OUTPUT FEATURE LAYERS (3)"
                        End If
                        pSumFile = pSumFile & vbNewLine & Space(1) & "-ON MAP:"
                        pSumFile = pSumFile & vbNewLine & Space(3) & "Buffer polygons:"
                        pSumFile = pSumFile & vbNewLine & Space(4) & sDISSOLVE
                        pSumFile = pSumFile & vbNewLine & Space(3) & "Ellipse polygons:"
                        If bEll = True Then
                            pSumFile = pSumFile & vbNewLine & Space(4) & CAF.sDDOUT
                        Else
                            pSumFile = pSumFile & vbNewLine & Space(4) & "(Not enough crater points.)"
                        End If
                        pSumFile = pSumFile & vbNewLine & Space(1) & "-NOT ON MAP:"
                        pSumFile = pSumFile & vbNewLine & Space(3) & "Crater points:"
                        ' The join layer is listed by a name pattern, not by its actual name.
                        pSumFile = pSumFile & vbNewLine & Space(4) & "(layer1_name_layer2_name)..._JOIN"
                        pSumFile = pSumFile & vbNewLine & Space(3) & "Buffer polygons:"
                        pSumFile = pSumFile & vbNewLine & Space(4) & CAF.sBDOUT
                        If nAF <> 0 Then pSumFile = pSumFile & vbNewLine & Space(4) & sDISSOLVE & "_AD"

                    End If

                End If

                'METHOD: Cluster ID
            Else

                'Perform directional distribution analysis
                pSumFile = pSumFile & vbNewLine & vbNewLine & " CLUSTER DIRECTIONAL DISTRIBUTION ANALYSIS:" & vbNewLine & Space(1) & StrDup(81, "*")
                ' The cluster ID method runs no near analysis and no buffering. Ellipses are
                ' fitted straight to the input points, grouped by the chosen integer field.
                pPDialog.Description = "Generating cluster directional ellipses..."
                pSumFile = pSumFile & vbNewLine & " [Generating cluster directional ellipses...]"
                Dim sDEVEL As String
                Try

                    'Generate directional distributions
                    If CAF.b1SD = True Then
                        sDEVEL = "1 Standard Deviation"
                    ElseIf CAF.b2SD = True Then
                        sDEVEL = "2 Standard Deviations"
                    ElseIf CAF.b3SD = True Then
                        sDEVEL = "3 Standard Deviations"
                    Else
                        sDEVEL = "1 Standard Deviation"
                    End If
                    ' A failure here ends the run with a directional distribution error line. Like
                    ' the buffer stage, it shows no message box.
                    DirDisGP(CAF.sFLAYER, CAF.sDDOUT, sDEVEL, CAF.sCIDFIELD)

                    'If error is encountered
                Catch ex As Exception
                    pSumFile = pSumFile & SumEndProgram("ERROR: Directional distribution analysis error.", sDATE, sSTIME)
                    ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
                    SaveSummaryReport(CAF.sDDOUT, pSumFile)
                    Exit Sub
                End Try

                'Add ellipse statistics to summary
                pSumFile = pSumFile & GetFeatCountSumm("Total number of clusters/ellipses", CAF.sDDOUT)

                'Update ellipse table
                pPDialog.Description = "Updating ellipse table..."
                pSumFile = pSumFile & vbNewLine & " [Updating ellipse table...]"

                'Add major and minor axis fields to inverse flattening
                Dim sMAJORAXISRULE = "Dim Output As Double" & vbNewLine & "If [XStdDist] > [YStdDist] Then" & vbNewLine & "Output = [XStdDist] * 2" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] * 2" & vbNewLine & "End If"
                Dim sMINORAXISRULE = "Dim Output As Double" & vbNewLine & "If [XStdDist] < [YStdDist] Then" & vbNewLine & "Output = [XStdDist] * 2" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] * 2" & vbNewLine & "End If"
                Dim sINVFLATRULE = "Dim Output As Double" & vbNewLine & "If [XStdDist] > [YStdDist] Then" & vbNewLine & "Output = [XStdDist] / ([XStdDist] - [YStdDist])" & vbNewLine & "Else" & vbNewLine & "Output = [YStdDist] / ([YStdDist] - [XStdDist])" & vbNewLine & "End If"
                ' Same axis and inverse flattening rules as the nearest neighbor branch. This
                ' table gets no point count, density or buffer setting fields, only E_STDDEV.
                AddField(CAF.sDDOUT, "MAJ_AXIS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                Calculator(CAF.sDDOUT, "MAJ_AXIS", "Output", False, sMAJORAXISRULE)
                AddField(CAF.sDDOUT, "MIN_AXIS", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                Calculator(CAF.sDDOUT, "MIN_AXIS", "Output", False, sMINORAXISRULE)
                AddField(CAF.sDDOUT, "INV_FLAT", esriFieldType.esriFieldTypeDouble, 0, 0, 0)
                Calculator(CAF.sDDOUT, "INV_FLAT", "Output", False, sINVFLATRULE)

                'Add necessary fields to ellipse table
                'Populate add fields
                Dim sSDRULE As String
                If CAF.b1SD = True Then
                    sSDRULE = "1"
                ElseIf CAF.b2SD = True Then
                    sSDRULE = "2"
                ElseIf CAF.b3SD = True Then
                    sSDRULE = "3"
                Else
                    sSDRULE = "1"
                End If
                AddField(CAF.sDDOUT, "E_STDDEV", esriFieldType.esriFieldTypeInteger, 0, 0, 0)
                Calculator(CAF.sDDOUT, "E_STDDEV", sSDRULE, False, "")

                'Add ellipse statistics to summary
                Try
                    pSumFile = pSumFile & CalcStats("Ellipse Major-Axis", CAF.sDDOUT, "MAJ_AXIS")
                Catch ex As Exception
                End Try
                Try
                    pSumFile = pSumFile & CalcStats("Ellipse Inverse Flattening", CAF.sDDOUT, "INV_FLAT")
                Catch ex As Exception
                End Try

                'Add I/O summary
                pSumFile = pSumFile & vbNewLine
                pSumFile = pSumFile & vbNewLine & Space(1) & "I/O SUMMARY"
                pSumFile = pSumFile & vbNewLine & Space(1) & StrDup(81, "*")
                pSumFile = pSumFile & vbNewLine & Space(1) & "INPUT FEATURE LAYER (1)"
                pSumFile = pSumFile & vbNewLine & Space(3) & "Crater points:"
                pSumFile = pSumFile & vbNewLine & Space(4) & CAF.sFLAYER
                pSumFile = pSumFile & vbNewLine
                ' Only the ellipse layer is produced and listed by this method.
                pSumFile = pSumFile & vbNewLine & Space(1) & "OUTPUT FEATURE LAYER (1)"
                pSumFile = pSumFile & vbNewLine & Space(1) & "-ON MAP:"
                pSumFile = pSumFile & vbNewLine & Space(3) & "Ellipse polygons:"
                pSumFile = pSumFile & vbNewLine & Space(4) & CAF.sDDOUT
            End If

            'End program
            pSumFile = pSumFile & SumEndProgram("COMPLETE: Cluster analysis complete.", sDATE, sSTIME)
            ' A normal finish saves the report under the ellipse output name, just as the early
            ' exits do.
            ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
            SaveSummaryReport(CAF.sDDOUT, pSumFile)

            'Exit on error and store summary contents in clipboard
        Catch ex As Exception
            ' This Catch is reached by errors outside the inner traps, for example in the near
            ' analysis, the duplicate check, or the field steps after buffering.
            pSumFile = pSumFile & SumEndProgram("ERROR: Cluster analysis error.", sDATE, sSTIME)
            ProgressDialogDispose(pPDialog, pStepPro, pTrkCan, pPFDFact)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Cluster Analysis Error")
            ' The summary up to the failure is also put on the clipboard, then saved as a report
            ' like the other exits.
            Clipboard.Clear()
            Clipboard.SetText(pSumFile)
            SaveSummaryReport(CAF.sDDOUT, pSumFile)
            Exit Sub
        End Try

    End Sub


End Class
