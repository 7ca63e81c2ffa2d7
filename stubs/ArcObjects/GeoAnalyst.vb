' Stand-in for ArcObjects' ESRI.ArcGIS.GeoAnalyst: feature class descriptors that make zones of
' features, and the slope units.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoAnalyst
    Public Enum esriGeoAnalysisSlopeEnum
        esriGeoAnalysisSlopeDegrees = 1
        esriGeoAnalysisSlopePercentrise = 2
    End Enum

    Public Interface IFeatureClassDescriptor
        Sub Create(ByVal featureClass As IFeatureClass, ByVal queryFilter As Object, ByVal fieldName As String)
    End Interface

    ''' <summary>Zones: the features of a class, each valued by one of its fields.</summary>
    Public Class FeatureClassDescriptor
        Implements IFeatureClassDescriptor, IGeoDataset
        Friend FeatureClass As FeatureClass
        Friend FieldName As String

        Public Sub Create(ByVal featureClass As IFeatureClass, ByVal queryFilter As Object, ByVal fieldName As String) Implements IFeatureClassDescriptor.Create
            Me.FeatureClass = CType(featureClass, FeatureClass)
            Me.FieldName = fieldName
        End Sub
    End Class
End Namespace
