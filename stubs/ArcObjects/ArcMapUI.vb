' Stand-in for ArcObjects' ESRI.ArcGIS.ArcMapUI: the ArcMap document and the table window.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.ArcMapUI
    ''' <summary>Marks the application as ArcMap's.</summary>
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap() As IMap
    End Interface

    Public Class MxDocument
        Implements IMxDocument
        Private ReadOnly m_map As New Map

        ''' <summary>
        ''' The document holds one map and FocusMap always returns it, unlike ArcMap, whose document
        ''' can hold several maps and change the focus map.
        ''' </summary>
        Public ReadOnly Property FocusMap() As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property
    End Class

    Public Interface ITableWindow
        Property Table() As ITable
        Property Application() As IApplication
    End Interface

    ''' <summary>Keeps its table and application; it shows nothing.</summary>
    Public Class TableWindow
        Implements ITableWindow
        Private m_table As ITable
        Private m_application As IApplication

        Public Property Table() As ITable Implements ITableWindow.Table
            Get
                Return m_table
            End Get
            Set(ByVal value As ITable)
                m_table = value
            End Set
        End Property

        Public Property Application() As IApplication Implements ITableWindow.Application
            Get
                Return m_application
            End Get
            Set(ByVal value As IApplication)
                m_application = value
            End Set
        End Property
    End Class
End Namespace
