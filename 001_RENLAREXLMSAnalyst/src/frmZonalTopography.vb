' Computes per-polygon terrain statistics from a DEM raster and stores them in new fields of a
' polygon layer in the ArcMap focus map. The caller sets Application, then calls PopulateControls,
' which fills the zone and DEM lists. Picking a zone fills the ID-field list, and each option
' click enables control groups and calls ValidateForm to turn on Run. cbRun_Click maps the chosen
' names back to layers and a field, then calls ZonalSlopePercent, ZonalSlopeDegree, ZonalAspect
' and ZonalElevation, either one at a time or all in sequence, under a cancellable progress
' dialog. Each of those checks editability with CanEditWOEditSession, recreates its output fields
' through MakeField, runs zonal statistics keyed on the ID field, joins the result table to the
' layer in memory and copies its columns across with a field calculator. All of them read the
' ArcMap document through m_app, and most methods pass caught exceptions to errReport.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports System.Math

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.SpatialAnalyst
Imports ESRI.ArcGIS.SystemUI
#End Region

Public Class frmZonalTopography
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ArcMap application handed in through the Application property. Every layer lookup, table
    ''' window and document reference below is read from it, so it must be set before
    ''' PopulateControls or any button handler runs.
    ''' </summary>
    Private m_app As IApplication

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        'Cancel button click, so close dialog.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists polygon feature layers in lbZones and raster layers in lbDem, then calls ValidateForm.
    ''' It only adds items and never clears them, so calling it twice lists each layer twice.
    ''' lbPolyID stays empty until a zone is picked and lbZones_SelectedIndexChanged fills it.
    ''' </summary>
    Public Sub PopulateControls()
        Try
            'Declare Object variables
            Dim pDataset As IDataset
            Dim pEnumLayer As IEnumLayer
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureLayer As IFeatureLayer
            Dim pLayer As ILayer
            Dim pMxDocument As IMxDocument

            'Instantiate Objects
            pMxDocument = CType(m_app.Document, IMxDocument)
            ' With no UID given and True as the second argument, the enumeration returns every
            ' layer, including those nested in group layers, so nested layers are listed too.
            pEnumLayer = pMxDocument.FocusMap.Layers(, True)
            pLayer = pEnumLayer.Next

            While Not pLayer Is Nothing
                'Step through layers and populate zone theme.
                If TypeOf pLayer Is IFeatureLayer Then
                    ' The layer itself is cast to IDataset; its Category text is what the two
                    ' filters below compare against.
                    pDataset = CType(pLayer, IDataset)
                    pFeatureLayer = CType(pLayer, IFeatureLayer)
                    pFeatureClass = pFeatureLayer.FeatureClass
                    ' A polygon layer is listed unless its dataset category is exactly the text
                    ' "Polygon Feature Class". And evaluates both sides, so the category is read
                    ' for every polygon or non-polygon feature layer alike.
                    If (pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon) And (pDataset.Category <> "Polygon Feature Class") Then
                        ' With an ArcInfo license every remaining polygon layer is offered.
                        ' Without one, only layers whose category is not "SDE Feature Class" are
                        ' offered. The license is queried once for each polygon layer met in the
                        ' loop.
                        If HasArcInfoLicense() Then
                            'Add all types of Polygon Layers to List Box
                            lbZones.Items.Add(pFeatureLayer.Name)
                        Else
                            If pDataset.Category <> "SDE Feature Class" Then 'Don't want to add SDE Polygon Layers for Desktop
                                'Add Personal, File, and ArcInfo WorkSpace Polygon Layers to List Box
                                lbZones.Items.Add(pFeatureLayer.Name)
                            End If
                        End If
                    End If
                ElseIf TypeOf pLayer Is IRasterLayer Then
                    'Step through layers and populate DEM theme.
                    lbDem.Items.Add(pLayer.Name)
                End If
                ' Advancing before the loop test ends the walk once the enumeration returns
                ' Nothing, so an empty map leaves both lists empty.
                pLayer = pEnumLayer.Next
            End While

            ' Run can turn on here only if all three lists already hold items. lbPolyID is
            ' normally still empty at this point, so this call usually leaves Run as it was.
            Call ValidateForm()

            'Garbage cleanup
            ReleaseComObject(pMxDocument)
            ' Only the document is released explicitly; the other references are simply dropped.
            pMxDocument = Nothing
            pEnumLayer = Nothing
            pLayer = Nothing
            pDataset = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Turns on cbRun when a mode is chosen and all three lists hold items. It tests item counts,
    ''' not selections, so Run can be enabled before anything is picked in a list. This method only
    ''' ever sets Enabled to True.
    ''' </summary>
    Private Sub ValidateForm()
        Try
            'Determine whether or not all options are selected, if so activate run button
            If obIndividual.Checked = True Then
                ' Individual mode also needs one of the three analysis types checked. The slope
                ' unit buttons, Percent and Degree, are not part of this test.
                If obSlope.Checked = True Or obAspect.Checked = True Or obElevation.Checked = True Then
                    If lbZones.Items.Count > 0 And lbPolyID.Items.Count > 0 And lbDem.Items.Count > 0 Then
                        cbRun.Enabled = True
                    End If
                End If
            ElseIf obBatch.Checked = True Then
                ' Batch mode runs every analysis, so no type button is required here.
                If lbZones.Items.Count > 0 And lbPolyID.Items.Count > 0 And lbDem.Items.Count > 0 Then
                    cbRun.Enabled = True
                End If
            End If
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Maps the selected list texts back to the zone layer, its ID field and the DEM layer, then
    ''' runs the chosen analyses while a step progress dialog tracks them. Matching is by display
    ''' name and the loops never exit early, so when names repeat, the last matching layer or field
    ''' in enumeration order is the one used.
    ''' </summary>
    Private Sub cbRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRun.Click
        Try
            'sets booleans, objects, and variables for analysis
            Dim boolContinue As Boolean
            Dim CurrentTime As Double
            Dim Delay As Double
            Dim mouseCursor As IMouseCursor
            Dim pEnumLayer As IEnumLayer
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureLayer As IFeatureLayer
            Dim pField As IField
            Dim pLayer As ILayer
            Dim pMxDocument As IMxDocument
            Dim pProgressDialog2 As IProgressDialog2
            Dim pProgressDialogFactory As IProgressDialogFactory
            Dim pRasterLayer As IRasterLayer
            Dim pStepProgressor As IStepProgressor
            Dim pTrackCancel As ITrackCancel
            Dim pZoneFeatureLayer As IFeatureLayer
            Dim Verbose As Boolean


            'Begin Enabling
            Me.Close()

            'creating object for loop and assigning values to variables
            pMxDocument = CType(m_app.Document, IMxDocument)
            pEnumLayer = pMxDocument.FocusMap.Layers(, True)
            pLayer = pEnumLayer.Next

            While Not pLayer Is Nothing
                'Look through all layers and assign specific layers to variables
                If TypeOf pLayer Is IFeatureLayer Then
                    pFeatureLayer = pLayer
                    pFeatureClass = pFeatureLayer.FeatureClass
                    If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        ' If no polygon layer's name equals the selected zone text,
                        ' pZoneFeatureLayer and pField stay Nothing and are passed on as they are.
                        ' Each zonal method then raises on its first use of the layer, and that
                        ' exception goes to errReport.
                        If pFeatureLayer.Name = lbZones.Text Then
                            pZoneFeatureLayer = pLayer
                            Dim pFields As IFields
                            pFields = pFeatureClass.Fields
                            Dim value As Long
                            For value = 0 To pFields.FieldCount - 1
                                ' In esriFieldType order, the types below Date are SmallInteger,
                                ' Integer, Single, Double and String. Every field lbPolyID can
                                ' offer (small integer, integer or string) therefore passes this
                                ' filter.
                                If pFields.Field(value).Type < esriFieldType.esriFieldTypeDate Then
                                    If pFields.Field(value).Name = lbPolyID.Text Then
                                        pField = pFields.Field(value)
                                    End If
                                End If
                            Next
                            pFields = Nothing
                            ' Assigning Nothing to a Long only resets it to 0.
                            value = Nothing
                        End If
                    End If
                ElseIf TypeOf pLayer Is IRasterLayer Then
                    ' Raster layers are matched by name alone. The chosen DEM is passed to the
                    ' zonal methods as a layer, and each one reads its Raster itself.
                    If pLayer.Name = lbDem.Text Then
                        pRasterLayer = pLayer
                    End If
                End If
                pLayer = pEnumLayer.Next
            End While

            ' Verbose is passed to every analysis. When it is False, existing output fields are
            ' dropped and rewritten without asking.
            Verbose = obVerbose.Checked

            'Setting up the Progress Dialog
            pTrackCancel = New CancelTracker
            pProgressDialogFactory = New ProgressDialogFactory
            ' Application here is this form's IApplication property, not the Windows Forms
            ' Application class, so the dialog is parented to the ArcMap window and the status bar
            ' used below is ArcMap's.
            pProgressDialog2 = pProgressDialogFactory.Create(pTrackCancel, Application.hWnd)
            pProgressDialog2.CancelEnabled = True
            pProgressDialog2.Description = "Calculating Zonal Topography..."
            pProgressDialog2.Title = "Zonal Topography"
            pProgressDialog2.Animation = esriProgressAnimationTypes.esriProgressSpiral
            pStepProgressor = pProgressDialog2
            pStepProgressor.MinRange = 0
            ' MaxRange 3 is only a starting value. Each branch below resets it to match the number
            ' of Step calls it makes: 1 for a single analysis or 4 for the batch.
            pStepProgressor.MaxRange = 3
            pStepProgressor.StepValue = 1
            boolContinue = True

            'Display the cursor
            Application.StatusBar.Message(0) = "Calculating Zonal Topography..."
            mouseCursor = New MouseCursor
            ' The cursor is switched here for the whole run and set back to 1 after the progress
            ' dialog is hidden.
            mouseCursor.SetCursor(2)

            'Conditional statement that determines what kind of analysis is being run with the specified parameters
            If obIndividual.Checked = True Then 'individual calculation selected
                If obSlope.Checked = True Then 'Zonal slope selected
                    ' Slope runs only when Percent or Degree is also checked. With neither
                    ' checked, this branch makes no call.
                    If obPercent.Checked = True Then 'percent slope selected
                        pStepProgressor.MaxRange = 1
                        pStepProgressor.Message = "Calculating Zonal Percent Slope..."
                        Call ZonalSlopePercent(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                        pStepProgressor.Step()
                    ElseIf obDegree.Checked = True Then 'degree slope selected
                        pStepProgressor.MaxRange = 1
                        pStepProgressor.Message = "Calculating Zonal Degree Slope..."
                        Call ZonalSlopeDegree(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                        pStepProgressor.Step()
                    End If
                ElseIf obAspect.Checked = True Then 'Zonal aspect selected
                    pStepProgressor.MaxRange = 1
                    pStepProgressor.Message = "Calculating Zonal Aspect..."
                    Call ZonalAspect(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                    pStepProgressor.Step()
                ElseIf obElevation.Checked = True Then 'Zonal elevation selected
                    pStepProgressor.MaxRange = 1
                    pStepProgressor.Message = "Calculating Zonal Elevation..."
                    Call ZonalElevation(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                    pStepProgressor.Step()
                End If
            ElseIf obBatch.Checked = True Then 'batch calculation selected
                ' Batch runs all four analyses in a fixed order: percent slope, degree slope,
                ' aspect, then elevation. With MaxRange 4, each Step advances the bar a quarter.
                pStepProgressor.MaxRange = 4
                pStepProgressor.Message = "Calculating Zonal Percent Slope..."
                Call ZonalSlopePercent(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                pStepProgressor.Step()

                ' Cancel is polled after each finished analysis. For example, pressing Cancel
                ' during degree slope lets that analysis finish, then aspect and elevation are
                ' skipped and boolContinue stays False.
                boolContinue = pTrackCancel.Continue
                If boolContinue = True Then 'Check for cancel
                    pStepProgressor.Message = "Calculating Zonal Degree Slope..."
                    Call ZonalSlopeDegree(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                    pStepProgressor.Step()
                    boolContinue = pTrackCancel.Continue
                    If boolContinue = True Then 'Check for cancel
                        pStepProgressor.Message = "Calculating Zonal Aspect..."
                        Call ZonalAspect(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                        pStepProgressor.Step()
                        boolContinue = pTrackCancel.Continue
                        If boolContinue = True Then 'Check for cancel
                            pStepProgressor.Message = "Calculating Zonal Elevation..."
                            Call ZonalElevation(pZoneFeatureLayer, pField, pRasterLayer, Verbose)
                            pStepProgressor.Step()
                        End If
                    End If
                End If
            End If

            ' In individual mode boolContinue is never re-read, so that path always ends with
            ' "Success!".
            If boolContinue = True Then
                pStepProgressor.Message = "Success!"
            Else
                pStepProgressor.Message = "Calculation Canceled"
            End If

            ' Keeps the final message on screen for about three seconds, polling every 100 ms.
            ' DateAndTime.Timer counts seconds since midnight, so the second condition ends the
            ' wait if midnight passes. Started at 86399.5, the target is 86402.5; once Timer
            ' restarts near 0, it is below CurrentTime and the loop exits.
            CurrentTime = DateAndTime.Timer
            Delay = CurrentTime + 3
            Do
                System.Threading.Thread.Sleep(100)
            Loop While DateAndTime.Timer < Delay And DateAndTime.Timer >= CurrentTime

            'Release of the stepProgressor, progress dialog, and ESRI cancel tracker
            pStepProgressor.Hide()
            pProgressDialog2.HideDialog()
            pTrackCancel = Nothing
            pStepProgressor = Nothing
            pProgressDialog2 = Nothing

            mouseCursor.SetCursor(1)

            'garbage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pEnumLayer = Nothing
            pLayer = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pRasterLayer = Nothing
            pZoneFeatureLayer = Nothing
            pField = Nothing

            'telling the system that the analysis is no longer being
            Verbose = False
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Rechecks Run whenever the DEM selection changes.
    ''' </summary>
    Private Sub lbDem_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbDem.SelectedIndexChanged
        Try
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Rechecks Run whenever the ID field selection changes.
    ''' </summary>
    Private Sub lbPolyID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPolyID.SelectedIndexChanged
        Try
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Refills lbPolyID with the SmallInteger, Integer and String fields of the polygon layer whose
    ''' name matches the selected zone. The list is cleared first, so fields from a previously
    ''' chosen zone never remain. If several polygon layers share that name, the fields of each are
    ''' appended.
    ''' </summary>
    Private Sub lbZones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbZones.SelectedIndexChanged
        Try
            'When zone theme is selected, all integer and text fields from the zone theme layer are placed into the polyID theme
            'declared variables
            Dim pEnumLayer As IEnumLayer
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureLayer As IFeatureLayer
            Dim pLayer As ILayer
            Dim pMxDocument As IMxDocument

            lbPolyID.Items.Clear()

            'worker variable
            Dim value As Long

            'instantiate variables
            pMxDocument = CType(m_app.Document, IMxDocument)
            pEnumLayer = pMxDocument.FocusMap.Layers(, True)
            ' When the zone list is empty, the enumeration is skipped and lbPolyID stays cleared.
            If lbZones.Items.Count > 0 Then
                pLayer = pEnumLayer.Next
                While Not pLayer Is Nothing
                    'look at all layers and polygon layers
                    If TypeOf pLayer Is IFeatureLayer Then
                        pFeatureLayer = pLayer
                        pFeatureClass = pFeatureLayer.FeatureClass
                        ' Only polygon layers are compared by name, so a point or line layer with
                        ' the same name as a zone adds no fields.
                        If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                            'for the selected zone theme from the drop down box
                            If lbZones.Text = pFeatureLayer.Name Then
                                Dim pFields As IFields
                                pFields = pFeatureClass.Fields
                                For value = 0 To pFields.FieldCount - 1
                                    'for all integer and text fields
                                    If pFields.Field(value).Type = esriFieldType.esriFieldTypeInteger Or pFields.Field(value).Type = esriFieldType.esriFieldTypeSmallInteger Or pFields.Field(value).Type = esriFieldType.esriFieldTypeString Then
                                        'placing in polyID theme
                                        lbPolyID.Items.Add(pFields.Field(value).Name)
                                    End If
                                Next
                                pFields = Nothing
                                value = Nothing
                            End If
                        End If
                    End If
                    pLayer = pEnumLayer.Next
                End While
            End If
            ' Run is rechecked after the field list changes, because the lbPolyID item count is
            ' one of ValidateForm's conditions.
            Call ValidateForm()

            'garbage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pEnumLayer = Nothing
            pLayer = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Aspect has no unit choice, so the Percent and Degree buttons are switched off while the
    ''' theme lists are switched on.
    ''' </summary>
    Private Sub obAspect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles obAspect.Click
        Try
            'clicking aspect radio button makes the themes groupbox enabled and the slope percent and degree disabled

            Call EnableAttributes()
            Call DisableSlopeType()
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Called when Individual mode is chosen, so that one analysis type can be picked.
    ''' </summary>
    Private Sub EnableType()
        'enables the type groupbox and all of its radio buttons
        Try
            frameType.Enabled = True
            obElevation.Enabled = True
            obSlope.Enabled = True
            obAspect.Enabled = True
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Called by every type button and by Batch, so the zone, ID and DEM lists become usable once a
    ''' mode or type is chosen.
    ''' </summary>
    Private Sub EnableAttributes()
        'enabling all aspects of the theme group box and all associated labels and list boxes
        Try
            frameAttributes.Enabled = True
            lblZones.Enabled = True
            lblPolyID.Enabled = True
            lblDem.Enabled = True
            lbZones.Enabled = True
            lbPolyID.Enabled = True
            lbDem.Enabled = True
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Batch ignores the type and unit buttons, so all of them are switched off together. Their
    ''' Checked states are kept, but cbRun_Click reads them only in Individual mode.
    ''' </summary>
    Private Sub DisableType()
        'disabling the type group box and all of the type radio buttons
        Try
            frameType.Enabled = False
            obElevation.Enabled = False
            obSlope.Enabled = False
            obAspect.Enabled = False

            Call DisableSlopeType()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Only obSlope_Click calls this, since slope is the one analysis with a unit choice.
    ''' </summary>
    Private Sub EnableSlopeType()
        'enabling both slope type radio buttons
        Try
            obPercent.Enabled = True
            obDegree.Enabled = True
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    Private Sub DisableSlopeType()
        'disabling both slope type radio buttons
        Try
            obPercent.Enabled = False
            obDegree.Enabled = False
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' The order matters for the Run button: the controls are set first, and then ValidateForm sees
    ''' Batch checked and needs only the three list counts.
    ''' </summary>
    Private Sub obBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles obBatch.Click
        Try
            'disbales the type groupbox and enables the themes for batch calculation
            Call DisableType()
            Call EnableAttributes()
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    Private Sub obElevation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles obElevation.Click
        Try
            'disables the slope percent and degree and enables the themes
            Call EnableAttributes()
            Call DisableSlopeType()
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Only the type frame is switched on here. The theme lists stay as they were until a type
    ''' button is clicked.
    ''' </summary>
    Private Sub obIndividual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles obIndividual.Click
        Try
            'enables the analysis type groupbox
            Call EnableType()
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Slope is the only type whose unit buttons are enabled; every other type, and Batch, disables
    ''' them.
    ''' </summary>
    Private Sub obSlope_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles obSlope.Click
        Try
            'enables the attributes groupbox and the slope type groupbox
            Call EnableAttributes()
            Call EnableSlopeType()
            Call ValidateForm()
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

#Region "Passed Parameters"
    ''' <summary>
    ''' Must be set before PopulateControls or any Run, since every document lookup goes through
    ''' m_app. cbRun_Click also uses this property for the window handle and status bar.
    ''' </summary>
    Public Property Application() As IApplication
        Get
            Try
                'gets and sets the application from LMS Analyst
                Return m_app
            Catch ex As Exception
                errReport.Ex = ex
            End Try
        End Get
        Set(ByVal value As IApplication)
            Try
                m_app = value
            Catch ex As Exception
                errReport.Ex = ex
            End Try
        End Set
    End Property
#End Region

#Region "Shared Code"
    ''' <summary>
    ''' Asks the license info object whether the ArcInfo product code is licensed. If that throws,
    ''' the exception goes to errReport and the function returns its default, False, so
    ''' PopulateControls then leaves out SDE polygon layers.
    ''' </summary>
    Private Function HasArcInfoLicense() As Boolean
        'function that checks to see if the user can use ArcInfo workspaces
        Try
            'Checks for ArcInfo License
            Dim pLicInfo As IESRILicenseInfo
            pLicInfo = New ESRILicenseInfo
            'Check for ArcInfo License
            HasArcInfoLicense = pLicInfo.IsLicensed(esriProductCode.esriProductCodeArcInfo)
            pLicInfo = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Function
#End Region

#Region "Zonal Topo Statistics"
    ''' <summary>
    ''' Writes the mean, maximum and minimum DEM value of each zone into ELEV_MEAN, ELEV_MAX and
    ''' ELEV_MIN. Zone statistics come from the raster zonal operator keyed on pField. The result
    ''' table is joined to the layer in memory, three calculator passes copy its MEAN, MAX and MIN
    ''' columns into the new fields, and the join is then removed. A Nothing layer or field raises
    ''' inside the Try and ends the method through errReport.
    ''' </summary>
    Public Sub ZonalElevation(ByRef pFeatureLayer As IFeatureLayer, ByRef pField As IField, ByRef pRasterLayer As IRasterLayer, ByVal Verbose As Boolean)
        Try
            'declaration of the varibales for the zonal elevation sub
            Dim pCalculator As ICalculator
            Dim pCursor As ICursor
            Dim pDataset As IDataset
            Dim pGeoDataset As IGeoDataset
            Dim pDisplayTable As IDisplayTable
            Dim pDisplayRelClass As IDisplayRelationshipClass
            Dim pFeatureClassDescriptor As IFeatureClassDescriptor
            Dim pFeatureClass As IFeatureClass
            Dim pGeoDataset2 As IGeoDataset
            Dim pMap As IMap
            Dim pNewRelClassFact As IMemoryRelationshipClassFactory
            Dim pMxDocument As IMxDocument
            Dim pRelClass As IRelationshipClass
            Dim pStandAloneTable As IStandaloneTable
            Dim pTable As ITable
            Dim pTableWindow As ITableWindow
            Dim pZonalStatsTable As ITable
            Dim pZonalOp As IZonalOp
            Dim strJoinTab As String

            pMxDocument = CType(m_app.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            ' Fields are added and values written with no edit session open, so a layer that needs
            ' one is refused with a message before anything changes.
            If Not CanEditWOEditSession(pFeatureLayer.FeatureClass) Then
                MsgBox(pFeatureLayer.Name & " cannot be edited outside of an edit session. Check permissions.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            pTable = pFeatureLayer.FeatureClass
            'check to see if elevation information exisits, removes if it exists
            If (pTable.FindField("ELEV_MEAN") <> -1 Or pTable.FindField("ELEV_MAX") <> -1 Or pTable.FindField("ELEV_MIN") <> -1) And Verbose = True Then
                If MsgBox("Elevation field(s) exist, overwrite?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            End If
            ' Each output field is dropped and recreated, so earlier values are discarded and the
            ' field is always a nullable Double from MakeField. A missing field is simply created.
            If pTable.FindField("ELEV_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("ELEV_MEAN")))
            End If
            pTable.AddField(MakeField("ELEV_MEAN"))
            If pTable.FindField("ELEV_MAX") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("ELEV_MAX")))
            End If
            pTable.AddField(MakeField("ELEV_MAX"))
            If pTable.FindField("ELEV_MIN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("ELEV_MIN")))
            End If
            pTable.AddField(MakeField("ELEV_MIN"))
            'create feature class descriptor for next step...must be polygon and use Item value as the zone field
            pGeoDataset = pFeatureLayer.FeatureClass
            pFeatureClassDescriptor = New FeatureClassDescriptor
            pFeatureClassDescriptor.Create(pGeoDataset, Nothing, pField.Name)
            pGeoDataset = CType(pFeatureClassDescriptor, IGeoDataset)

            'reset appropriate field names based on zonal operation
            pGeoDataset2 = CType(pRasterLayer.Raster, IGeoDataset)
            pZonalOp = New RasterZonalOp
            ' True makes the zonal operator ignore NoData cells, so a zone lying partly outside
            ' the DEM is summarized from the cells it does cover.
            pZonalStatsTable = pZonalOp.ZonalStatisticsAsTable(pGeoDataset, pGeoDataset2, True)
            ' The second field of the statistics table serves as its join key and is matched
            ' against pField in the relationship below.
            strJoinTab = pZonalStatsTable.Fields.Field(1).Name
            pTableWindow = New TableWindow
            pTableWindow.Table = pZonalStatsTable
            pTableWindow.Application = m_app


            ' The standalone table supplies the Name that the calculator expressions use to reach
            ' the joined statistics columns.
            pStandAloneTable = New StandaloneTable
            pStandAloneTable.Table = pZonalStatsTable

            pDataset = CType(pFeatureLayer.FeatureClass, IDataset)
            pDisplayTable = CType(pFeatureLayer, IDisplayTable)
            pFeatureClass = pDisplayTable.DisplayTable
            'join to zonal stats to editable layer
            pNewRelClassFact = New MemoryRelationshipClassFactory
            ' An in-memory one-to-one relationship from statistics rows to features. Displaying it
            ' with a left outer join keeps every feature in the layer's display table, whether or
            ' not it has a statistics row.
            pRelClass = pNewRelClassFact.Open("TabletoLayer", pZonalStatsTable, strJoinTab, pTable, pField.Name, "forward", "backward", esriRelCardinality.esriRelCardinalityOneToOne)
            pDisplayRelClass = CType(pFeatureLayer, IDisplayRelationshipClass)
            pDisplayRelClass.DisplayRelationshipClass(pRelClass, esriJoinType.esriLeftOuterJoin)
            'populate fields with data from joined table
            pCalculator = New Calculator
            ' Each pass walks the joined display table. The target is qualified with the feature
            ' class name because joined fields are named table.field, and the source is the
            ' statistics table's MEAN column.
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                ' With the prompt off, evaluation errors are not shown to the user in a dialog
                ' during the pass.
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MEAN" & "]"
                .Field = pDataset.Name & "." & "ELEV_MEAN"
            End With
            pCalculator.Calculate()
            'populate fields with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MAX" & "]"
                .Field = pDataset.Name & "." & "ELEV_MAX"
            End With
            pCalculator.Calculate()
            'populate fields with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MIN" & "]"
                .Field = pDataset.Name & "." & "ELEV_MIN"
            End With
            pCalculator.Calculate()
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            'drop relate
            pDisplayRelClass.DisplayRelationshipClass(Nothing, esriJoinType.esriLeftInnerJoin)

            'gargage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pMap = Nothing
            pTable = Nothing
            pGeoDataset = Nothing
            strJoinTab = Nothing
            pFeatureClassDescriptor = Nothing
            pGeoDataset2 = Nothing
            pZonalOp = Nothing
            pZonalStatsTable = Nothing
            ReleaseComObject(pTableWindow)
            pTableWindow = Nothing
            pStandAloneTable = Nothing
            pDataset = Nothing
            pDisplayTable = Nothing
            pFeatureClass = Nothing
            pNewRelClassFact = Nothing
            pRelClass = Nothing
            pDisplayRelClass = Nothing
            pCalculator = Nothing
            pCursor = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same join-and-calculate flow as ZonalElevation, but the statistics are taken
    ''' from a percent-rise slope surface derived from the DEM. The results go into SLP_P_MEAN,
    ''' SLP_P_MAX and SLP_P_MIN. Percent rise is 100 times rise over run, so a 45 degree slope reads
    ''' 100.
    ''' </summary>
    Public Sub ZonalSlopePercent(ByVal pFeatureLayer As IFeatureLayer, ByVal pField As IField, ByVal pRasterLayer As IRasterLayer, ByVal Verbose As Boolean)
        Try
            'declaration of the variables used in the file
            Dim pCalculator As ICalculator
            Dim pCursor As ICursor
            Dim pDataset As IDataset
            Dim pDisplayTable As IDisplayTable
            Dim pDisplayRelClass As IDisplayRelationshipClass
            Dim pFeatureClassDescriptor As IFeatureClassDescriptor
            Dim pFeatureClass As IFeatureClass
            Dim pGeoDataset2 As IGeoDataset
            Dim pGeoDataset As IGeoDataset
            Dim pMap As IMap
            Dim pNewRelClassFact As IMemoryRelationshipClassFactory
            Dim pMxDocument As IMxDocument
            Dim pRaster As IRaster
            Dim pRelClass As IRelationshipClass
            Dim pSlopeRaster As IRaster
            Dim pStandAloneTable As IStandaloneTable
            Dim pSurfaceOp As ISurfaceOp
            Dim pTable As ITable
            Dim pTableWindow As ITableWindow
            Dim pZonalStatsTable As ITable
            Dim pZonalOp As IZonalOp
            Dim strJoinTab As String

            pMxDocument = CType(m_app.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            ' Refusal happens before any field is touched, so a layer that needs an edit session
            ' keeps its existing slope fields unchanged.
            If Not CanEditWOEditSession(pFeatureLayer.FeatureClass) Then
                MsgBox(pFeatureLayer.Name & " cannot be edited outside of an edit session. Check permissions.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            pTable = pFeatureLayer.FeatureClass
            'checks to see if fields exist, if they do asks to remove them
            If (pTable.FindField("SLP_P_MEAN") <> -1 Or pTable.FindField("SLP_P_MAX") <> -1 Or pTable.FindField("SLP_P_MIN") <> -1) And Verbose = True Then
                If MsgBox("Percent Slope field(s) exist, overwrite?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            End If
            If pTable.FindField("SLP_P_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_P_MEAN")))
            End If
            pTable.AddField(MakeField("SLP_P_MEAN"))
            If pTable.FindField("SLP_P_MAX") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_P_MAX")))
            End If
            pTable.AddField(MakeField("SLP_P_MAX"))
            If pTable.FindField("SLP_P_MIN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_P_MIN")))
            End If
            pTable.AddField(MakeField("SLP_P_MIN"))
            pRaster = pRasterLayer.Raster

            'percent slope on raster
            pSurfaceOp = New RasterSurfaceOp
            ' The slope surface is computed from the DEM's cells. A cell rising 5 m over a 100 m
            ' run gives 5.
            pSlopeRaster = pSurfaceOp.Slope(pRaster, esriGeoAnalysisSlopeEnum.esriGeoAnalysisSlopePercentrise)
            pGeoDataset2 = pSlopeRaster
            'create feature class descriptor for next step...must be polygon and use Item value as the zone field
            pGeoDataset = pFeatureLayer.FeatureClass
            pFeatureClassDescriptor = New FeatureClassDescriptor
            pFeatureClassDescriptor.Create(pGeoDataset, Nothing, pField.Name)
            pGeoDataset = CType(pFeatureClassDescriptor, IGeoDataset)
            pZonalOp = New RasterZonalOp
            ' The value raster here is the slope surface, not the DEM, so the MEAN, MAX and MIN
            ' columns copied below hold slope values.
            pZonalStatsTable = pZonalOp.ZonalStatisticsAsTable(pGeoDataset, pGeoDataset2, True)
            strJoinTab = pZonalStatsTable.Fields.Field(1).Name
            pTableWindow = New TableWindow
            pTableWindow.Table = pZonalStatsTable
            pTableWindow.Application = m_app


            pStandAloneTable = New StandaloneTable
            pStandAloneTable.Table = pZonalStatsTable

            pDataset = CType(pFeatureLayer.FeatureClass, IDataset)
            pDisplayTable = CType(pFeatureLayer, IDisplayTable)
            pFeatureClass = pDisplayTable.DisplayTable
            'join to zonal stats to editable layer
            pNewRelClassFact = New MemoryRelationshipClassFactory
            ' Same one-to-one join as in ZonalElevation: the second statistics field is matched to
            ' the chosen ID field on the polygon table.
            pRelClass = pNewRelClassFact.Open("TabletoLayer", pZonalStatsTable, strJoinTab, pTable, pField.Name, "forward", "backward", esriRelCardinality.esriRelCardinalityOneToOne)
            pDisplayRelClass = CType(pFeatureLayer, IDisplayRelationshipClass)
            pDisplayRelClass.DisplayRelationshipClass(pRelClass, esriJoinType.esriLeftOuterJoin)
            'populate mean field with data from joined table
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MEAN" & "]"
                ' The feature class name prefix is needed while the join is active, because the
                ' layer's fields are then named table.field.
                .Field = pDataset.Name & "." & "SLP_P_MEAN"
            End With
            pCalculator.Calculate()
            'populate max field with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MAX" & "]"
                .Field = pDataset.Name & "." & "SLP_P_MAX"
            End With
            pCalculator.Calculate()
            'populate min field with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MIN" & "]"
                .Field = pDataset.Name & "." & "SLP_P_MIN"
            End With
            pCalculator.Calculate()
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            'drop relate
            pDisplayRelClass.DisplayRelationshipClass(Nothing, esriJoinType.esriLeftOuterJoin)

            'garbage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pMap = Nothing
            pTable = Nothing
            pGeoDataset = Nothing
            strJoinTab = Nothing
            pFeatureClassDescriptor = Nothing
            pGeoDataset2 = Nothing
            pRaster = Nothing
            pSlopeRaster = Nothing
            pSurfaceOp = Nothing
            pZonalOp = Nothing
            pZonalStatsTable = Nothing
            ReleaseComObject(pTableWindow)
            pTableWindow = Nothing
            pStandAloneTable = Nothing
            pDataset = Nothing
            pDisplayTable = Nothing
            pFeatureClass = Nothing
            pNewRelClassFact = Nothing
            pRelClass = Nothing
            pDisplayRelClass = Nothing
            pCalculator = Nothing
            pCursor = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ZonalSlopePercent, but the slope surface is in degrees from 0 to 90, and the
    ''' results go into SLP_D_MEAN, SLP_D_MAX and SLP_D_MIN. A cell with a percent rise of 100 reads
    ''' 45 here.
    ''' </summary>
    Public Sub ZonalSlopeDegree(ByVal pFeatureLayer As IFeatureLayer, ByVal pField As IField, ByVal pRasterLayer As IRasterLayer, ByVal Verbose As Boolean)
        Try
            'declaration of the variables used in the file
            Dim pCalculator As ICalculator
            Dim pCursor As ICursor
            Dim pDataset As IDataset
            Dim pDisplayTable As IDisplayTable
            Dim pDisplayRelClass As IDisplayRelationshipClass
            Dim pFeatureClassDescriptor As IFeatureClassDescriptor
            Dim pFeatureClass As IFeatureClass
            Dim pGeoDataset2 As IGeoDataset
            Dim pGeoDataset As IGeoDataset
            Dim pMap As IMap
            Dim pNewRelClassFact As IMemoryRelationshipClassFactory
            Dim pMxDocument As IMxDocument
            Dim pRaster As IRaster
            Dim pRelClass As IRelationshipClass
            Dim pSlopeRaster As IRaster
            Dim pStandAloneTable As IStandaloneTable
            Dim pSurfaceOp As ISurfaceOp
            Dim pTable As ITable
            Dim pTableWindow As ITableWindow
            Dim pZonalStatsTable As ITable
            Dim pZonalOp As IZonalOp
            Dim strJoinTab As String

            pMxDocument = CType(m_app.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            If Not CanEditWOEditSession(pFeatureLayer.FeatureClass) Then
                MsgBox(pFeatureLayer.Name & " cannot be edited outside of an edit session. Check permissions.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            pTable = pFeatureLayer.FeatureClass
            'checks to see if fields exist, if they do asks to remove them
            If (pTable.FindField("SLP_D_MEAN") <> -1 Or pTable.FindField("SLP_D_MAX") <> -1 Or pTable.FindField("SLP_D_MIN") <> -1) And Verbose = True Then
                If MsgBox("Degrees Slope field(s) exist, overwrite?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            End If
            If pTable.FindField("SLP_D_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_D_MEAN")))
            End If
            pTable.AddField(MakeField("SLP_D_MEAN"))
            If pTable.FindField("SLP_D_MAX") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_D_MAX")))
            End If
            pTable.AddField(MakeField("SLP_D_MAX"))
            If pTable.FindField("SLP_D_MIN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SLP_D_MIN")))
            End If
            pTable.AddField(MakeField("SLP_D_MIN"))
            pRaster = pRasterLayer.Raster

            'slope in degrees on DEM
            pSurfaceOp = New RasterSurfaceOp
            ' Degrees are derived from the same DEM cells as the percent run, so both slope
            ' results describe the same surface in different units.
            pSlopeRaster = pSurfaceOp.Slope(pRaster, esriGeoAnalysisSlopeEnum.esriGeoAnalysisSlopeDegrees)
            pGeoDataset2 = pSlopeRaster
            'create feature class descriptor for next step...must be polygon and use Item value as the zone field
            pGeoDataset = pFeatureLayer.FeatureClass
            pFeatureClassDescriptor = New FeatureClassDescriptor
            pFeatureClassDescriptor.Create(pGeoDataset, Nothing, pField.Name)
            pGeoDataset = CType(pFeatureClassDescriptor, IGeoDataset)
            pZonalOp = New RasterZonalOp
            ' NoData cells are ignored as before, so a zone with no valid slope cells gets no
            ' statistics row and is left unmatched by the join below.
            pZonalStatsTable = pZonalOp.ZonalStatisticsAsTable(pGeoDataset, pGeoDataset2, True)
            strJoinTab = pZonalStatsTable.Fields.Field(1).Name
            pTableWindow = New TableWindow
            pTableWindow.Table = pZonalStatsTable
            pTableWindow.Application = m_app


            pStandAloneTable = New StandaloneTable
            pStandAloneTable.Table = pZonalStatsTable

            pDataset = CType(pFeatureLayer.FeatureClass, IDataset)
            pDisplayTable = CType(pFeatureLayer, IDisplayTable)
            pFeatureClass = pDisplayTable.DisplayTable
            'join to zonal stats to editable layer
            pNewRelClassFact = New MemoryRelationshipClassFactory
            ' The relationship is rebuilt for this run; nothing from an earlier analysis's join is
            ' reused.
            pRelClass = pNewRelClassFact.Open("TabletoLayer", pZonalStatsTable, strJoinTab, pTable, pField.Name, "forward", "backward", esriRelCardinality.esriRelCardinalityOneToOne)
            pDisplayRelClass = CType(pFeatureLayer, IDisplayRelationshipClass)
            pDisplayRelClass.DisplayRelationshipClass(pRelClass, esriJoinType.esriLeftOuterJoin)
            'populate mean field with data from joined table
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MEAN" & "]"
                .Field = pDataset.Name & "." & "SLP_D_MEAN"
            End With
            pCalculator.Calculate()
            'populate max field with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MAX" & "]"
                .Field = pDataset.Name & "." & "SLP_D_MAX"
            End With
            pCalculator.Calculate()
            'populate min field with data from joined table
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MIN" & "]"
                .Field = pDataset.Name & "." & "SLP_D_MIN"
            End With
            pCalculator.Calculate()
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            'drop relate
            pDisplayRelClass.DisplayRelationshipClass(Nothing, esriJoinType.esriLeftInnerJoin)

            'garbage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pMap = Nothing
            pTable = Nothing
            pGeoDataset = Nothing
            strJoinTab = Nothing
            pFeatureClassDescriptor = Nothing
            pGeoDataset2 = Nothing
            pRaster = Nothing
            pSlopeRaster = Nothing
            pSurfaceOp = Nothing
            pZonalOp = Nothing
            pZonalStatsTable = Nothing
            ReleaseComObject(pTableWindow)
            pTableWindow = Nothing
            pStandAloneTable = Nothing
            pDataset = Nothing
            pDisplayTable = Nothing
            pFeatureClass = Nothing
            pNewRelClassFact = Nothing
            pRelClass = Nothing
            pDisplayRelClass = Nothing
            pCalculator = Nothing
            pCursor = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the average direction the slopes face in each zone, in degrees, into ASP_MEAN. Aspect
    ''' is split into sine and cosine rasters. The zone mean of each is copied into the scratch
    ''' fields SIN_MEAN and COS_MEAN through two separate joins, a calculator script turns the pair
    ''' back into an angle, and the scratch fields are then deleted.
    ''' </summary>
    Public Sub ZonalAspect(ByRef pFeatureLayer As IFeatureLayer, ByRef pField As IField, ByRef pRasterLayer As IRasterLayer, ByVal Verbose As Boolean)
        Try
            'decalaration of the variables used in the file
            Dim pAspectRaster As IRaster
            Dim pCalculator As ICalculator
            Dim pCosineDataset As IGeoDataset
            Dim pCosineRaster As IRaster
            Dim pCosStandAloneTable As IStandaloneTable
            Dim pCosTableWindow As ITableWindow
            Dim pCosTable As ITable
            Dim pCursor As ICursor
            Dim pDataset As IDataset
            Dim pRaster As IRaster
            Dim pDisplayTable As IDisplayTable
            Dim pDisplayRelClass As IDisplayRelationshipClass
            Dim pFeatureClassDescriptor As IFeatureClassDescriptor
            Dim pFeatureClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pMap As IMap
            Dim pMapAlgebraOp As IMapAlgebraOp
            Dim strAlgebraExpression As String
            Dim pNewRelClassFact As IMemoryRelationshipClassFactory
            Dim pMxDocument As IMxDocument
            Dim pRelClass As IRelationshipClass
            Dim pSineDataset As IGeoDataset
            Dim pSineRaster As IRaster
            Dim pStandAloneTable As IStandaloneTable
            Dim pTableWindow As ITableWindow
            Dim pSineTable As ITable
            Dim pSurfaceOp As ISurfaceOp
            Dim pTable As ITable
            Dim pZonalOp As IZonalOp
            Dim strJoinTab As String

            pMxDocument = CType(m_app.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            If Not CanEditWOEditSession(pFeatureLayer.FeatureClass) Then
                MsgBox(pFeatureLayer.Name & " cannot be edited outside of an edit session. Check permissions.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            pTable = pFeatureLayer.FeatureClass
            'check to see if aspect information exisits, remove if so
            If (pTable.FindField("ASP_MEAN") <> -1) And Verbose = True Then
                If MsgBox("Aspect field(s) exist, overwrite?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            End If
            If pTable.FindField("ASP_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("ASP_MEAN")))
            End If
            pTable.AddField(MakeField("ASP_MEAN"))
            If pTable.FindField("SIN_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SIN_MEAN")))
            End If
            ' SIN_MEAN and COS_MEAN hold the zone means only until ASP_MEAN is derived from them,
            ' and they are removed at the end.
            pTable.AddField(MakeField("SIN_MEAN"))
            If pTable.FindField("COS_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("COS_MEAN")))
            End If
            pTable.AddField(MakeField("COS_MEAN"))

            'calculate aspect assign to raster
            pRaster = pRasterLayer.Raster
            pSurfaceOp = New RasterSurfaceOp
            pAspectRaster = pSurfaceOp.Aspect(pRaster)

            'find sin and cosine raster for mean of aspect calculation
            pMapAlgebraOp = New RasterMapAlgebraOp
            ' BindRaster makes the aspect raster available to the algebra expressions below under
            ' the name ASP.
            pMapAlgebraOp.BindRaster(pAspectRaster, "ASP")
            ' Aspect is in degrees, so each cell is turned into radians before Sin and Cos. The
            ' two rasters let the zone mean be taken as a vector instead of a plain average of
            ' angles. For cells of 350 and 30 degrees the plain average is 190, while the mean
            ' sine 0.1632 and mean cosine 0.9254 give Atn(0.1763), about 10 degrees.
            ' Flat cells hold -1, which is no direction, so they are set to NoData and left out of
            ' the zone means. Str writes the factor with a point whatever the regional settings.
            strAlgebraExpression = "Sin(SetNull([ASP] < 0, [ASP]) * " & Str(PI / 180) & ")"
            pSineRaster = pMapAlgebraOp.Execute(strAlgebraExpression)
            strAlgebraExpression = "Cos(SetNull([ASP] < 0, [ASP]) * " & Str(PI / 180) & ")"
            pCosineRaster = pMapAlgebraOp.Execute(strAlgebraExpression)

            'create feature class descriptor for next step...must be polygon and use Item value as the zone field
            pGeoDataset = pFeatureLayer.FeatureClass
            pFeatureClassDescriptor = New FeatureClassDescriptor
            pFeatureClassDescriptor.Create(pGeoDataset, Nothing, pField.Name)
            pGeoDataset = CType(pFeatureClassDescriptor, IGeoDataset)

            'find sine value for zones
            pZonalOp = New RasterZonalOp
            pSineDataset = CType(pSineRaster, IGeoDataset)
            ' Both statistics runs use the same zone dataset, so their rows carry the same zone
            ' values. Only the MEAN column of each table is copied.
            pSineTable = pZonalOp.ZonalStatisticsAsTable(pGeoDataset, pSineDataset, True)
            ' The key field name is read from the sine table and reused for the cosine join, so
            ' both tables are expected to share the same field layout.
            strJoinTab = pSineTable.Fields.Field(1).Name

            'find cos value for zones
            pCosineDataset = CType(pCosineRaster, IGeoDataset)
            ' NoData is ignored here as in the sine run, so flat cells set to NoData are left out
            ' of both means alike.
            pCosTable = pZonalOp.ZonalStatisticsAsTable(pGeoDataset, pCosineDataset, True)
            pTableWindow = New TableWindow
            pTableWindow.Table = pSineTable
            pTableWindow.Application = m_app

            pStandAloneTable = New StandaloneTable
            pStandAloneTable.Table = pSineTable

            pCosTableWindow = New TableWindow
            pCosTableWindow.Table = pCosTable
            pCosTableWindow.Application = m_app

            pCosStandAloneTable = New StandaloneTable
            pCosStandAloneTable.Table = pCosTable


            pDisplayTable = CType(pFeatureLayer, IDisplayTable)
            pFeatureClass = pDisplayTable.DisplayTable

            pDataset = CType(pFeatureLayer.FeatureClass, IDataset)

            'join sine data to feature layer
            pNewRelClassFact = New MemoryRelationshipClassFactory
            ' Sine and cosine are joined one after the other: the sine join is removed before the
            ' cosine join is added, so only one statistics table is joined to the layer at a time.
            pRelClass = pNewRelClassFact.Open("TabletoLayer", pSineTable, strJoinTab, pTable, pField.Name, "forward", "backward", esriRelCardinality.esriRelCardinalityOneToOne)
            pDisplayRelClass = CType(pFeatureLayer, IDisplayRelationshipClass)
            pDisplayRelClass.DisplayRelationshipClass(pRelClass, esriJoinType.esriLeftOuterJoin)

            'populate feature layer field with joined sine data
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                .Expression = "[" & pStandAloneTable.Name & ":" & "MEAN" & "]"
                ' The target needs the feature class name prefix because the sine join is active
                ' during this pass.
                .Field = pDataset.Name & "." & "SIN_MEAN"
            End With
            pCalculator.Calculate()
            'drop relate
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            ' Removing the sine join first keeps its MEAN column from being confused with the
            ' cosine table's MEAN in the next pass.
            pDisplayRelClass.DisplayRelationshipClass(Nothing, esriJoinType.esriLeftInnerJoin)
            'join cos data to feature layer
            pNewRelClassFact = New MemoryRelationshipClassFactory
            pRelClass = pNewRelClassFact.Open("TabletoLayer", pCosTable, strJoinTab, pTable, pField.Name, "forward", "backward", esriRelCardinality.esriRelCardinalityOneToOne)
            pDisplayRelClass = CType(pFeatureLayer, IDisplayRelationshipClass)
            pDisplayRelClass.DisplayRelationshipClass(pRelClass, esriJoinType.esriLeftOuterJoin)

            'populate feature layer field with joined cos data
            pCalculator = New Calculator
            pCursor = pDisplayTable.SearchDisplayTable(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                ' The cosine table's own name qualifies the source, so this pass reads the cosine
                ' means, not the sine ones.
                .Expression = "[" & pCosStandAloneTable.Name & ":" & "MEAN" & "]"
                .Field = pDataset.Name & "." & "COS_MEAN"
            End With
            pCalculator.Calculate()
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            'drop relate
            pDisplayRelClass.DisplayRelationshipClass(Nothing, esriJoinType.esriLeftInnerJoin)
            pDisplayRelClass = Nothing
            pRelClass = Nothing
            pNewRelClassFact = Nothing

            'find mean value of aspect
            'arctan = u and -u are points on unit circle where u is interior angle between ray and initial side of angle.
            'Arcsin(data(S/O)) returns a value, which may be negative if the ray lies in the Q3 or Q4, and
            'in the set [-Pi/2,Pi/2]
            'Arccos(data(A/O)) returns a value (meant to be in Q1 or Q2)in the set[0,Pi]
            'Atan(data(S/A) returns a value, which may be negative if the ray lies in the Q1 or Q3 and
            'in the set [-Pi/2,Pi/2]

            'By using the sin and the cosine of the angle, it is now possible to resolve the angle into
            'its correct quadrant (since the sine function is positive in the first and second quadrant and the
            'cosine function is positive in the first and fourth quadrant, the intersection of the two is the
            'first quadrant). http://www.geocomputation.org/1999/119/gc_119.htm

            pCalculator = New Calculator
            ' This pass updates the feature class directly with no join active, which is why
            ' ASP_MEAN is named without a table prefix. pFeatureClass was read from the display
            ' table before any join was added.
            pCursor = pFeatureClass.Update(Nothing, False)
            With pCalculator
                .Cursor = pCursor
                .ShowErrorPrompt = False
                ' The script computes PI as 4 * Atn(1), rounds both means to four decimals, sets
                ' the four axis directions exactly, and otherwise takes the arctangent of sine
                ' over cosine with a quadrant offset. For example, cos -0.5 and sin 0.5 give
                ' Atn(-1) = -45 plus 180, which is 135; cos -0.5 and sin -0.5 give 180 + 45 = 225;
                ' cos 0.5 and sin -0.5 give 360 - 45 = 315. When both round to zero the result is
                ' 9999, and a row no branch matches gets 9998.
                .PreExpression = "Dim dblAngle, PI as Double" & vbCrLf & _
                                 "PI = 4 * Atn(1)" & vbCrLf & _
                                 "If Round([COS_MEAN], 4) > 0 And Round([SIN_MEAN], 4) = 0 Then 'N" & vbCrLf & _
                                 "   dblAngle = 0" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) = 0 And Round([SIN_MEAN], 4) > 0 Then 'E" & vbCrLf & _
                                 "   dblAngle = 90" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) < 0 And Round([SIN_MEAN], 4) = 0 Then 'S" & vbCrLf & _
                                 "   dblAngle = 180" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) = 0 And Round([SIN_MEAN], 4) < 0 Then 'W" & vbCrLf & _
                                 "   dblAngle = 270" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) > 0 And Round([SIN_MEAN], 4) > 0 Then 'NE" & vbCrLf & _
                                 "   dblAngle = Atn(Round([SIN_MEAN], 4) / Round([COS_MEAN], 4)) * (180 / PI)" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) < 0 And Round([SIN_MEAN], 4) > 0 Then 'SE" & vbCrLf & _
                                 "   dblAngle = 180 + (Atn(Round([SIN_MEAN], 4) / Round([COS_MEAN], 4)) * (180 / PI))" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) < 0 And Round([SIN_MEAN], 4) < 0 Then 'SW" & vbCrLf & _
                                 "   dblAngle = 180 + (Atn(Round([SIN_MEAN], 4) / Round([COS_MEAN], 4)) * (180 / PI))" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) > 0 And Round([SIN_MEAN], 4) < 0 Then 'NW" & vbCrLf & _
                                 "   dblAngle = 360 + (Atn(Round([SIN_MEAN], 4) / Round([COS_MEAN], 4)) * (180 / PI))" & vbCrLf & _
                                 "ElseIf Round([COS_MEAN], 4) = 0 And Round([SIN_MEAN], 4) = 0 Then 'No Data" & vbCrLf & _
                                 "   dblAngle = 9999" & vbCrLf & _
                                 "Else 'Unknown issue" & vbCrLf & _
                                 "  dblAngle = 9998" & vbCrLf & _
                                 "End If"
                ' For each row the calculator runs the pre-expression first and then stores
                ' dblAngle into ASP_MEAN.
                .Expression = "dblAngle"
                .Field = "ASP_MEAN"
            End With
            pCalculator.Calculate()

            'drops the now useless fields
            ReleaseComObject(pCalculator)
            ReleaseComObject(pCursor)
            ' The scratch fields are deleted only after ASP_MEAN is written, because the script
            ' reads them.
            If pTable.FindField("SIN_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("SIN_MEAN")))
            End If
            If pTable.FindField("COS_MEAN") <> -1 Then
                pTable.DeleteField(pTable.Fields.Field(pTable.FindField("COS_MEAN")))
            End If

            'garbage cleanup
            ReleaseComObject(pMxDocument)
            pMxDocument = Nothing
            pMap = Nothing
            pTable = Nothing
            pGeoDataset = Nothing
            pRaster = Nothing
            pAspectRaster = Nothing
            pMapAlgebraOp = Nothing
            pSineRaster = Nothing
            strAlgebraExpression = Nothing
            pCosineRaster = Nothing
            strJoinTab = Nothing
            pFeatureClassDescriptor = Nothing
            pSurfaceOp = Nothing
            pZonalOp = Nothing
            pSineDataset = Nothing
            pSineTable = Nothing
            pCosineDataset = Nothing
            pCosTable = Nothing
            ReleaseComObject(pTableWindow)
            pTableWindow = Nothing
            pStandAloneTable = Nothing
            ReleaseComObject(pCosTableWindow)
            pCosTableWindow = Nothing
            pCosStandAloneTable = Nothing
            pDataset = Nothing
            pDisplayTable = Nothing
            pFeatureClass = Nothing
            pNewRelClassFact = Nothing
            pRelClass = Nothing
            pDisplayRelClass = Nothing
            pCalculator = Nothing
            pCursor = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds an unattached nullable Double field with the given name. Every output and scratch
    ''' field comes from here, so all results are Doubles that may hold no value. If an exception
    ''' occurs, it goes to errReport and the function returns Nothing.
    ''' </summary>
    Public Function MakeField(ByVal pName As String) As IField
        Try
            'declaration of the variables used in the function
            Dim pField As IField
            Dim pFieldEdit As IFieldEdit

            pField = New Field
            pFieldEdit = CType(pField, IFieldEdit)
            With pFieldEdit
                .IsNullable = True
                .Name = pName
                .Type = esriFieldType.esriFieldTypeDouble
            End With
            MakeField = pField

            'garbage cleanup
            pField = Nothing
            pFieldEdit = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the class reports that it can bypass an edit session and is not
    ''' registered as versioned; for example, a versioned class that can bypass still returns False.
    ''' A table that lacks IObjectClassInfo2 fails on the cast, and the function then returns its
    ''' default False, so the calling analysis refuses the layer.
    ''' </summary>
    Private Function CanEditWOEditSession(ByVal pTable As ITable) As Boolean
        Try
            'determines whether or not an edit session is necessary for the layer
            Dim BypassEditSession As Boolean
            Dim isVersioned As Boolean
            Dim pObjectClassInfo2 As IObjectClassInfo2
            Dim pVersionedObject As IVersionedObject
            'checks bypass edit session
            If TypeOf pTable Is IVersionedObject = False Then
                isVersioned = False
            Else
                pVersionedObject = pTable
                isVersioned = pVersionedObject.IsRegisteredAsVersioned
            End If

            pObjectClassInfo2 = pTable
            ' The bypass flag comes from the class itself, and it must be True together with the
            ' unversioned result for the analyses to proceed.
            BypassEditSession = pObjectClassInfo2.CanBypassEditSession

            If BypassEditSession = True And isVersioned = False Then
                CanEditWOEditSession = True
            Else
                CanEditWOEditSession = False
            End If
            pVersionedObject = Nothing
            pObjectClassInfo2 = Nothing
            ' Assigning Nothing to these Booleans only sets them to False; the function's return
            ' value is not affected.
            isVersioned = Nothing
            BypassEditSession = Nothing
        Catch ex As Exception
            errReport.Ex = ex
        End Try
    End Function

#End Region

End Class
