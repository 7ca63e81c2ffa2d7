' Stand-in for ArcObjects' ESRI.ArcGIS.SpatialAnalyst: zonal statistics, slope and aspect (the
' 3 x 3 Horn method) and map algebra, computed on the rasters and feature classes in memory.
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoDatabaseUI

Namespace ESRI.ArcGIS.SpatialAnalyst
    Public Interface IZonalOp
        Function ZonalStatisticsAsTable(ByVal zoneDataset As IGeoDataset, ByVal valueRaster As IGeoDataset, ByVal ignoreNoData As Boolean) As ITable
    End Interface

    Public Interface ISurfaceOp
        Function Slope(ByVal geoDataset As IGeoDataset, ByVal slopeType As esriGeoAnalysisSlopeEnum) As IGeoDataset
        Function Aspect(ByVal geoDataset As IGeoDataset) As IGeoDataset
    End Interface

    Public Interface IMapAlgebraOp
        Sub BindRaster(ByVal raster As IGeoDataset, ByVal name As String)
        Function Execute(ByVal expression As String) As IGeoDataset
    End Interface

    Public Class RasterZonalOp
        Implements IZonalOp
        Private Shared s_tables As Integer

        ''' <summary>A cell belongs to the first zone polygon that holds its centre; NoData cells are
        ''' skipped. One row per zone value that has cells: Rowid, the zone value, MIN, MAX, MEAN.</summary>
        Public Function ZonalStatisticsAsTable(ByVal zoneDataset As IGeoDataset, ByVal valueRaster As IGeoDataset, ByVal ignoreNoData As Boolean) As ITable Implements IZonalOp.ZonalStatisticsAsTable
            ' The ignoreNoData argument is never read, so NoData cells are always skipped; Spatial
            ' Analyst instead gives NoData for any zone that holds a NoData cell when this
            ' argument is False.
            Dim zones As FeatureClassDescriptor = CType(zoneDataset, FeatureClassDescriptor)
            Dim values As Raster = CType(valueRaster, Raster)
            Dim zoneIndex As Integer = zones.FeatureClass.FindField(zones.FieldName)
            Dim order As New List(Of Object)
            Dim stats As New Dictionary(Of Object, Double()) ' min, max, sum, count
            For r As Integer = 0 To values.RowCount - 1
                For c As Integer = 0 To values.ColumnCount - 1
                    Dim v As Double = values.Values(r, c)
                    If v = values.NoData Then Continue For
                    Dim x As Double = values.X + (c + 0.5) * values.CellSize
                    Dim y As Double = values.Y + (values.RowCount - r - 0.5) * values.CellSize
                    For Each feature As List(Of Object) In zones.FeatureClass.Rows
                        If Not ESRI.ArcGIS.Geometry.Ring.Contains(CType(feature(1), Double()), x, y) Then Continue For
                        Dim zone As Object = feature(zoneIndex)
                        If Not stats.ContainsKey(zone) Then
                            order.Add(zone)
                            stats(zone) = New Double() {v, v, 0, 0}
                        End If
                        Dim s() As Double = stats(zone)
                        s(0) = Math.Min(s(0), v)
                        s(1) = Math.Max(s(1), v)
                        s(2) += v
                        s(3) += 1
                        Exit For
                    Next
                Next
            Next
            s_tables += 1
            Dim table As New Table("ZonalSt_" & s_tables, "Table")
            table.FieldList.Add(New Field("Rowid", esriFieldType.esriFieldTypeOID))
            table.FieldList.Add(New Field(zones.FieldName, zones.FeatureClass.FieldList(zoneIndex).Type))
            ' Spatial Analyst's table also has COUNT, AREA, RANGE, STD and SUM fields, but this
            ' one has only MIN, MAX and MEAN.
            For Each name As String In New String() {"MIN", "MAX", "MEAN"}
                table.FieldList.Add(New Field(name, esriFieldType.esriFieldTypeDouble))
            Next
            For Each zone As Object In order
                Dim s() As Double = stats(zone)
                table.AddRow(table.Rows.Count + 1, zone, s(0), s(1), s(2) / s(3))
            Next
            Return table
        End Function
    End Class

    Public Class RasterSurfaceOp
        Implements ISurfaceOp

        ''' <summary>Rise over run from the 3 x 3 neighbourhood; degrees = atan(rise), percent = 100 x rise.</summary>
        Public Function Slope(ByVal geoDataset As IGeoDataset, ByVal slopeType As esriGeoAnalysisSlopeEnum) As IGeoDataset Implements ISurfaceOp.Slope
            Dim grid As Raster = CType(geoDataset, Raster)
            Return grid.Map(Function(r, c)
                                Dim dx, dy As Double
                                Gradient(grid, r, c, dx, dy)
                                Dim rise As Double = Math.Sqrt(dx * dx + dy * dy)
                                If slopeType = esriGeoAnalysisSlopeEnum.esriGeoAnalysisSlopeDegrees Then Return Math.Atan(rise) * 180 / Math.PI
                                Return rise * 100
                            End Function)
        End Function

        ''' <summary>The downslope direction in compass degrees clockwise from north; -1 where flat.</summary>
        Public Function Aspect(ByVal geoDataset As IGeoDataset) As IGeoDataset Implements ISurfaceOp.Aspect
            Dim grid As Raster = CType(geoDataset, Raster)
            Return grid.Map(Function(r, c)
                                Dim dx, dy As Double
                                Gradient(grid, r, c, dx, dy)
                                If dx = 0 AndAlso dy = 0 Then Return -1
                                Dim angle As Double = Math.Atan2(dy, -dx) * 180 / Math.PI
                                If angle < 0 Then Return 90 - angle
                                If angle > 90 Then Return 360 - angle + 90
                                Return 90 - angle
                            End Function)
        End Function

        ''' <summary>dz/dx and dz/dy by Horn's weights; a neighbour off the grid or NoData takes the
        ''' centre's value.</summary>
        Private Shared Sub Gradient(ByVal grid As Raster, ByVal r As Integer, ByVal c As Integer, ByRef dx As Double, ByRef dy As Double)
            Dim z(2, 2) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    Dim rr As Integer = r + i - 1, cc As Integer = c + j - 1
                    z(i, j) = grid.Values(r, c)
                    If rr >= 0 AndAlso rr < grid.RowCount AndAlso cc >= 0 AndAlso cc < grid.ColumnCount AndAlso grid.Values(rr, cc) <> grid.NoData Then z(i, j) = grid.Values(rr, cc)
                Next
            Next
            dx = ((z(0, 2) + 2 * z(1, 2) + z(2, 2)) - (z(0, 0) + 2 * z(1, 0) + z(2, 0))) / (8 * grid.CellSize)
            dy = ((z(2, 0) + 2 * z(2, 1) + z(2, 2)) - (z(0, 0) + 2 * z(0, 1) + z(0, 2))) / (8 * grid.CellSize)
        End Sub
    End Class

    ''' <summary>Evaluates an expression cell by cell, [name] being the bound raster's cell; NoData in
    ''' gives NoData out.</summary>
    Public Class RasterMapAlgebraOp
        Implements IMapAlgebraOp
        Private ReadOnly m_rasters As New Dictionary(Of String, Raster)(StringComparer.OrdinalIgnoreCase)
        Private m_first As Raster

        Public Sub BindRaster(ByVal raster As IGeoDataset, ByVal name As String) Implements IMapAlgebraOp.BindRaster
            m_rasters(name) = CType(raster, Raster)
            If m_first Is Nothing Then m_first = m_rasters(name)
        End Sub

        Public Function Execute(ByVal expression As String) As IGeoDataset Implements IMapAlgebraOp.Execute
            Dim evaluate As Func(Of Script.Scope, Object) = Script.CompileExpression(expression)
            ' The output takes the first bound raster's size, origin, cell size and NoData value.
            ' Every other raster is read at the same row and column index, with no regard for its
            ' own origin or cell size, whereas Spatial Analyst matches cells by their location.
            Dim result(m_first.RowCount - 1, m_first.ColumnCount - 1) As Double
            For r As Integer = 0 To m_first.RowCount - 1
                For c As Integer = 0 To m_first.ColumnCount - 1
                    Dim row As Integer = r, column As Integer = c
                    Dim scope As New Script.Scope With {.Reference = Function(name)
                                                                         Dim grid As Raster = m_rasters(name)
                                                                         Return If(grid.Values(row, column) = grid.NoData, DBNull.Value, CObj(grid.Values(row, column)))
                                                                     End Function}
                    Try
                        result(r, c) = CDbl(evaluate(scope))
                    Catch ex As Script.NullValue
                        result(r, c) = m_first.NoData
                    End Try
                Next
            Next
            Return New Raster(result, m_first.X, m_first.Y, m_first.CellSize, m_first.NoData)
        End Function
    End Class
End Namespace
