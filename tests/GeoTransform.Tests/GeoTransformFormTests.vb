Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Tests frmGeoTransform on the sample map. It covers the lists it fills, the text it shows, the
''' working set it edits, and how OK, Cancel and the composite button reach the map.
''' </summary>
Public Class GeoTransformFormTests

    Private Const Forward As esriTransformDirection = esriTransformDirection.esriTransformForward
    Private Const Reverse As esriTransformDirection = esriTransformDirection.esriTransformReverse
    Private ReadOnly Factory As New SpatialReferenceEnvironment

    <Fact>
    Public Sub ConvertFromListsEachGeographicSystemOfTheLayersOnceAndIntoShowsTheMaps()
        Using dialog As frmGeoTransform = OpenDialog(SampleMap())
            ' Five layers give three names: a system shared by two layers appears once, and the
            ' layer without a spatial reference adds nothing. The first name is selected on
            ' opening.
            Assert.Equal({"GCS_WGS_1984_Major_Auxiliary_Sphere", "GCS_WGS_1984", "GCS_Amersfoort"}, Items(dialog.lstGCS))
            Assert.Equal(0, dialog.lstGCS.SelectedIndex)
            ' The map's projected system is shown by its geographic one.
            Assert.Equal("GCS_Pulkovo_1942", dialog.txtMapGCS.Text)
        End Using

        ' A map whose system is unknown has nothing to convert into.
        Using dialog As frmGeoTransform = OpenDialog(UnknownMap())
            ' With an unknown map system the box is blank and only "<None>" is offered.
            Assert.Equal({"GCS_WGS_1984"}, Items(dialog.lstGCS))
            Assert.Equal("", dialog.txtMapGCS.Text)
            Assert.Equal({"<None>"}, Items(dialog.cmbGeoTransform))
        End Using
    End Sub

    Private Function UnknownMap() As Map
        Dim map As New Map(New UnknownCoordinateSystem)
        map.AddLayer(New FeatureLayer("4326", Factory.CreateGeographicCoordinateSystem(4326)))
        Return map
    End Function

    <Fact>
    Public Sub UsingListsThePredefinedThenTheMapsOwnTransformationsAndSelectsTheOneInUse()
        Dim map As Map = SampleMap()
        ' A renamed copy is set in the forward direction only, so it counts as the map's own
        ' transformation.
        Dim own As IGeoTransformation = Factory.CreateGeoTransformation(1254)
        own.Name = "Own_Pulkovo_To_WGS"
        map.GeographicTransformations.Set(Forward, own)
        Using dialog As frmGeoTransform = OpenDialog(map)
            SelectItem(dialog.lstGCS, "GCS_WGS_1984")
            ' "<None>" comes first, then the map's own entry, then the predefined ones that join
            ' the two systems.
            Assert.Equal({"<None>", "Own_Pulkovo_To_WGS", "Pulkovo_1942_To_WGS_1984", "Pulkovo_1942_To_WGS_1984_10", "Pulkovo_1942_To_WGS_1984_12"},
                         Items(dialog.cmbGeoTransform))
            ' The entry the map already uses is the one selected.
            Assert.Equal("Own_Pulkovo_To_WGS", dialog.cmbGeoTransform.Text)

            SelectItem(dialog.lstGCS, "GCS_Amersfoort")
            ' No transformation joins Amersfoort and the map's system, so only "<None>" is listed
            ' and selected.
            Assert.Equal({"<None>"}, Items(dialog.cmbGeoTransform))
            Assert.Equal(0, dialog.cmbGeoTransform.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub MethodShowsTheSelectedTransformationAndNoneLeavesItBlank()
        Using dialog As frmGeoTransform = OpenDialog(SampleMap())
            SelectItem(dialog.lstGCS, "GCS_WGS_1984")
            SelectItem(dialog.cmbGeoTransform, "Pulkovo_1942_To_WGS_1984")
            ' The label holds three lines, each ending in a line break: name, method, then
            ' parameters.
            Assert.Equal("Pulkovo_1942_To_WGS_1984" & vbCrLf & "GeocentricTranslation" & vbCrLf & "Dx = 28, Dy = -130, Dz=-95" & vbCrLf, dialog.lblMethod.Text)

            SelectItem(dialog.cmbGeoTransform, "<None>")
            Assert.Equal("", dialog.lblMethod.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ACommittedChoiceReplacesThePreviousInBothDirectionsAndNoneOnlyDrops()
        Using dialog As frmGeoTransform = OpenDialog(SampleMap())
            ' The working set is fetched once and asserted later, so the dialog must change this
            ' same object rather than replace it.
            Dim working As IGeoTransformationOperationSet = Field(dialog, "pNewMapGTOS")
            SelectItem(dialog.lstGCS, "GCS_WGS_1984")
            Commit(dialog.cmbGeoTransform, "Pulkovo_1942_To_WGS_1984_10")
            ' The second commit replaces the first: "_10" is gone and the new one is held forward
            ' and reverse.
            Commit(dialog.cmbGeoTransform, "Pulkovo_1942_To_WGS_1984")
            Assert.Equal({"Pulkovo_1942_To_WGS_1984 esriTransformForward", "Pulkovo_1942_To_WGS_1984 esriTransformReverse"}, Entries(working))

            ' Committing "<None>" only removes entries and adds none.
            Commit(dialog.cmbGeoTransform, "<None>")
            Assert.Empty(Entries(working))
        End Using
    End Sub

    <Fact>
    Public Sub OkAppliesTheWorkingSetToTheMapAndRefreshesItCancelLeavesTheMap()
        Dim map As Map = SampleMap()
        Dim refreshes As Integer
        ' Counts map refreshes, so the test can check OK refreshes exactly once and Cancel not at
        ' all.
        AddHandler map.Refreshed, Sub() refreshes += 1
        Dim dialog As frmGeoTransform = OpenDialog(map)
        SelectItem(dialog.lstGCS, "GCS_WGS_1984")
        Commit(dialog.cmbGeoTransform, "Pulkovo_1942_To_WGS_1984_12")
        ' Cancel disposes the dialog and leaves the map's set empty despite the commit.
        dialog.cmdCancel.PerformClick()
        Assert.True(dialog.IsDisposed)
        Assert.Empty(Entries(map.GeographicTransformations))

        dialog = OpenDialog(map)
        SelectItem(dialog.lstGCS, "GCS_WGS_1984")
        Commit(dialog.cmbGeoTransform, "Pulkovo_1942_To_WGS_1984_12")
        ' OK copies the working set onto the map, closes the dialog and refreshes the map once.
        dialog.cmdOK.PerformClick()
        Assert.True(dialog.IsDisposed)
        Assert.Equal(1, refreshes)
        Assert.Equal({"Pulkovo_1942_To_WGS_1984_12 esriTransformForward", "Pulkovo_1942_To_WGS_1984_12 esriTransformReverse"},
                     Entries(map.GeographicTransformations))
    End Sub

    <Fact>
    Public Sub NewGoogleToPulkovoAddsTheCompositeToBothSetsAndTheLists()
        Dim map As Map = SampleMap()
        Dim expected As String() = {"WGS_1984_Major_Auxiliary_Sphere_To_Pulkovo_1942 esriTransformForward", "WGS_1984_Major_Auxiliary_Sphere_To_Pulkovo_1942 esriTransformReverse"}
        Using dialog As frmGeoTransform = OpenDialog(map)
            ' This button writes to the map at once, without OK, and to the working set as well.
            dialog.cmdPulkovoToGoogle.PerformClick()
            Assert.Equal(expected, Entries(map.GeographicTransformations))
            Assert.Equal(expected, Entries(Field(dialog, "pNewMapGTOS")))

            SelectItem(dialog.lstGCS, "GCS_WGS_1984_Major_Auxiliary_Sphere")
            ' The composite is then listed under the Auxiliary Sphere system and selected as in
            ' use.
            Assert.Equal({"<None>", "WGS_1984_Major_Auxiliary_Sphere_To_Pulkovo_1942"}, Items(dialog.cmbGeoTransform))
            Assert.Equal("WGS_1984_Major_Auxiliary_Sphere_To_Pulkovo_1942", dialog.cmbGeoTransform.Text)
            ' A composite's text starts with its name and step count, then gives each step's own
            ' name, method and parameters.
            Assert.StartsWith("Composite: WGS_1984_Major_Auxiliary_Sphere_To_Pulkovo_1942" & vbCrLf & "count = 2" & vbCrLf &
                              "WGS_1984_Major_Auxiliary_Sphere_To_WGS_1984" & vbCrLf & "GeocentricTranslation", dialog.lblMethod.Text)
            Assert.Contains("Pulkovo_1942_To_WGS_1984" & vbCrLf & "GeocentricTranslation" & vbCrLf & "Dx = 28", dialog.lblMethod.Text)
        End Using

        ' A map without a layer's system to convert from, or whose own system is unknown, still gets it.
        For Each other As Map In {New Map(Factory.CreateProjectedCoordinateSystem(28404)), UnknownMap()}
            Using dialog As frmGeoTransform = OpenDialog(other)
                dialog.cmdPulkovoToGoogle.PerformClick()
                Assert.Equal(expected, Entries(other.GeographicTransformations))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ThePublicCallsFindMatchAndListTransformations()
        Using dialog As frmGeoTransform = OpenDialog(SampleMap())
            ' A projected system stands for its geographic one, and either direction matches.
            dialog.LoadGeoTrans(Factory.CreateGeographicCoordinateSystem(4284), Factory.CreateProjectedCoordinateSystem(3857),
                                Factory.CreatePredefinedGeographicTransformations())
            Assert.Equal({"Pulkovo_1942_To_WGS_1984", "Pulkovo_1942_To_WGS_1984_10", "Pulkovo_1942_To_WGS_1984_12"}, Items(dialog.cmbGeoTransform))
            ' The search ignores case and returns the item's index: 1 in the list just asserted.
            ' An absent name gives -1.
            Assert.Equal(1, dialog.IsInGTList("PULKOVO_1942_TO_WGS_1984_10"))
            Assert.Equal(-1, dialog.IsInGTList("NTF_Paris_To_NTF"))
            Assert.True(dialog.IsEqual(Factory.CreateGeographicCoordinateSystem(4326), Factory.CreateGeographicCoordinateSystem(4326)))
            Assert.False(dialog.IsEqual(Factory.CreateGeographicCoordinateSystem(4326), Factory.CreateGeographicCoordinateSystem(4284)))

            Dim operations As New GeoTransformationOperationSet
            operations.Set(Reverse, Factory.CreateGeoTransformation(1254))
            Dim written As New IO.StringWriter
            ' The listener is removed in Finally so later tests do not write into this
            ' StringWriter.
            Dim listener As New TextWriterTraceListener(written)
            Trace.Listeners.Add(listener)
            Try
                dialog.ListGeoTrans(operations)
            Finally
                Trace.Listeners.Remove(listener)
            End Try
            ' Each entry gives one tab-separated line: name, direction, the system it converts
            ' from, the one it converts into.
            Assert.Equal("Pulkovo_1942_To_WGS_1984" & vbTab & "esriTransformReverse" & vbTab & "GCS_Pulkovo_1942" & vbTab & "GCS_WGS_1984" & Environment.NewLine,
                         written.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' Each code should give its method name and parameter text. The spacing, as in "Dz=" beside
    ''' "Dx = ", is part of the expected text.
    ''' </summary>
    <Theory>
    <InlineData(1254, "GeocentricTranslation", "Dx = 28, Dy = -130, Dz=-95")>
    <InlineData(1334, "CoordinateFrameTransformation", "Dx = 21.58719, Dy = -97.54127, Dz=-60.92546,Rx = -1.01378, Ry = -0.58117, Rz=-0.2348, S=-4.6121")>
    <InlineData(1303, "PositionVectorTransformation", "Dx = 43.822, Dy = -108.842, Dz=-119.585, Rx = 1.455, Ry = -0.761, Rz=0.737, S=0.549")>
    <InlineData(1241, "GridTransformation", "Grid Dataset Name = conus")>
    <InlineData(1763, "LongitudeRotationTransformation", "Rotation = 2.33722917")>
    <InlineData(1066, "MolodenskyBadekasTransformation", "Dx = 593.032, Dy = 26, Dz=478.741, Rx = 1.9848, Ry = -1.7439, Rz=9.0587, S=4.0772, xcr = 3903453.148, ycr = 368135.313, zcr=5012970.306")>
    Public Sub GetGTTypeNamesTheMethodAndItsParameters(ByVal code As Integer, ByVal method As String, ByVal parameters As String)
        Using dialog As New frmGeoTransform
            Dim txt As String = ""
            ' The parameters come back through the ByRef string, while the method name is the
            ' return value.
            Assert.Equal(method, dialog.GetGTType(Factory.CreateGeoTransformation(code), txt))
            Assert.Equal(parameters, txt)
        End Using
    End Sub

    <Fact>
    Public Sub ExistingNamesAreFoundAndDeletedInEitherCaseAndDirection()
        Using dialog As New frmGeoTransform
            Dim operations As New GeoTransformationOperationSet
            Dim pulkovo As IGeoTransformation = Factory.CreateGeoTransformation(1254)
            operations.Set(Forward, Factory.CreateGeoTransformation(1763))
            operations.Set(Forward, pulkovo)
            operations.Set(Reverse, pulkovo)

            ' The name is matched ignoring case and the stored object itself is returned; a name
            ' not in the set gives Nothing.
            Assert.Same(pulkovo, Invoke(dialog, "ExistsGT", operations, "PULKOVO_1942_to_wgs_1984"))
            Assert.Null(Invoke(dialog, "ExistsGT", operations, "Pulkovo_1942_To_WGS_1984_10"))
            ' A freshly created equal object deletes both directions of the stored one, leaving
            ' only the other forward entry.
            Assert.True(Invoke(dialog, "DeleteGT", operations, Factory.CreateGeoTransformation(1254)))
            Assert.Equal({"NTF_Paris_To_NTF esriTransformForward"}, Entries(operations))
        End Using
    End Sub

    <Fact>
    Public Sub ACompositeIsNamedFromTheOuterSystemsOfItsStepsOrIsNothingForAnUnknownCode()
        Using dialog As New frmGeoTransform
            ' Arguments are code, direction, code, direction and an empty name. The name then
            ' comes from step one's start and step two's reversed end.
            Dim composite As IGeoTransformation = Invoke(dialog, "CreateCompositeGT", 1254, Forward, 108100, Reverse, "")
            Assert.Equal("Pulkovo_1942_To_WGS_1984_Major_Auxiliary_Sphere", composite.Name)
            ' An unknown second code makes the whole composite Nothing.
            Assert.Null(Invoke(dialog, "CreateCompositeGT", 1254, Forward, 999999, Reverse, ""))
        End Using
    End Sub

End Class
