Imports System.ComponentModel
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Tests frmCompositeGT, which chains two transformation steps into one composite and adds it to
''' the map's set.
''' </summary>
Public Class CompositeTests

    Private ReadOnly Factory As New SpatialReferenceEnvironment

    ''' <summary>The sample map, holding Pulkovo_1942_To_WGS_1984 in both directions.</summary>
    Private Function MapWithPulkovo() As Map
        Dim map As Map = SampleMap()
        ' The transformation named in the summary is set in both directions, so the map's set
        ' holds it twice and the composite's first list offers it.
        Dim pulkovo As IGeoTransformation = Factory.CreateGeoTransformation(1254)
        map.GeographicTransformations.Set(esriTransformDirection.esriTransformForward, pulkovo)
        map.GeographicTransformations.Set(esriTransformDirection.esriTransformReverse, pulkovo)
        Return map
    End Function

    ''' <summary>Gives a step as a user does: the text typed or picked, then focus leaves the box.</summary>
    Private Sub EnterStep(ByVal composite As frmCompositeGT, ByVal slot As ComboBox, ByVal text As String, ByVal direction As ComboBox, ByVal reverse As Boolean)
        ' FindStringExact finds a listed name; a typed code such as "108100" is not an item, so it
        ' goes in as text instead.
        Dim index As Integer = slot.FindStringExact(text)
        If index >= 0 Then slot.SelectedIndex = index Else slot.Text = text
        ' Reverse picks index 1 of the direction box; forward picks index 0.
        direction.SelectedIndex = If(reverse, 1, 0)
        ' OnValidating is protected, so reflection raises Validating as leaving the box would.
        ' That is where the dialog reads the step and fills its labels.
        Invoke(slot, "OnValidating", New CancelEventArgs)
    End Sub

    <Fact>
    Public Sub NewCompositeBuildsTheRouteOfTwoStepsAndAddsItToTheMap()
        Dim map As Map = MapWithPulkovo()
        Using dialog As frmGeoTransform = OpenDialog(map)
            Dim shown As String() = Nothing
            ' The click at the end does not return until the composite dialog closes. The steps
            ' are therefore entered from a timer tick, every 50 ms, while that dialog is open.
            Dim timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim composite As frmCompositeGT = Application.OpenForms.OfType(Of frmCompositeGT)().FirstOrDefault()
                    If composite Is Nothing Then Return
                    ' Stopping first keeps a later tick from entering the steps a second time.
                    timer.Stop()
                    EnterStep(composite, composite.cmbGT1, "108100", composite.cmbDirection1, False)
                    EnterStep(composite, composite.cmbGT2, "Pulkovo_1942_To_WGS_1984", composite.cmbDirection2, True)
                    ' The labels are copied before OK closes the form.
                    shown = {composite.lblDescription1.Text, composite.lblDescription2.Text, composite.lblMessage.Text, composite.lblErr.Text}
                    composite.cmdOK.PerformClick()
                End Sub
            timer.Start()
            dialog.cmdNewComposite.PerformClick()

            ' The message joins the outer systems of both steps with " _To_ ", and the error label
            ' stays empty because the steps meet.
            Assert.Equal({"WGS_1984_Major_Auxiliary_Sphere_To_WGS_1984", "Pulkovo_1942_To_WGS_1984", "WGS_1984_Major_Auxiliary_Sphere _To_ Pulkovo_1942", ""}, shown)
            ' The composite is added in both directions after the two existing entries.
            Assert.Equal({"Pulkovo_1942_To_WGS_1984 esriTransformForward", "Pulkovo_1942_To_WGS_1984 esriTransformReverse",
                          "WGS_1984_Major_Auxiliary_Sphere _To_ Pulkovo_1942 esriTransformForward", "WGS_1984_Major_Auxiliary_Sphere _To_ Pulkovo_1942 esriTransformReverse"},
                         Entries(map.GeographicTransformations))
            Assert.Contains("WGS_1984_Major_Auxiliary_Sphere _To_ Pulkovo_1942", Items(dialog.cmbGeoTransform))
            ' The main dialog is usable again once the composite dialog has closed.
            Assert.True(dialog.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StepsThatDoNotMeetOrAnUnknownCodeBuildNothing()
        Using composite As New frmCompositeGT
            composite.MapGTOS = MapWithPulkovo().GeographicTransformations
            composite.Show()
            Assert.Equal({"Pulkovo_1942_To_WGS_1984"}, Items(composite.cmbGT1))

            EnterStep(composite, composite.cmbGT1, "108100", composite.cmbDirection1, False)
            ' With both steps forward, step one ends in WGS_1984 while step two starts from
            ' Pulkovo_1942. The error names that pair in red.
            EnterStep(composite, composite.cmbGT2, "Pulkovo_1942_To_WGS_1984", composite.cmbDirection2, False)
            Assert.Equal("Middle CSs are not equal" & vbCrLf & "WGS_1984->Pulkovo_1942", composite.lblErr.Text)
            Assert.Equal(Color.Red, composite.lblErr.ForeColor)
            ' OK still reports Ok, but nothing is built when the steps do not meet.
            composite.cmdOK.PerformClick()
            Assert.Equal(MsgBoxResult.Ok, composite.OkCancel)
            Assert.Null(composite.pGTComposite)
        End Using

        Using composite As New frmCompositeGT
            composite.MapGTOS = MapWithPulkovo().GeographicTransformations
            composite.Show()
            ' A code with no transformation shows "error" in place of a description.
            EnterStep(composite, composite.cmbGT1, "999999", composite.cmbDirection1, False)
            Assert.Equal("error", composite.lblDescription1.Text)
            composite.cmdCancel.PerformClick()
            Assert.Equal(MsgBoxResult.Cancel, composite.OkCancel)
            Assert.Null(composite.pGTComposite)
        End Using
    End Sub

End Class
