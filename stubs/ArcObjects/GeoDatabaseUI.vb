' Stand-in for ArcObjects' ESRI.ArcGIS.GeoDatabaseUI: the field calculator, which runs its
' pre-expression and expression (see Script.vb) on every row of its cursor.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoDatabaseUI
    Public Interface ICalculator
        Property Cursor() As ICursor
        Property ShowErrorPrompt() As Boolean
        Property Expression() As String
        Property PreExpression() As String
        Property Field() As String
        Function Calculate() As ICursor
    End Interface

    Public Class Calculator
        Implements ICalculator
        Private m_cursor As ICursor
        Private m_showErrorPrompt As Boolean
        Private m_expression As String
        Private m_preExpression As String = ""
        Private m_field As String

        Public Property Cursor() As ICursor Implements ICalculator.Cursor
            Get
                Return m_cursor
            End Get
            Set(ByVal value As ICursor)
                m_cursor = value
            End Set
        End Property

        Public Property ShowErrorPrompt() As Boolean Implements ICalculator.ShowErrorPrompt
            Get
                Return m_showErrorPrompt
            End Get
            Set(ByVal value As Boolean)
                m_showErrorPrompt = value
            End Set
        End Property

        Public Property Expression() As String Implements ICalculator.Expression
            Get
                Return m_expression
            End Get
            Set(ByVal value As String)
                m_expression = value
            End Set
        End Property

        Public Property PreExpression() As String Implements ICalculator.PreExpression
            Get
                Return m_preExpression
            End Get
            Set(ByVal value As String)
                m_preExpression = value
            End Set
        End Property

        Public Property Field() As String Implements ICalculator.Field
            Get
                Return m_field
            End Get
            Set(ByVal value As String)
                m_field = value
            End Set
        End Property

        ''' <summary>Walks the cursor to its end, storing the expression's value in Field; a row whose
        ''' referenced field is Null gets Null. [T:F] and [T.F] name field F of table T.</summary>
        Public Function Calculate() As ICursor Implements ICalculator.Calculate
            Dim statements As Action(Of Script.Scope) = Script.CompileStatements(m_preExpression)
            Dim evaluate As Func(Of Script.Scope, Object) = Script.CompileExpression(m_expression)
            Dim row As IRow = m_cursor.NextRow()
            While row IsNot Nothing
                Dim fields As Fields = CType(row.Fields, Fields)
                Dim target As Integer = FieldIndex(fields, m_field)
                Dim current As IRow = row
                Dim scope As New Script.Scope With {.Reference = Function(name) current.Value(FieldIndex(fields, name.Replace(":"c, "."c)))}
                ' ShowErrorPrompt is never read, so any error other than Script.NullValue leaves
                ' the loop as an exception, while ArcMap's calculator shows an error prompt when
                ' the property is True.
                Try
                    statements(scope)
                    Dim result As Object = evaluate(scope)
                    If fields.Field(target).Type = esriFieldType.esriFieldTypeDouble Then result = CDbl(result)
                    row.Value(target) = result
                Catch ex As Script.NullValue
                    row.Value(target) = DBNull.Value
                End Try
                row = m_cursor.NextRow()
            End While
            Return m_cursor
        End Function

        Private Shared Function FieldIndex(ByVal fields As Fields, ByVal name As String) As Integer
            Dim index As Integer = fields.Find(name)
            If index < 0 Then Throw New ArgumentException("Field not found: " & name)
            Return index
        End Function
    End Class
End Namespace
