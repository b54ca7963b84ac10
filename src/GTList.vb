' Wraps a geographic transformation so list controls can show it, with "<None>" standing for no
' transformation. Passing a transformation to the constructor or the GT setter also asks it for
' its source and target coordinate systems, which are cached and read back through GCSfrom and
' GCSto.
Imports ESRI.ArcGIS.Geometry

Public Class GTList
    Private _GT As IGeoTransformation
    Private pGCSfrom As IGeographicCoordinateSystem = Nothing
    Private pGCSto As IGeographicCoordinateSystem = Nothing

    ''' <summary>
    ''' An item with no transformation shows "&lt;None&gt;" instead of throwing.
    ''' </summary>
    Public Overrides Function ToString() As String
        If _GT IsNot Nothing Then
            Return _GT.Name
        Else
            Return "<None>"
        End If
    End Function

    Sub New()
        _GT = Nothing
    End Sub

    Sub New(ByVal pGT As IGeoTransformation)
        _GT = pGT
        ' get source and target GCS from GT
        If _GT IsNot Nothing Then
            Dim pobj1, pobj2 As ISpatialReference
            pobj1 = pGCSfrom
            pobj2 = pGCSto
            ' Both variables are filled by reference with the source and target spatial
            ' references, then copied into the cached fields.
            _GT.GetSpatialReferences(pobj1, pobj2)
            pGCSto = pobj2
            pGCSfrom = pobj1
        End If
    End Sub

    Public Property GT() As IGeoTransformation
        Get
            Return _GT
        End Get
        Set(ByVal myGT As IGeoTransformation)
            _GT = myGT
            ' get source and target GCS from GT
            If _GT IsNot Nothing Then
                Dim pobj1, pobj2 As ISpatialReference
                pobj1 = pGCSfrom
                pobj2 = pGCSto
                _GT.GetSpatialReferences(pobj1, pobj2)
                pGCSto = pobj2
                pGCSfrom = pobj1
            End If
        End Set
    End Property

    Public ReadOnly Property GCSfrom() As IGeographicCoordinateSystem
        Get
            Return pGCSfrom
        End Get
    End Property

    Public ReadOnly Property GCSto() As IGeographicCoordinateSystem
        Get
            Return pGCSto
        End Get
    End Property

End Class
