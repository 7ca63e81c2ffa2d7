' Stand-in for ArcObjects' ESRI.ArcGIS.Geodatabase: tables and feature classes held in memory,
' their fields, rows and cursors, in-memory relationships for joins, and rasters.
Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriRelCardinality
        esriRelCardinalityOneToOne = 1
        esriRelCardinalityOneToMany = 2
        esriRelCardinalityManyToMany = 3
    End Enum

    Public Interface IField
        ReadOnly Property Name() As String
        ReadOnly Property Type() As esriFieldType
    End Interface

    ''' <summary>
    ''' ArcObjects' IFieldEdit sets these through the write-only members Name_, Type_ and
    ''' IsNullable_, while this stub uses plain Name, Type and IsNullable properties.
    ''' </summary>
    Public Interface IFieldEdit
        Property IsNullable() As Boolean
        Property Name() As String
        Property Type() As esriFieldType
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
    End Interface

    Public Interface IRow
        ReadOnly Property Fields() As IFields
        Property Value(ByVal index As Integer) As Object
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IDataset
        ReadOnly Property Name() As String
        ReadOnly Property Category() As String
    End Interface

    Public Interface IGeoDataset
    End Interface

    Public Interface ITable
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal name As String) As Integer
        Sub AddField(ByVal field As IField)
        Sub DeleteField(ByVal field As IField)
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property ShapeType() As ESRI.ArcGIS.Geometry.esriGeometryType
        ReadOnly Property Fields() As IFields
        Function Update(ByVal filter As Object, ByVal recycling As Boolean) As ICursor
    End Interface

    Public Interface IObjectClassInfo2
        ReadOnly Property CanBypassEditSession() As Boolean
    End Interface

    Public Interface IVersionedObject
        ReadOnly Property IsRegisteredAsVersioned() As Boolean
    End Interface

    Public Interface IRelationshipClass
    End Interface

    Public Interface IMemoryRelationshipClassFactory
        Function Open(ByVal name As String, ByVal originClass As ITable, ByVal originPrimaryKey As String, _
                      ByVal destinationClass As ITable, ByVal originForeignKey As String, _
                      ByVal forwardLabel As String, ByVal backwardLabel As String, _
                      ByVal cardinality As esriRelCardinality) As IRelationshipClass
    End Interface

    Public Interface IRaster
    End Interface

    Public Class Field
        Implements IField, IFieldEdit
        Private m_name As String
        Private m_type As esriFieldType
        Private m_nullable As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal type As esriFieldType)
            m_name = name
            m_type = type
        End Sub

        Public Property Name() As String Implements IFieldEdit.Name
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property Type() As esriFieldType Implements IFieldEdit.Type
            Get
                Return m_type
            End Get
            Set(ByVal value As esriFieldType)
                m_type = value
            End Set
        End Property

        Public Property IsNullable() As Boolean Implements IFieldEdit.IsNullable
            Get
                Return m_nullable
            End Get
            Set(ByVal value As Boolean)
                m_nullable = value
            End Set
        End Property

        Private ReadOnly Property FieldName() As String Implements IField.Name
            Get
                Return m_name
            End Get
        End Property

        Private ReadOnly Property FieldType() As esriFieldType Implements IField.Type
            Get
                Return m_type
            End Get
        End Property
    End Class

    Friend Class Fields
        Implements IFields
        Private ReadOnly m_fields As IList(Of IField)

        Friend Sub New(ByVal fields As IList(Of IField))
            m_fields = fields
        End Sub

        Public ReadOnly Property FieldCount() As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        ''' <summary>The index of the field named so, ignoring case, or -1.</summary>
        Friend Function Find(ByVal name As String) As Integer
            For i As Integer = 0 To m_fields.Count - 1
                If String.Equals(m_fields(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    ''' <summary>A row whose columns lie in the value lists of one or more table rows; Nothing as a
    ''' source is a missing joined row, read as Null.</summary>
    Friend Class Row
        Implements IRow
        Private ReadOnly m_fields As IFields
        Private ReadOnly m_sources As List(Of Object)()
        Private ReadOnly m_indexes As Integer()

        Friend Sub New(ByVal fields As IFields, ByVal sources As List(Of Object)(), ByVal indexes As Integer())
            m_fields = fields
            m_sources = sources
            m_indexes = indexes
        End Sub

        Public ReadOnly Property Fields() As IFields Implements IRow.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value
            Get
                If m_sources(index) Is Nothing Then Return DBNull.Value
                Return m_sources(index)(m_indexes(index))
            End Get
            Set(ByVal value As Object)
                If m_sources(index) Is Nothing Then Throw New InvalidOperationException("The joined row is missing.")
                m_sources(index)(m_indexes(index)) = If(value, DBNull.Value)
            End Set
        End Property
    End Class

    Friend Class Cursor
        Implements ICursor
        Private ReadOnly m_rows As IEnumerator(Of IRow)

        Friend Sub New(ByVal rows As IEnumerable(Of IRow))
            m_rows = rows.GetEnumerator()
        End Sub

        Public Function NextRow() As IRow Implements ICursor.NextRow
            If m_rows.MoveNext() Then Return m_rows.Current
            Return Nothing
        End Function
    End Class

    ''' <summary>A table in memory: its fields and rows of values (DBNull.Value for Null).</summary>
    Public Class Table
        Implements ITable, IDataset
        Friend ReadOnly FieldList As New List(Of IField)
        Friend ReadOnly Rows As New List(Of List(Of Object))
        Private ReadOnly m_name As String
        Private ReadOnly m_category As String

        Public Sub New(ByVal name As String, ByVal category As String)
            m_name = name
            m_category = category
        End Sub

        Public ReadOnly Property Name() As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Category() As String Implements IDataset.Category
            Get
                Return m_category
            End Get
        End Property

        Public ReadOnly Property Fields() As IFields Implements ITable.Fields
            Get
                Return New Fields(FieldList)
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements ITable.FindField
            Return New Fields(FieldList).Find(name)
        End Function

        ''' <summary>Appends the field, with Null in every row.</summary>
        Public Sub AddField(ByVal field As IField) Implements ITable.AddField
            FieldList.Add(field)
            For Each values As List(Of Object) In Rows
                values.Add(DBNull.Value)
            Next
        End Sub

        Public Sub DeleteField(ByVal field As IField) Implements ITable.DeleteField
            Dim index As Integer = FieldList.IndexOf(field)
            If index < 0 Then Throw New ArgumentException("The field " & field.Name & " is not in " & m_name & ".")
            FieldList.RemoveAt(index)
            For Each values As List(Of Object) In Rows
                values.RemoveAt(index)
            Next
        End Sub

        ''' <summary>Appends a row; values are given in field order.</summary>
        Public Sub AddRow(ByVal ParamArray values() As Object)
            Rows.Add(New List(Of Object)(values))
        End Sub

        ''' <summary>A cursor over the rows, whose values can be set.</summary>
        Public Function Update(ByVal filter As Object, ByVal recycling As Boolean) As ICursor
            Dim fields As IFields = Me.Fields
            Dim indexes(FieldList.Count - 1) As Integer
            For i As Integer = 0 To indexes.Length - 1
                indexes(i) = i
            Next
            Dim result As New List(Of IRow)
            For Each values As List(Of Object) In Rows
                Dim sources(indexes.Length - 1) As List(Of Object)
                For i As Integer = 0 To sources.Length - 1
                    sources(i) = values
                Next
                result.Add(New Row(fields, sources, indexes))
            Next
            Return New Cursor(result)
        End Function
    End Class

    ''' <summary>A polygon feature class: an OID field, a Shape field holding each feature's ring
    ''' as x, y, x, y, ... and then the attributes.</summary>
    Public Class FeatureClass
        Inherits Table
        Implements IFeatureClass, IGeoDataset, IObjectClassInfo2
        Private ReadOnly m_canBypass As Boolean

        Public Sub New(ByVal name As String, ByVal category As String, Optional ByVal canBypassEditSession As Boolean = True)
            MyBase.New(name, category)
            m_canBypass = canBypassEditSession
            FieldList.Add(New Field("OBJECTID", esriFieldType.esriFieldTypeOID))
            FieldList.Add(New Field("Shape", esriFieldType.esriFieldTypeGeometry))
        End Sub

        Public ReadOnly Property ShapeType() As ESRI.ArcGIS.Geometry.esriGeometryType Implements IFeatureClass.ShapeType
            Get
                ' This stub always reports polygon, whatever the class holds; ArcObjects reports
                ' the geometry type the feature class was created with.
                Return ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Private Function UpdateFeatures(ByVal filter As Object, ByVal recycling As Boolean) As ICursor Implements IFeatureClass.Update
            Return Update(filter, recycling)
        End Function

        Private ReadOnly Property FeatureFields() As IFields Implements IFeatureClass.Fields
            Get
                Return Fields
            End Get
        End Property

        Public ReadOnly Property CanBypassEditSession() As Boolean Implements IObjectClassInfo2.CanBypassEditSession
            Get
                Return m_canBypass
            End Get
        End Property

        ''' <summary>Appends a feature: its ring, then its attributes in field order.</summary>
        Public Sub AddFeature(ByVal ring() As Double, ByVal ParamArray attributes() As Object)
            ' The stub sets the OID to the row count plus one when the feature is appended, while
            ' ArcObjects has the geodatabase assign object IDs.
            Dim values As New List(Of Object) From {Rows.Count + 1, ring}
            values.AddRange(attributes)
            Rows.Add(values)
        End Sub
    End Class

    ''' <summary>A feature class registered as versioned, which needs an edit session.</summary>
    Public Class VersionedFeatureClass
        Inherits FeatureClass
        Implements IVersionedObject

        Public Sub New(ByVal name As String, ByVal category As String)
            MyBase.New(name, category)
        End Sub

        Public ReadOnly Property IsRegisteredAsVersioned() As Boolean Implements IVersionedObject.IsRegisteredAsVersioned
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>Relates origin rows to destination rows whose foreign key equals their key.</summary>
    Friend Class MemoryRelationshipClass
        Implements IRelationshipClass
        Friend Origin As Table
        Friend OriginKey As String
        Friend Destination As Table
        Friend ForeignKey As String
    End Class

    Public Class MemoryRelationshipClassFactory
        Implements IMemoryRelationshipClassFactory
        Public Function Open(ByVal name As String, ByVal originClass As ITable, ByVal originPrimaryKey As String, _
                             ByVal destinationClass As ITable, ByVal originForeignKey As String, _
                             ByVal forwardLabel As String, ByVal backwardLabel As String, _
                             ByVal cardinality As esriRelCardinality) As IRelationshipClass Implements IMemoryRelationshipClassFactory.Open
            ' The name, both labels and the cardinality are ignored, and both tables must be this
            ' stub's Table or CType throws InvalidCastException; the ArcObjects factory stores the
            ' name, labels and cardinality and accepts any ITable.
            Return New MemoryRelationshipClass With {.Origin = CType(originClass, Table), .OriginKey = originPrimaryKey, _
                                                     .Destination = CType(destinationClass, Table), .ForeignKey = originForeignKey}
        End Function
    End Class

    ''' <summary>A grid of Doubles: row 0 northmost, (x, y) the lower-left corner.</summary>
    Public Class Raster
        Implements IRaster, IGeoDataset
        Friend ReadOnly Values(,) As Double
        Friend ReadOnly X As Double
        Friend ReadOnly Y As Double
        Friend ReadOnly CellSize As Double
        Friend ReadOnly NoData As Double

        Public Sub New(ByVal values(,) As Double, ByVal x As Double, ByVal y As Double, ByVal cellSize As Double, ByVal noData As Double)
            Me.Values = values
            Me.X = x
            Me.Y = y
            Me.CellSize = cellSize
            Me.NoData = noData
        End Sub

        Friend ReadOnly Property RowCount() As Integer
            Get
                Return Values.GetLength(0)
            End Get
        End Property

        Friend ReadOnly Property ColumnCount() As Integer
            Get
                Return Values.GetLength(1)
            End Get
        End Property

        ''' <summary>A raster of the same extent whose cells are computed from (row, column).</summary>
        Friend Function Map(ByVal cell As Func(Of Integer, Integer, Double)) As Raster
            Dim result(RowCount - 1, ColumnCount - 1) As Double
            For r As Integer = 0 To RowCount - 1
                For c As Integer = 0 To ColumnCount - 1
                    result(r, c) = If(Values(r, c) = NoData, NoData, cell(r, c))
                Next
            Next
            Return New Raster(result, X, Y, CellSize, NoData)
        End Function
    End Class
End Namespace
