' Stand-in for ArcObjects' ESRI.ArcGIS.Geometry: geometry types, and the point-in-polygon test
' that zonal statistics rest on.
Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
    End Enum

    Friend Module Ring
        ''' <summary>Whether (x, y) lies inside the ring x0, y0, x1, y1, ... (even-odd rule).</summary>
        Friend Function Contains(ByVal ring() As Double, ByVal x As Double, ByVal y As Double) As Boolean
            Dim inside As Boolean = False
            Dim n As Integer = ring.Length \ 2
            Dim j As Integer = n - 1
            For i As Integer = 0 To n - 1
                Dim xi As Double = ring(2 * i), yi As Double = ring(2 * i + 1)
                Dim xj As Double = ring(2 * j), yj As Double = ring(2 * j + 1)
                If (yi > y) <> (yj > y) AndAlso x < (xj - xi) * (y - yi) / (yj - yi) + xi Then inside = Not inside
                j = i
            Next
            Return inside
        End Function
    End Module
End Namespace
