Imports ArcMap
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RENLAREX.LMSAnalyst

''' <summary>
''' Zonal Topography through the plug-in's own command and dialog on small maps. Grids have 10 m
''' cells with the lower-left corner at (0, 0), row 0 northmost; every expected value is worked out
''' by hand here.
''' </summary>
Public Class ZonalTopographyTests
    Private Shared Function Square(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Double()
        Return New Double() {x0, y0, x1, y0, x1, y1, x0, y1, x0, y0}
    End Function

    ''' <summary>A grid whose cell (row, column) holds z(x, y) of the cell's centre.</summary>
    Private Shared Function Grid(ByVal rows As Integer, ByVal columns As Integer, ByVal z As Func(Of Double, Double, Double)) As Raster
        Dim values(rows - 1, columns - 1) As Double
        For r As Integer = 0 To rows - 1
            For c As Integer = 0 To columns - 1
                values(r, c) = z((c + 0.5) * 10, (rows - r - 0.5) * 10)
            Next
        Next
        Return New Raster(values, 0, 0, 10, -9999)
    End Function

    Private Shared Function NewStands(ByVal ParamArray zones() As Object) As FeatureClass
        Dim stands As New FeatureClass("stands", "Shapefile Feature Class")
        stands.AddField(New Field("STAND_ID", esriFieldType.esriFieldTypeInteger))
        For i As Integer = 0 To zones.Length - 1 Step 2
            stands.AddFeature(CType(zones(i + 1), Double()), zones(i))
        Next
        Return stands
    End Function

    Private Shared Function NewApplication(ByVal ParamArray layers() As ILayer) As ArcMapApplication
        Dim app As New ArcMapApplication
        For Each layer As ILayer In layers
            app.Map.AddLayer(layer)
        Next
        Return app
    End Function

    ''' <summary>Shows the dialog as OnClick does behind its licence check, drives it while it is
    ''' modal, and answers each message box; returns the captions and messages shown.</summary>
    Private Shared Function ShowZonalTopography(ByVal app As ArcMapApplication, ByVal drive As Action(Of frmZonalTopography), Optional ByVal reply As DialogResult = DialogResult.OK) As List(Of String)
        Dim form As New frmZonalTopography
        form.Application = app
        Dim shown As List(Of String) = WhileOpen(Sub()
                                                     form.PopulateControls()
                                                     form.ShowDialog()
                                                 End Sub, Sub(f)
                                                              If f Is form Then drive(form)
                                                              If MessageText(f) IsNot Nothing Then Answer(f, reply)
                                                          End Sub)
        form.Dispose()
        Return shown
    End Function

    Private Shared Function Run(ByVal analysis As Func(Of frmZonalTopography, RadioButton), Optional ByVal verbose As Boolean = False) As Action(Of frmZonalTopography)
        Return Sub(form)
                   form.obIndividual.PerformClick()
                   analysis(form).PerformClick()
                   form.obVerbose.Checked = verbose
                   form.lbZones.SelectedItem = "stands"
                   form.lbPolyID.SelectedItem = "STAND_ID"
                   form.lbDem.SelectedItem = "dem"
                   form.cbRun.PerformClick()
               End Sub
    End Function

    ''' <summary>The field's value on each feature, in order; Nothing when there is no such field.</summary>
    Private Shared Function Column(ByVal table As FeatureClass, ByVal name As String) As Object()
        Dim index As Integer = table.FindField(name)
        If index < 0 Then Return Nothing
        Dim values As New List(Of Object)
        Dim cursor As ICursor = CType(table, IFeatureClass).Update(Nothing, False)
        Dim row As IRow = cursor.NextRow()
        While row IsNot Nothing
            values.Add(row.Value(index))
            row = cursor.NextRow()
        End While
        Return values.ToArray()
    End Function

    Private Shared Sub AssertValues(ByVal expected() As Double, ByVal actual() As Object)
        Assert.Equal(expected.Length, actual.Length)
        For i As Integer = 0 To expected.Length - 1
            Assert.Equal(expected(i), CDbl(actual(i)), 6)
        Next
    End Sub

    <Fact()> Public Sub CommandIsEnabledWithTwoOrMoreLayers()
        Dim command As New ZonalTopographyCommand
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", NewStands()))
        command.OnCreate(app)
        Assert.False(command.Enabled)
        app.Map.AddLayer(New RasterLayer("dem", Grid(1, 1, Function(x, y) 0)))
        Assert.True(command.Enabled)
    End Sub

    <Fact()> Public Sub ClickWithoutSpatialAnalystLicenceShowsTheMessageAndNoDialog()
        Dim command As New ZonalTopographyCommand
        command.OnCreate(NewApplication(New FeatureLayer("stands", NewStands()), New RasterLayer("dem", Grid(1, 1, Function(x, y) 0))))
        Dim shown As List(Of String) = WhileOpen(AddressOf command.OnClick, Sub(f) Answer(f, DialogResult.OK))
        Assert.Equal(1, shown.Count)
        Assert.Contains("This machine is not currently licensed for Spatial Analyst.", shown(0))
    End Sub

    <Fact()> Public Sub DialogListsPolygonAndRasterLayersAndEnablesRunStepByStep()
        Dim stands As New FeatureClass("stands", "Shapefile Feature Class")
        stands.AddField(New Field("STAND_ID", esriFieldType.esriFieldTypeInteger))
        stands.AddField(New Field("CODE", esriFieldType.esriFieldTypeSmallInteger))
        stands.AddField(New Field("NAME", esriFieldType.esriFieldTypeString))
        stands.AddField(New Field("AREA", esriFieldType.esriFieldTypeDouble))
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", stands), _
            New FeatureLayer("sde stands", New FeatureClass("sde", "SDE Feature Class")), _
            New FeatureLayer("coverage", New FeatureClass("cover", "Polygon Feature Class")), _
            New RasterLayer("dem", Grid(1, 1, Function(x, y) 0)))
        Dim states As New List(Of Object)
        Dim zones, grids, fields As String() : zones = Nothing : grids = Nothing : fields = Nothing
        ShowZonalTopography(app, Sub(form)
                            zones = form.lbZones.Items.Cast(Of String)().ToArray()
                            grids = form.lbDem.Items.Cast(Of String)().ToArray()
                            states.Add(form.cbRun.Enabled)
                            form.obIndividual.PerformClick()
                            states.AddRange({form.obElevation.Enabled, form.cbRun.Enabled})
                            form.obSlope.PerformClick()
                            states.AddRange({form.obPercent.Enabled, form.lbZones.Enabled, form.cbRun.Enabled})
                            form.lbZones.SelectedItem = "stands"
                            fields = form.lbPolyID.Items.Cast(Of String)().ToArray()
                            states.Add(form.cbRun.Enabled)
                            form.obAspect.PerformClick()
                            states.Add(form.obPercent.Enabled)
                            form.obBatch.PerformClick()
                            states.AddRange({form.obSlope.Enabled, form.cbRun.Enabled})
                            form.cbCancel.PerformClick()
                        End Sub)
        Assert.Equal({"stands"}, zones)
        Assert.Equal({"dem"}, grids)
        Assert.Equal({"STAND_ID", "CODE", "NAME"}, fields)
        Assert.Equal(New Object() {False, True, False, True, True, False, True, False, False, True}, states.ToArray())
    End Sub

    <Fact()> Public Sub ElevationStatisticsOfEachZone()
        ' Cell (r, c) holds 10 r + c. Stand 1 covers rows 0-1, columns 0-2: 0 1 2 10 11 12. Stand 2
        ' is two polygons: rows 2-3, columns 0-2 (20 21 22 30 31 32, sum 156) and columns 3-5 of
        ' every row (3 4 5 13 14 15 23 24 25 33 34 35, sum 228).
        Dim stands As FeatureClass = NewStands(1, Square(0, 20, 30, 40), 2, Square(0, 0, 30, 20), 2, Square(30, 0, 60, 40))
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", Grid(4, 6, Function(x, y) 10 * (3 - (y - 5) / 10) + (x - 5) / 10)))
        ShowZonalTopography(app, Run(Function(form) form.obElevation))
        AssertValues({36 / 6, 384 / 18, 384 / 18}, Column(stands, "ELEV_MEAN"))
        AssertValues({12, 35, 35}, Column(stands, "ELEV_MAX"))
        AssertValues({0, 3, 3}, Column(stands, "ELEV_MIN"))
    End Sub

    ''' <summary>z = 0.3 x + 0.4 y rises 0.5 per metre; the stand holds only cells whose 3 x 3
    ''' neighbourhood lies on the grid.</summary>
    Private Shared Function Plane() As Raster
        Return Grid(5, 5, Function(x, y) 0.3 * x + 0.4 * y)
    End Function

    <Fact()> Public Sub SlopeOfAPlaneInPercentAndDegrees()
        Dim stands As FeatureClass = NewStands(1, Square(10, 10, 40, 40))
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", Plane()))
        ShowZonalTopography(app, Run(Function(form) form.obSlope))
        For Each name As String In {"SLP_P_MEAN", "SLP_P_MAX", "SLP_P_MIN"}
            AssertValues({50}, Column(stands, name))
        Next
        ShowZonalTopography(app, Sub(form)
                            form.obPercent.Checked = False
                            form.obDegree.Checked = True
                            Run(Function(f) f.obSlope)(form)
                        End Sub)
        For Each name As String In {"SLP_D_MEAN", "SLP_D_MAX", "SLP_D_MIN"}
            AssertValues({Math.Atan(0.5) * 180 / Math.PI}, Column(stands, name))
        Next
    End Sub

    <Fact()> Public Sub AspectOfPlanesFacingEachQuadrant()
        ' Ten 5 x 5 blocks side by side, one empty column apart, facing NE, SE, SW, NW, E, W, NE,
        ' NW and E, the last one flat. Stands 1-4 hold the middle 3 x 3 cells of the first four;
        ' stand 5 those of the E and W blocks, whose mean sine and cosine are 0; stand 6 those of
        ' the second NE and NW blocks, with a mean sine of 0 and a cosine of 0.7071, which is north;
        ' stand 7 those of the second E block and the flat one, whose flat cells have no direction.
        ' The run takes a comma as decimal separator.
        Dim faces() As Func(Of Double, Double, Double) = {Function(x, y) -x - y, Function(x, y) -x + y, _
            Function(x, y) x + y, Function(x, y) x - y, Function(x, y) -x, Function(x, y) x, _
            Function(x, y) -x - y, Function(x, y) x - y, Function(x, y) -x, Function(x, y) 0}
        Dim dem As Raster = Grid(5, 59, Function(x, y) If(CInt(x - 5) \ 10 Mod 6 = 5, 0, faces(CInt(x - 5) \ 60)(x, y)))
        Dim stands As FeatureClass = NewStands(1, Square(10, 10, 40, 40), 2, Square(70, 10, 100, 40), 3, Square(130, 10, 160, 40), _
                                            4, Square(190, 10, 220, 40), 5, Square(250, 10, 280, 40), 5, Square(310, 10, 340, 40), _
                                            6, Square(370, 10, 400, 40), 6, Square(430, 10, 460, 40), 7, Square(490, 10, 520, 40), 7, Square(550, 10, 580, 40))
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ShowZonalTopography(NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", dem)), Run(Function(form) form.obAspect))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        AssertValues({45, 135, 225, 315, 9999, 9999, 0, 0, 90, 90}, Column(stands, "ASP_MEAN"))
        Assert.Equal(-1, stands.FindField("SIN_MEAN"))
        Assert.Equal(-1, stands.FindField("COS_MEAN"))
    End Sub

    <Fact()> Public Sub BatchWritesAllTenFields()
        Dim stands As FeatureClass = NewStands(1, Square(10, 10, 40, 40))
        ShowZonalTopography(NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", Plane())), Run(Function(form) form.obBatch))
        ' Cells from x, y = 15 to 35: 0.3 x + 0.4 y runs from 10.5 to 24.5, 17.5 on average. The
        ' plane falls toward the south-west: sine -0.6, cosine -0.8.
        Dim degrees As Double = Math.Atan(0.5) * 180 / Math.PI
        AssertValues({50, 50, 50, degrees, degrees, degrees, 180 + Math.Atan(0.6 / 0.8) * 180 / Math.PI, 17.5, 24.5, 10.5}, _
                     {"SLP_P_MEAN", "SLP_P_MAX", "SLP_P_MIN", "SLP_D_MEAN", "SLP_D_MAX", "SLP_D_MIN", "ASP_MEAN", "ELEV_MEAN", "ELEV_MAX", "ELEV_MIN"}.Select(Function(n) Column(stands, n)(0)).ToArray())
    End Sub

    <Fact()> Public Sub CancelInTheProgressDialogSkipsTheRemainingAnalyses()
        ' Cancel is clicked once the progress dialog shows, which is while an analysis runs on a
        ' grid large enough to take longer than the timer's tick; elevation comes last.
        Dim stands As FeatureClass = NewStands(1, Square(10, 10, 40, 40))
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", Grid(300, 300, Function(x, y) 0.3 * x + 0.4 * y)))
        Dim form As New frmZonalTopography
        form.Application = app
        WhileOpen(Sub()
                      form.PopulateControls()
                      form.ShowDialog()
                  End Sub, Sub(f)
                                               If f Is form Then Run(Function(d) d.obBatch)(form)
                                               If f.Text = "Zonal Topography" AndAlso f IsNot form Then f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick()
                                               If MessageText(f) IsNot Nothing Then Answer(f, DialogResult.OK)
                                           End Sub)
        form.Dispose()
        AssertValues({50}, Column(stands, "SLP_P_MEAN"))
        Assert.Equal(-1, stands.FindField("ELEV_MEAN"))
    End Sub

    <Fact()> Public Sub GuardsLeaveTheLayerUnchanged()
        ' A versioned layer needs an edit session: it is refused before any field is added.
        Dim versioned As New VersionedFeatureClass("stands", "Personal Geodatabase Feature Class")
        versioned.AddField(New Field("STAND_ID", esriFieldType.esriFieldTypeInteger))
        versioned.AddFeature(Square(10, 10, 40, 40), 1)
        Dim shown As List(Of String) = ShowZonalTopography(NewApplication(New FeatureLayer("stands", versioned), New RasterLayer("dem", Plane())), Run(Function(form) form.obElevation))
        Assert.Contains("stands cannot be edited outside of an edit session. Check permissions.", shown)
        Assert.Equal(-1, versioned.FindField("ELEV_MEAN"))

        ' Verbose asks before overwriting; No keeps the fields as they are.
        Dim stands As FeatureClass = NewStands(1, Square(10, 10, 40, 40))
        Dim app As ArcMapApplication = NewApplication(New FeatureLayer("stands", stands), New RasterLayer("dem", Plane()))
        ShowZonalTopography(app, Run(Function(form) form.obElevation))
        CType(stands, IFeatureClass).Update(Nothing, False).NextRow().Value(stands.FindField("ELEV_MEAN")) = 999.0
        shown = ShowZonalTopography(app, Run(Function(form) form.obElevation, True), DialogResult.No)
        Assert.Contains("Elevation field(s) exist, overwrite?", shown)
        AssertValues({999}, Column(stands, "ELEV_MEAN"))
    End Sub
End Class
