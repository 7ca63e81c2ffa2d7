' Stand-in for ArcObjects' ESRI.ArcGIS.Carto: the map, its feature and raster layers, joins shown
' through a layer's display table, and standalone tables.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Carto
    Public Enum esriJoinType
        esriLeftOuterJoin = 0
        esriLeftInnerJoin = 1
    End Enum

    Public Interface ILayer
        ReadOnly Property Name() As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        ReadOnly Property FeatureClass() As IFeatureClass
    End Interface

    Public Interface IRasterLayer
        Inherits ILayer
        ReadOnly Property Raster() As IRaster
    End Interface

    ''' <summary>
    ''' ArcObjects' IEnumLayer also has Reset, which is absent here, so walking the layers again
    ''' needs a fresh enumerator from Map.Layers.
    ''' </summary>
    Public Interface IEnumLayer
        Function [Next]() As ILayer
    End Interface

    Public Interface IMap
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layers(Optional ByVal uid As UID = Nothing, Optional ByVal recursive As Boolean = False) As IEnumLayer
    End Interface

    Public Interface IDisplayTable
        ReadOnly Property DisplayTable() As ITable
        Function SearchDisplayTable(ByVal queryFilter As Object, ByVal recycling As Boolean) As ICursor
    End Interface

    Public Interface IDisplayRelationshipClass
        Sub DisplayRelationshipClass(ByVal relClass As IRelationshipClass, ByVal joinType As esriJoinType)
    End Interface

    Public Interface IStandaloneTable
        Property Table() As ITable
        ReadOnly Property Name() As String
    End Interface

    Public Class Map
        Implements IMap
        Private ReadOnly m_layers As New List(Of ILayer)

        Public Sub AddLayer(ByVal layer As ILayer)
            m_layers.Add(layer)
        End Sub

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        ''' <summary>Every layer, in order; the map holds no group layers.</summary>
        Public ReadOnly Property Layers(Optional ByVal uid As UID = Nothing, Optional ByVal recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            Get
                ' The uid and recursive arguments are ignored, so every layer comes back whatever
                ' the UID asks for, while ArcMap returns only layers that implement the interface
                ' the UID names.
                Return New EnumLayer(m_layers.ToArray())
            End Get
        End Property
    End Class

    Friend Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_layers() As ILayer
        Private m_next As Integer

        Friend Sub New(ByVal layers() As ILayer)
            m_layers = layers
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_next >= m_layers.Length Then Return Nothing
            m_next += 1
            Return m_layers(m_next - 1)
        End Function
    End Class

    Public Class RasterLayer
        Implements IRasterLayer
        Private ReadOnly m_name As String
        Private ReadOnly m_raster As IRaster

        Public Sub New(ByVal name As String, ByVal raster As IRaster)
            m_name = name
            m_raster = raster
        End Sub

        Public ReadOnly Property Name() As String Implements ILayer.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Raster() As IRaster Implements IRasterLayer.Raster
            Get
                Return m_raster
            End Get
        End Property
    End Class

    Public Class FeatureLayer
        Implements IFeatureLayer, IDataset, IDisplayTable, IDisplayRelationshipClass
        Private ReadOnly m_name As String
        Private ReadOnly m_class As FeatureClass
        Private m_join As MemoryRelationshipClass
        Private m_joinType As esriJoinType

        Public Sub New(ByVal name As String, ByVal featureClass As FeatureClass)
            m_name = name
            m_class = featureClass
        End Sub

        Public ReadOnly Property Name() As String Implements ILayer.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
        End Property

        Private ReadOnly Property DatasetName() As String Implements IDataset.Name
            Get
                Return m_class.Name
            End Get
        End Property

        Private ReadOnly Property Category() As String Implements IDataset.Category
            Get
                Return m_class.Category
            End Get
        End Property

        ''' <summary>The feature class; a join shows only through SearchDisplayTable.</summary>
        Public ReadOnly Property DisplayTable() As ITable Implements IDisplayTable.DisplayTable
            Get
                ' ArcMap returns the joined table here once a join is set, while this stub keeps
                ' returning the bare feature class.
                Return m_class
            End Get
        End Property

        ''' <summary>Joins the relationship's origin rows to the layer's rows; Nothing drops the join.</summary>
        Public Sub DisplayRelationshipClass(ByVal relClass As IRelationshipClass, ByVal joinType As esriJoinType) Implements IDisplayRelationshipClass.DisplayRelationshipClass
            ' Only a MemoryRelationshipClass is accepted, and any other relationship class throws
            ' InvalidCastException in this stub, while ArcMap takes any IRelationshipClass.
            m_join = CType(relClass, MemoryRelationshipClass)
            m_joinType = joinType
        End Sub

        ''' <summary>Without a join, the feature class's rows. With one, each field is named
        ''' "table.field" and a layer row meets the origin row whose key equals its foreign key.</summary>
        Public Function SearchDisplayTable(ByVal queryFilter As Object, ByVal recycling As Boolean) As ICursor Implements IDisplayTable.SearchDisplayTable
            If m_join Is Nothing Then Return m_class.Update(queryFilter, recycling)
            Dim origin As Table = m_join.Origin
            Dim fieldList As New List(Of IField)
            Dim indexes As New List(Of Integer)
            For Each t As Table In New Table() {m_class, origin}
                For i As Integer = 0 To t.FieldList.Count - 1
                    fieldList.Add(New Field(t.Name & "." & t.FieldList(i).Name, t.FieldList(i).Type))
                    indexes.Add(i)
                Next
            Next
            Dim fields As New Fields(fieldList)
            Dim keyIndex As Integer = origin.FindField(m_join.OriginKey)
            Dim foreignIndex As Integer = m_class.FindField(m_join.ForeignKey)
            Dim rows As New List(Of IRow)
            ' With a join, queryFilter and recycling are ignored and every feature class row is
            ' considered, while ArcMap limits the rows by the filter.
            For Each values As List(Of Object) In m_class.Rows
                Dim match As List(Of Object) = origin.Rows.Find(Function(o) Object.Equals(o(keyIndex), values(foreignIndex)))
                If match Is Nothing AndAlso m_joinType = esriJoinType.esriLeftInnerJoin Then Continue For
                Dim sources As New List(Of List(Of Object))
                For i As Integer = 0 To fieldList.Count - 1
                    sources.Add(If(i < m_class.FieldList.Count, values, match))
                Next
                rows.Add(New Row(fields, sources.ToArray(), indexes.ToArray()))
            Next
            Return New Cursor(rows)
        End Function
    End Class

    Public Class StandaloneTable
        Implements IStandaloneTable
        Private m_table As ITable

        Public Property Table() As ITable Implements IStandaloneTable.Table
            Get
                Return m_table
            End Get
            Set(ByVal value As ITable)
                m_table = value
            End Set
        End Property

        ''' <summary>The dataset name of its table.</summary>
        Public ReadOnly Property Name() As String Implements IStandaloneTable.Name
            Get
                Return CType(m_table, IDataset).Name
            End Get
        End Property
    End Class
End Namespace
