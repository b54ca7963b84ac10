' What the tests share: the map of the issues (Pulkovo 1942 GK zone 4, with layers in Web
' Mercator, WGS 1984 Web Mercator, WGS 1984, RD New and one without a spatial reference), the
' dialog opened on it as the command opens it, and the dialogs' private members.
Imports System.Reflection
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Host

    Function SampleMap() As Map
        Dim factory As New SpatialReferenceEnvironment
        Dim map As New Map(factory.CreateProjectedCoordinateSystem(28404))
        For Each code As Integer In {102113, 3857, 28992}
            map.AddLayer(New FeatureLayer(code.ToString(), factory.CreateProjectedCoordinateSystem(code)))
        Next
        map.AddLayer(New FeatureLayer("4326", factory.CreateGeographicCoordinateSystem(4326)))
        map.AddLayer(New FeatureLayer("none", Nothing))
        Return map
    End Function

    Function OpenDialog(ByVal map As Map) As frmGeoTransform
        Dim dialog As New frmGeoTransform
        dialog.MxDoc = New MxDocument(map)
        dialog.Show()
        Return dialog
    End Function

    Function Items(ByVal list As Object) As String()
        Return CType(list.Items, IEnumerable).Cast(Of Object)().Select(Function(item) item.ToString()).ToArray()
    End Function

    Sub SelectItem(ByVal list As ListControl, ByVal text As String)
        list.SelectedIndex = Array.IndexOf(Items(list), text)
    End Sub

    ''' <summary>Selects the item as a user's click does: the index changes, then the choice is committed.</summary>
    Sub Commit(ByVal combo As ComboBox, ByVal text As String)
        SelectItem(combo, text)
        Invoke(combo, "OnSelectionChangeCommitted", EventArgs.Empty)
    End Sub

    ''' <summary>Each entry of the set as "name direction".</summary>
    Function Entries(ByVal operations As IGeoTransformationOperationSet) As List(Of String)
        Dim found As New List(Of String)
        Dim direction As esriTransformDirection
        Dim transformation As IGeoTransformation = Nothing
        operations.Reset()
        operations.Next(direction, transformation)
        While transformation IsNot Nothing
            found.Add(transformation.Name & " " & direction.ToString())
            operations.Next(direction, transformation)
        End While
        Return found
    End Function

    Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

End Module
