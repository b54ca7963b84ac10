Imports ESRI.ArcGIS.ADF.CATIDs
Imports Microsoft.Win32

''' <summary>
''' Exercises clsGeoTransform as an ArcMap command: its registry entry, its fixed texts, when it is
''' enabled, and how repeated clicks treat the window it opens.
''' </summary>
Public Class CommandTests

    <Fact>
    Public Sub RegistrationAddsAndRemovesTheCommandInArcMapsCommandsCategory()
        ' The key joins the command's class id and the ArcMap command category id. Register must
        ' create it and unregister must remove it, and both asserts read the live registry under
        ' HKEY_CLASSES_ROOT.
        Dim categoryKey As String = "CLSID\{" & clsGeoTransform.ClassId & "}\Implemented Categories\" & MxCommands.CATID

        clsGeoTransform.RegisterFunction(GetType(clsGeoTransform))
        Assert.NotNull(Registry.ClassesRoot.OpenSubKey(categoryKey))

        clsGeoTransform.UnregisterFunction(GetType(clsGeoTransform))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(categoryKey))
    End Sub

    <Fact>
    Public Sub ANewCommandIsEnabledOnlyWhenArcMapHooksIt()
        Dim command As New clsGeoTransform
        ' Comparing two arrays checks all five texts in one assert, with Message and Tooltip
        ' sharing one string.
        Assert.Equal({"GeoTransform", "JalmerelTools", "GeoTransformation tool", "GeoTransformation tool", "JalmerelTools_GeoTransform"},
                     {command.Caption, command.Category, command.Message, command.Tooltip, command.Name})
        Assert.NotNull(command.Bitmap)

        Using arcMap As New ArcMap.ArcMapWindow(SampleMap())
            command.OnCreate(arcMap)
            Assert.True(command.Enabled)
        End Using
        ' Hooking the same command again to a host that is not ArcMap turns Enabled off. OnCreate
        ' therefore decides it afresh on each call rather than keeping the earlier True.
        command.OnCreate(New OtherHost)
        Assert.False(command.Enabled)
    End Sub

    ''' <summary>An ArcGIS application other than ArcMap.</summary>
    Private Class OtherHost
        Implements ESRI.ArcGIS.Framework.IApplication

        ''' <summary>
        ''' Both read-only auto properties stay Nothing and 0; the host only has to be an
        ''' IApplication other than the ArcMap window.
        ''' </summary>
        Public ReadOnly Property Document() As ESRI.ArcGIS.Framework.IDocument Implements ESRI.ArcGIS.Framework.IApplication.Document
        Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.Framework.IApplication.hWnd
    End Class

    <Fact>
    Public Sub AClickOpensTheWindowOnTheDocumentAndASecondClickReusesIt()
        Using arcMap As New ArcMap.ArcMapWindow(SampleMap())
            ' The ArcMap window is shown first so it can become the owner of the form that OnClick
            ' opens.
            arcMap.Show()
            Dim command As New clsGeoTransform
            command.OnCreate(arcMap)

            command.OnClick()
            ' The open form is read from the private field by reflection, so renaming that field
            ' breaks this test.
            Dim window As frmGeoTransform = Field(command, "frmGeoTransform")
            Assert.Equal("Geographic coordinate system transformation", window.Text)
            Assert.True(window.Visible)
            Assert.Same(arcMap, window.Owner)
            Assert.Same(arcMap.Document, window.MxDoc)

            ' A click on a minimized window keeps the same instance and restores it to Normal.
            window.WindowState = FormWindowState.Minimized
            command.OnClick()
            Assert.Same(window, Field(command, "frmGeoTransform"))
            Assert.Equal(FormWindowState.Normal, window.WindowState)

            window.Close()
            ' After Close, the next click builds and shows a new form instead of reusing the
            ' closed one.
            command.OnClick()
            Dim reopened As frmGeoTransform = Field(command, "frmGeoTransform")
            Assert.NotSame(window, reopened)
            Assert.True(reopened.Visible)
            reopened.Close()
        End Using
    End Sub

End Class
