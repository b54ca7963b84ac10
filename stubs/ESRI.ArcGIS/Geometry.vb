' Stand-in for ArcGIS (ESRI.ArcGIS.Geometry): coordinate systems, geographic transformations and
' their operation sets, and a spatial reference environment over a small table of EPSG and ArcGIS
' codes.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriTransformDirection
        esriTransformForward = 0
        esriTransformReverse = 1
    End Enum

    Public Enum esriSRGeoTransformationType
        esriSRGeoTransformation_Pulkovo_1942_To_WGS_1984 = 1254
        esriSRGeoTransformation_Pulkovo_1942_To_WGS_1984_12 = 1334
        esriSRGeoTransformation_Pulkovo_1942_To_WGS_1984_10 = 1303
        esriSRGeoTransformation_WGS_1984_Major_Auxiliary_Sphere_To_WGS_1984 = 108100
        esriSRGeoTransformation_NAD_1927_To_NAD_1983_NADCON = 1241
        esriSRGeoTransformation_NTF_Paris_To_NTF = 1763
        esriSRGeoTransformation_Amersfoort_To_ETRS_1989_2 = 1066
    End Enum

    Public Interface ISpatialReference
        ReadOnly Property Name() As String
        ReadOnly Property FactoryCode() As Integer
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property GeographicCoordinateSystem() As IGeographicCoordinateSystem
    End Interface

    ''' <summary>
    ''' A coordinate system of the table. Two are equal when they are of one kind, code and name,
    ''' even when they are different objects.
    ''' </summary>
    Public MustInherit Class CoordinateSystem
        Implements ISpatialReference, IClone

        Private ReadOnly _code As Integer
        Private ReadOnly _name As String

        Protected Sub New(ByVal code As Integer, ByVal name As String)
            _code = code
            _name = name
        End Sub

        Public ReadOnly Property Name() As String Implements ISpatialReference.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FactoryCode() As Integer Implements ISpatialReference.FactoryCode
            Get
                Return _code
            End Get
        End Property

        Public Function IsEqual(ByVal other As IClone) As Boolean Implements IClone.IsEqual
            Dim system As CoordinateSystem = TryCast(other, CoordinateSystem)
            Return system IsNot Nothing AndAlso system.GetType() Is Me.GetType() AndAlso
                system._code = _code AndAlso system._name = _name
        End Function
    End Class

    Public Class GeographicCoordinateSystem
        Inherits CoordinateSystem
        Implements IGeographicCoordinateSystem

        Public Sub New(ByVal code As Integer, ByVal name As String)
            MyBase.New(code, name)
        End Sub
    End Class

    ''' <summary>The system of a map that has no known coordinate system.</summary>
    Public Class UnknownCoordinateSystem
        Inherits CoordinateSystem

        Public Sub New()
            MyBase.New(0, "Unknown")
        End Sub
    End Class

    Public Class ProjectedCoordinateSystem
        Inherits CoordinateSystem
        Implements IProjectedCoordinateSystem

        Private ReadOnly _geographic As IGeographicCoordinateSystem

        Public Sub New(ByVal code As Integer, ByVal name As String, ByVal geographic As IGeographicCoordinateSystem)
            MyBase.New(code, name)
            _geographic = geographic
        End Sub

        Public ReadOnly Property GeographicCoordinateSystem() As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Return _geographic
            End Get
        End Property
    End Class

    Public Interface IGeoTransformation
        Property Name() As String
        ''' <summary>The systems in forward order: the one it converts from, then the one it converts into.</summary>
        Sub GetSpatialReferences(ByRef fromSpatialReference As ISpatialReference, ByRef toSpatialReference As ISpatialReference)
    End Interface

    Public Interface IMolodenskyTransformation
        Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double)
    End Interface

    Public Interface IGeocentricTranslation
        Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double)
    End Interface

    Public Interface ICoordinateFrameTransformation
        Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double)
    End Interface

    Public Interface IPositionVectorTransformation
        Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double)
    End Interface

    Public Interface IMolodenskyBadekasTransformation
        Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double,
                          ByRef xcr As Double, ByRef ycr As Double, ByRef zcr As Double)
    End Interface

    Public Interface IGridTransformation
        ReadOnly Property GridDatasetName() As String
    End Interface

    Public Interface ILongitudeRotationTransformation
        ReadOnly Property Rotation() As Double
    End Interface

    ''' <summary>
    ''' A transformation between two geographic systems by one method, with that method's parameters.
    ''' </summary>
    Public MustInherit Class MethodGeoTransformation
        Implements IGeoTransformation

        Private ReadOnly _from As ISpatialReference
        Private ReadOnly _to As ISpatialReference
        Protected ReadOnly Parameters As Double()

        Protected Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal ParamArray parameters As Double())
            Me.Name = name
            _from = fromSystem
            _to = toSystem
            Me.Parameters = parameters
        End Sub

        Public Property Name() As String Implements IGeoTransformation.Name

        Public Sub GetSpatialReferences(ByRef fromSpatialReference As ISpatialReference, ByRef toSpatialReference As ISpatialReference) Implements IGeoTransformation.GetSpatialReferences
            fromSpatialReference = _from
            toSpatialReference = _to
        End Sub

        Protected Sub GetSevenParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double)
            dx = Parameters(0) : dy = Parameters(1) : dz = Parameters(2)
            rx = Parameters(3) : ry = Parameters(4) : rz = Parameters(5) : scaleDifference = Parameters(6)
        End Sub
    End Class

    Public Class GeocentricTranslation
        Inherits MethodGeoTransformation
        Implements IGeocentricTranslation

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
            MyBase.New(name, fromSystem, toSystem, dx, dy, dz)
        End Sub

        Public Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double) Implements IGeocentricTranslation.GetParameters
            dx = Parameters(0) : dy = Parameters(1) : dz = Parameters(2)
        End Sub
    End Class

    Public Class CoordinateFrameTransformation
        Inherits MethodGeoTransformation
        Implements ICoordinateFrameTransformation

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal ParamArray parameters As Double())
            MyBase.New(name, fromSystem, toSystem, parameters)
        End Sub

        Public Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double) Implements ICoordinateFrameTransformation.GetParameters
            GetSevenParameters(dx, dy, dz, rx, ry, rz, scaleDifference)
        End Sub
    End Class

    Public Class PositionVectorTransformation
        Inherits MethodGeoTransformation
        Implements IPositionVectorTransformation

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal ParamArray parameters As Double())
            MyBase.New(name, fromSystem, toSystem, parameters)
        End Sub

        Public Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double) Implements IPositionVectorTransformation.GetParameters
            GetSevenParameters(dx, dy, dz, rx, ry, rz, scaleDifference)
        End Sub
    End Class

    Public Class MolodenskyBadekasTransformation
        Inherits MethodGeoTransformation
        Implements IMolodenskyBadekasTransformation

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal ParamArray parameters As Double())
            MyBase.New(name, fromSystem, toSystem, parameters)
        End Sub

        Public Sub GetParameters(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef scaleDifference As Double,
                                 ByRef xcr As Double, ByRef ycr As Double, ByRef zcr As Double) Implements IMolodenskyBadekasTransformation.GetParameters
            GetSevenParameters(dx, dy, dz, rx, ry, rz, scaleDifference)
            xcr = Parameters(7) : ycr = Parameters(8) : zcr = Parameters(9)
        End Sub
    End Class

    Public Class GridTransformation
        Inherits MethodGeoTransformation
        Implements IGridTransformation

        Private ReadOnly _grid As String

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal grid As String)
            MyBase.New(name, fromSystem, toSystem)
            _grid = grid
        End Sub

        Public ReadOnly Property GridDatasetName() As String Implements IGridTransformation.GridDatasetName
            Get
                Return _grid
            End Get
        End Property
    End Class

    Public Class LongitudeRotationTransformation
        Inherits MethodGeoTransformation
        Implements ILongitudeRotationTransformation

        Public Sub New(ByVal name As String, ByVal fromSystem As ISpatialReference, ByVal toSystem As ISpatialReference, ByVal rotation As Double)
            MyBase.New(name, fromSystem, toSystem, rotation)
        End Sub

        Public ReadOnly Property Rotation() As Double Implements ILongitudeRotationTransformation.Rotation
            Get
                Return Parameters(0)
            End Get
        End Property
    End Class

    Public Interface ICompositeGeoTransformation
        Sub Add(ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation)
        ReadOnly Property Count() As Integer
        ReadOnly Property GeoTransformation(ByVal index As Integer) As IGeoTransformation
    End Interface

    ''' <summary>
    ''' Steps run one after another, each in its own direction: the composite converts from the first
    ''' step's start into the last step's end.
    ''' </summary>
    Public Class CompositeGeoTransformation
        Implements ICompositeGeoTransformation, IGeoTransformation

        Private ReadOnly _steps As New List(Of IGeoTransformation)
        Private ReadOnly _directions As New List(Of esriTransformDirection)

        Public Property Name() As String Implements IGeoTransformation.Name

        Public Sub Add(ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation) Implements ICompositeGeoTransformation.Add
            _directions.Add(direction)
            _steps.Add(transformation)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ICompositeGeoTransformation.Count
            Get
                Return _steps.Count
            End Get
        End Property

        Public ReadOnly Property GeoTransformation(ByVal index As Integer) As IGeoTransformation Implements ICompositeGeoTransformation.GeoTransformation
            Get
                Return _steps(index)
            End Get
        End Property

        Public Sub GetSpatialReferences(ByRef fromSpatialReference As ISpatialReference, ByRef toSpatialReference As ISpatialReference) Implements IGeoTransformation.GetSpatialReferences
            Dim first As ISpatialReference = Nothing, last As ISpatialReference = Nothing
            _steps(0).GetSpatialReferences(first, last)
            fromSpatialReference = If(_directions(0) = esriTransformDirection.esriTransformForward, first, last)
            _steps(_steps.Count - 1).GetSpatialReferences(first, last)
            toSpatialReference = If(_directions(_steps.Count - 1) = esriTransformDirection.esriTransformForward, last, first)
        End Sub
    End Class

    Public Interface IGeoTransformationOperationSet
        Sub [Set](ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation)
        Sub Remove(ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation)
        Sub RemoveAll()
        Sub Reset()
        Sub [Next](ByRef direction As esriTransformDirection, ByRef transformation As IGeoTransformation)
    End Interface

    ''' <summary>
    ''' The transformations to use, one for each conversion from one system into another: a
    ''' transformation used forward converts from its start into its end, used in reverse the other
    ''' way. Set replaces the one that the set held for the same conversion.
    ''' </summary>
    Public Class GeoTransformationOperationSet
        Implements IGeoTransformationOperationSet

        Private ReadOnly _directions As New List(Of esriTransformDirection)
        Private ReadOnly _transformations As New List(Of IGeoTransformation)
        Private _position As Integer

        Public Sub [Set](ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation) Implements IGeoTransformationOperationSet.Set
            For i As Integer = _transformations.Count - 1 To 0 Step -1
                If Conversion(_directions(i), _transformations(i)) = Conversion(direction, transformation) Then RemoveAt(i)
            Next
            _directions.Add(direction)
            _transformations.Add(transformation)
        End Sub

        Public Sub Remove(ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation) Implements IGeoTransformationOperationSet.Remove
            For i As Integer = _transformations.Count - 1 To 0 Step -1
                If _directions(i) = direction AndAlso _transformations(i) Is transformation Then RemoveAt(i)
            Next
        End Sub

        Public Sub RemoveAll() Implements IGeoTransformationOperationSet.RemoveAll
            _directions.Clear()
            _transformations.Clear()
        End Sub

        Public Sub Reset() Implements IGeoTransformationOperationSet.Reset
            _position = 0
        End Sub

        ''' <summary>Gives Nothing as the transformation once the set is exhausted.</summary>
        Public Sub [Next](ByRef direction As esriTransformDirection, ByRef transformation As IGeoTransformation) Implements IGeoTransformationOperationSet.Next
            transformation = Nothing
            If _position >= _transformations.Count Then Return
            direction = _directions(_position)
            transformation = _transformations(_position)
            _position += 1
        End Sub

        Private Sub RemoveAt(ByVal index As Integer)
            _directions.RemoveAt(index)
            _transformations.RemoveAt(index)
            If index < _position Then _position -= 1
        End Sub

        ''' <summary>The codes of the system converted from and the one converted into.</summary>
        Private Shared Function Conversion(ByVal direction As esriTransformDirection, ByVal transformation As IGeoTransformation) As String
            Dim fromSystem As ISpatialReference = Nothing, toSystem As ISpatialReference = Nothing
            transformation.GetSpatialReferences(fromSystem, toSystem)
            If direction = esriTransformDirection.esriTransformReverse Then Return toSystem.FactoryCode & ">" & fromSystem.FactoryCode
            Return fromSystem.FactoryCode & ">" & toSystem.FactoryCode
        End Function
    End Class

    Public Interface ISpatialReferenceFactory2
        ReadOnly Property GeoTransformationDefaults() As IGeoTransformationOperationSet
        Function CreatePredefinedGeographicTransformations() As ISet
        Function CreateGeoTransformation(ByVal code As Integer) As IGeoTransformation
        Function CreateGeographicCoordinateSystem(ByVal code As Integer) As IGeographicCoordinateSystem
        Function CreateProjectedCoordinateSystem(ByVal code As Integer) As IProjectedCoordinateSystem
    End Interface

    ''' <summary>
    ''' Makes the systems and transformations of its table; a code that the table lacks throws. The
    ''' environment is one for the whole process, and so is its set of default transformations.
    ''' </summary>
    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory2

        Private Shared ReadOnly Defaults As New GeoTransformationOperationSet
        Private Shared ReadOnly TransformationCodes As Integer() = {1254, 1334, 1303, 108100, 1241, 1763, 1066}

        Public ReadOnly Property GeoTransformationDefaults() As IGeoTransformationOperationSet Implements ISpatialReferenceFactory2.GeoTransformationDefaults
            Get
                Return Defaults
            End Get
        End Property

        Public Function CreatePredefinedGeographicTransformations() As ISet Implements ISpatialReferenceFactory2.CreatePredefinedGeographicTransformations
            Dim transformations As New SetClass
            ' Only the seven codes of TransformationCodes go into the set, where ArcGIS gives
            ' every predefined geographic transformation it knows.
            For Each code As Integer In TransformationCodes
                transformations.Add(CreateGeoTransformation(code))
            Next
            Return transformations
        End Function

        Public Function CreateGeographicCoordinateSystem(ByVal code As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory2.CreateGeographicCoordinateSystem
            ' The table holds nine geographic codes. ArcGIS makes any predefined geographic system
            ' from its code, but here any other number, such as 4230, falls through to the
            ' ArgumentException below.
            Select Case code
                Case 4326 : Return New GeographicCoordinateSystem(code, "GCS_WGS_1984")
                Case 4284 : Return New GeographicCoordinateSystem(code, "GCS_Pulkovo_1942")
                Case 104199 : Return New GeographicCoordinateSystem(code, "GCS_WGS_1984_Major_Auxiliary_Sphere")
                Case 4267 : Return New GeographicCoordinateSystem(code, "GCS_North_American_1927")
                Case 4269 : Return New GeographicCoordinateSystem(code, "GCS_North_American_1983")
                Case 4807 : Return New GeographicCoordinateSystem(code, "GCS_NTF_Paris")
                Case 4275 : Return New GeographicCoordinateSystem(code, "GCS_NTF")
                Case 4289 : Return New GeographicCoordinateSystem(code, "GCS_Amersfoort")
                Case 4258 : Return New GeographicCoordinateSystem(code, "GCS_ETRS_1989")
            End Select
            Throw New ArgumentException("No geographic coordinate system has the code " & code)
        End Function

        Public Function CreateProjectedCoordinateSystem(ByVal code As Integer) As IProjectedCoordinateSystem Implements ISpatialReferenceFactory2.CreateProjectedCoordinateSystem
            ' Only these four projected codes exist here, each built on a system of the geographic
            ' table, so 28404 gets GCS_Pulkovo_1942 from 4284. ArcGIS makes any predefined
            ' projected system, while here every other code throws.
            Select Case code
                Case 3857 : Return New ProjectedCoordinateSystem(code, "WGS_1984_Web_Mercator_Auxiliary_Sphere", CreateGeographicCoordinateSystem(4326))
                Case 102113 : Return New ProjectedCoordinateSystem(code, "WGS_1984_Web_Mercator", CreateGeographicCoordinateSystem(104199))
                Case 28404 : Return New ProjectedCoordinateSystem(code, "Pulkovo_1942_GK_Zone_4", CreateGeographicCoordinateSystem(4284))
                Case 28992 : Return New ProjectedCoordinateSystem(code, "RD_New", CreateGeographicCoordinateSystem(4289))
            End Select
            Throw New ArgumentException("No projected coordinate system has the code " & code)
        End Function

        Public Function CreateGeoTransformation(ByVal code As Integer) As IGeoTransformation Implements ISpatialReferenceFactory2.CreateGeoTransformation
            ' Only the seven codes of esriSRGeoTransformationType are known here. ArcGIS builds
            ' any predefined transformation from its code, while here every other code reaches the
            ' ArgumentException below.
            Select Case code
                Case 1254
                    Return New GeocentricTranslation("Pulkovo_1942_To_WGS_1984", Gcs(4284), Gcs(4326), 28, -130, -95)
                Case 1334
                    Return New CoordinateFrameTransformation("Pulkovo_1942_To_WGS_1984_12", Gcs(4284), Gcs(4326),
                                                             21.58719, -97.54127, -60.92546, -1.01378, -0.58117, -0.2348, -4.6121)
                Case 1303
                    Return New PositionVectorTransformation("Pulkovo_1942_To_WGS_1984_10", Gcs(4284), Gcs(4326),
                                                            43.822, -108.842, -119.585, 1.455, -0.761, 0.737, 0.549)
                Case 108100
                    Return New GeocentricTranslation("WGS_1984_Major_Auxiliary_Sphere_To_WGS_1984", Gcs(104199), Gcs(4326), 0, 0, 0)
                Case 1241
                    Return New GridTransformation("NAD_1927_To_NAD_1983_NADCON", Gcs(4267), Gcs(4269), "conus")
                Case 1763
                    Return New LongitudeRotationTransformation("NTF_Paris_To_NTF", Gcs(4807), Gcs(4275), 2.33722917)
                Case 1066
                    Return New MolodenskyBadekasTransformation("Amersfoort_To_ETRS_1989_2", Gcs(4289), Gcs(4258),
                                                               593.032, 26.0, 478.741, 1.9848, -1.7439, 9.0587, 4.0772, 3903453.148, 368135.313, 5012970.306)
            End Select
            Throw New ArgumentException("No geographic transformation has the code " & code)
        End Function

        Private Function Gcs(ByVal code As Integer) As IGeographicCoordinateSystem
            Return CreateGeographicCoordinateSystem(code)
        End Function
    End Class

    Public Class SpatialReferenceEnvironmentClass
        Inherits SpatialReferenceEnvironment
    End Class

End Namespace
