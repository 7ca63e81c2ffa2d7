' Part of the ArcMap stand-in: the layers it makes of the files named on its command line. An ESRI
' ASCII grid (*.asc) becomes a raster layer; a *.csv file a polygon feature layer, its header
' naming the fields and its last column each polygon as WKT POLYGON ((x y, x y, ...)).
Imports System.Globalization
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Public Module LayerFiles
    Public Function Load(ByVal path As String) As ILayer
        Dim name As String = IO.Path.GetFileNameWithoutExtension(path)
        Select Case IO.Path.GetExtension(path).ToLowerInvariant()
            Case ".asc" : Return New RasterLayer(name, LoadGrid(File.ReadAllText(path)))
            Case ".csv" : Return New FeatureLayer(name, LoadPolygons(name, File.ReadAllLines(path)))
        End Select
        Throw New NotSupportedException("Only *.asc grids and *.csv polygon files can be added: " & path)
    End Function

    Private Function Number(ByVal text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Function LoadGrid(ByVal text As String) As Raster
        Dim words() As String = text.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim header As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        Dim i As Integer = 0
        While Char.IsLetter(words(i)(0))
            header(words(i)) = Number(words(i + 1))
            i += 2
        End While
        Dim rows As Integer = CInt(header("nrows")), columns As Integer = CInt(header("ncols"))
        Dim cellSize As Double = header("cellsize")
        Dim x As Double = If(header.ContainsKey("xllcorner"), header("xllcorner"), header("xllcenter") - cellSize / 2)
        Dim y As Double = If(header.ContainsKey("yllcorner"), header("yllcorner"), header("yllcenter") - cellSize / 2)
        Dim values(rows - 1, columns - 1) As Double
        For r As Integer = 0 To rows - 1
            For c As Integer = 0 To columns - 1
                values(r, c) = Number(words(i + r * columns + c))
            Next
        Next
        Return New Raster(values, x, y, cellSize, If(header.ContainsKey("nodata_value"), header("nodata_value"), -9999))
    End Function

    ''' <summary>A column whose values are all integers is an Integer field, all numbers a Double
    ''' field, else a String field.</summary>
    Private Function LoadPolygons(ByVal name As String, ByVal lines() As String) As FeatureClass
        Dim header() As String = lines(0).Split(","c)
        Dim records As New List(Of String())
        For Each line As String In lines.Skip(1)
            If line.Trim() <> "" Then records.Add(line.Split(New Char() {","c}, header.Length))
        Next
        Dim featureClass As New FeatureClass(name, "Shapefile Feature Class")
        Dim types(header.Length - 2) As esriFieldType
        For f As Integer = 0 To header.Length - 2
            Dim column As Integer = f
            Dim whole As Integer, real As Double
            types(f) = esriFieldType.esriFieldTypeString
            If records.TrueForAll(Function(r) Double.TryParse(r(column), NumberStyles.Float, CultureInfo.InvariantCulture, real)) Then types(f) = esriFieldType.esriFieldTypeDouble
            If records.TrueForAll(Function(r) Integer.TryParse(r(column), NumberStyles.Integer, CultureInfo.InvariantCulture, whole)) Then types(f) = esriFieldType.esriFieldTypeInteger
            featureClass.AddField(New Field(header(f).Trim(), types(f)))
        Next
        For Each record As String() In records
            Dim wkt As String = record(header.Length - 1)
            ' Only the text between the first "((" and the first "))" is read, as one ring of "x
            ' y" pairs; WKT itself also allows a POLYGON with interior rings, and this stub does
            ' not read those.
            Dim points() As String = wkt.Substring(wkt.IndexOf("((") + 2, wkt.IndexOf("))") - wkt.IndexOf("((") - 2).Split(","c)
            Dim ring As New List(Of Double)
            For Each point As String In points
                Dim xy() As String = point.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ring.Add(Number(xy(0)))
                ring.Add(Number(xy(1)))
            Next
            Dim attributes(header.Length - 2) As Object
            For f As Integer = 0 To header.Length - 2
                Select Case types(f)
                    Case esriFieldType.esriFieldTypeInteger : attributes(f) = Integer.Parse(record(f), CultureInfo.InvariantCulture)
                    Case esriFieldType.esriFieldTypeDouble : attributes(f) = Number(record(f))
                    Case Else : attributes(f) = record(f)
                End Select
            Next
            featureClass.AddFeature(ring.ToArray(), attributes)
        Next
        Return featureClass
    End Function
End Module
