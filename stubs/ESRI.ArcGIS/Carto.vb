' Stand-in for ArcGIS (ESRI.ArcGIS.Carto, Geodatabase, ArcMapUI and Framework): the map, layer,
' document and application types that ArcMap hands to GeoTransform.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface ILayer
        ReadOnly Property Name() As String
    End Interface

    <Guid("6CA416B1-E160-11D2-9F4E-00C04F6BC78E")>
    Public Interface IDataLayer
    End Interface

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Interface IMap
        ''' <summary>The layers that implement the interface whose GUID the UID names.</summary>
        ReadOnly Property Layers(ByVal uid As IUID, ByVal recursive As Boolean) As IEnumLayer
        ReadOnly Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IActiveView
        Sub Refresh()
    End Interface

    Public Interface IMapGeographicTransformations
        ReadOnly Property GeographicTransformations() As IGeoTransformationOperationSet
    End Interface

    ''' <summary>
    ''' A map of layers with its spatial reference and its own geographic transformations. Refresh
    ''' raises Refreshed, on which the host redraws. A map has no group layers, so every search is
    ''' recursive.
    ''' </summary>
    Public Class Map
        Implements IMap, IActiveView, IMapGeographicTransformations

        Private ReadOnly _layers As New List(Of ILayer)
        Private ReadOnly _spatialReference As ISpatialReference
        Private ReadOnly _transformations As New GeoTransformationOperationSet

        Public Event Refreshed()

        Public Sub New(ByVal spatialReference As ISpatialReference)
            _spatialReference = spatialReference
        End Sub

        Public Sub AddLayer(ByVal layer As ILayer)
            _layers.Add(layer)
        End Sub

        Public ReadOnly Property Layers(ByVal uid As IUID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' A uid of Nothing fails here on uid.Value, while ArcGIS takes a null uid as a
                ' request for every layer of the map. In this stub only a UID whose Value is a
                ' GUID string works, and a layer matches when one of its interfaces carries that
                ' GUID.
                Dim wanted As New Guid(CStr(uid.Value))
                Return New EnumLayer(_layers.Where(Function(layer) layer.GetType().GetInterfaces().Any(Function(i) i.GUID = wanted)).ToList())
            End Get
        End Property

        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IMap.SpatialReference
            Get
                Return _spatialReference
            End Get
        End Property

        Public ReadOnly Property GeographicTransformations() As IGeoTransformationOperationSet Implements IMapGeographicTransformations.GeographicTransformations
            Get
                Return _transformations
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Refreshed()
        End Sub

        Private Class EnumLayer
            Implements IEnumLayer

            Private ReadOnly _layers As List(Of ILayer)
            Private _position As Integer

            Public Sub New(ByVal layers As List(Of ILayer))
                _layers = layers
            End Sub

            Public Sub Reset() Implements IEnumLayer.Reset
                _position = 0
            End Sub

            Public Function [Next]() As ILayer Implements IEnumLayer.Next
                If _position >= _layers.Count Then Return Nothing
                _position += 1
                Return _layers(_position - 1)
            End Function
        End Class
    End Class

    ''' <summary>A data layer: a name and the spatial reference of its data (Nothing where it has none).</summary>
    Public Class FeatureLayer
        Implements ILayer, IDataLayer, IGeoDataset

        Private ReadOnly _name As String
        Private ReadOnly _spatialReference As ISpatialReference

        Public Sub New(ByVal name As String, ByVal spatialReference As ISpatialReference)
            _name = name
            _spatialReference = spatialReference
        End Sub

        Public ReadOnly Property Name() As String Implements ILayer.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property SpatialReference() As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return _spatialReference
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference() As ISpatialReference
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Framework

    Public Interface IDocument
    End Interface

    Public Interface IApplication
        ReadOnly Property Document() As IDocument
        ReadOnly Property hWnd() As Integer
    End Interface

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap() As IMap
        ReadOnly Property ActiveView() As IActiveView
    End Interface

    ''' <summary>A document in data view: its active view is its focus map.</summary>
    Public Class MxDocument
        Implements IMxDocument, IDocument

        Private ReadOnly _map As Map

        Public Sub New(ByVal map As Map)
            _map = map
        End Sub

        Public ReadOnly Property FocusMap() As IMap Implements IMxDocument.FocusMap
            Get
                Return _map
            End Get
        End Property

        Public ReadOnly Property ActiveView() As IActiveView Implements IMxDocument.ActiveView
            Get
                Return _map
            End Get
        End Property
    End Class

End Namespace
