Imports ESRI.ArcGIS.Geometry

Public Class GCSList
    Private _GCS As IGeographicCoordinateSystem
    ''' <summary>
    ''' List controls show this text, so GCS must be set before the item is displayed, or this call
    ''' throws.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _GCS.Name
    End Function

    Public ReadOnly Property FactoryCode() As Long
        Get
            Return _GCS.FactoryCode
        End Get
    End Property

    Public Property GCS() As IGeographicCoordinateSystem
        Get
            Return _GCS
        End Get
        Set(ByVal myGCS As IGeographicCoordinateSystem)
            _GCS = myGCS
        End Set
    End Property

End Class
