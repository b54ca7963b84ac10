' Stand-in for ArcGIS (ESRI.ArcGIS.esriSystem): the set, UID and clone types that GeoTransform calls.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface ISet
        Sub Add(ByVal unk As Object)
        Sub Reset()
        Function [Next]() As Object
    End Interface

    ''' <summary>
    ''' Gives its objects in the order they were added; Next gives Nothing once all are given.
    ''' </summary>
    Public Class SetClass
        Implements ISet

        Private ReadOnly _items As New List(Of Object)
        Private _position As Integer

        Public Sub Add(ByVal unk As Object) Implements ISet.Add
            _items.Add(unk)
        End Sub

        Public Sub Reset() Implements ISet.Reset
            _position = 0
        End Sub

        Public Function [Next]() As Object Implements ISet.Next
            If _position >= _items.Count Then Return Nothing
            _position += 1
            Return _items(_position - 1)
        End Function
    End Class

    Public Interface IUID
        Property Value() As Object
    End Interface

    Public Class UID
        Implements IUID

        Public Property Value() As Object Implements IUID.Value
    End Class

    Public Interface IClone
        Function IsEqual(ByVal other As IClone) As Boolean
    End Interface

End Namespace
