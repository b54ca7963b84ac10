' Stand-in for ArcMap: does the host's part for GeoTransform.dll beside it. "/register" and "/u"
' call the plug-in's COM registration functions as regasm does; "MAP LAYER..." opens a window that
' is the application, with a focus map of those spatial reference codes and a toolbar button for
' each command class registered in the MxCommands category.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Microsoft.Win32

Module Program

    <STAThread()>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 1 AndAlso (args(0) = "/register" OrElse args(0) = "/u") Then
            Dim registration As Type = If(args(0) = "/u", GetType(ComUnregisterFunctionAttribute), GetType(ComRegisterFunctionAttribute))
            For Each plugInType As Type In PlugIn().GetExportedTypes()
                For Each method As MethodInfo In plugInType.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    If method.IsDefined(registration, False) Then
                        method.Invoke(Nothing, New Object() {plugInType})
                        Console.WriteLine(If(args(0) = "/u", "Unregistered ", "Registered ") & plugInType.FullName & " " & plugInType.GUID.ToString("B"))
                    End If
                Next
            Next
            Return 0
        End If

        If args.Length = 0 Then
            Console.Error.WriteLine("usage: ArcMap.exe /register | /u | MAP [LAYER...]  (spatial reference codes)")
            Return 1
        End If
        Dim factory As New SpatialReferenceEnvironment
        ' A map code that the table lacks gives a map whose coordinate system is unknown.
        Dim map As New Map(If(SpatialReferenceOf(factory, args(0)), New UnknownCoordinateSystem))
        For Each code As String In args.Skip(1)
            Dim layerSystem As ISpatialReference = SpatialReferenceOf(factory, code)
            map.AddLayer(New FeatureLayer(If(layerSystem Is Nothing, code, layerSystem.Name), layerSystem))
        Next
        Application.Run(New ArcMapWindow(map))
        Return 0
    End Function

    Function PlugIn() As Assembly
        Return Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GeoTransform.dll"))
    End Function

    ''' <summary>The geographic or projected system of the code, or Nothing where the table lacks it.</summary>
    Private Function SpatialReferenceOf(ByVal factory As ISpatialReferenceFactory2, ByVal code As String) As ISpatialReference
        Dim number As Integer
        If Not Integer.TryParse(code, number) Then Return Nothing
        Try
            Return factory.CreateGeographicCoordinateSystem(number)
        Catch ex As ArgumentException
        End Try
        Try
            Return factory.CreateProjectedCoordinateSystem(number)
        Catch ex As ArgumentException
        End Try
        Return Nothing
    End Function

End Module

''' <summary>
''' The application window: lists the focus map's layers and geographic transformations, again
''' whenever the map's view is refreshed.
''' </summary>
Public Class ArcMapWindow
    Inherits Form
    Implements IApplication, IMxApplication

    Private ReadOnly _map As Map
    Private ReadOnly _document As MxDocument
    Private ReadOnly _contents As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New(ByVal map As Map)
        _map = map
        _document = New MxDocument(map)
        Text = "ArcMap"
        Size = New Size(640, 360)
        Controls.Add(_contents)
        Dim toolbar As New ToolStrip
        For Each command As BaseCommand In CreateCommands()
            command.OnCreate(Me)
            Dim button As New ToolStripButton(command.Caption, command.Bitmap, Sub(sender, e) command.OnClick())
            button.ToolTipText = command.Tooltip
            ' Enabled is read only once, right after OnCreate, so a command whose Enabled changes
            ' later keeps its first state on its button. ArcMap itself asks each command for
            ' Enabled again as it updates its toolbars.
            button.Enabled = command.Enabled
            toolbar.Items.Add(button)
        Next
        Controls.Add(toolbar)
        AddHandler map.Refreshed, AddressOf ShowContents
        ShowContents()
    End Sub

    Public ReadOnly Property Document() As IDocument Implements IApplication.Document
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property hWnd() As Integer Implements IApplication.hWnd
        Get
            Return Handle.ToInt32()
        End Get
    End Property

    ''' <summary>Each command class of the plug-in whose CLSID stands in the MxCommands category.</summary>
    Private Shared Function CreateCommands() As List(Of BaseCommand)
        Dim commands As New List(Of BaseCommand)
        For Each plugInType As Type In PlugIn().GetExportedTypes()
            Dim category As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & plugInType.GUID.ToString("B") & "\Implemented Categories\" & MxCommands.CATID)
            If category IsNot Nothing AndAlso GetType(BaseCommand).IsAssignableFrom(plugInType) Then
                category.Close()
                commands.Add(DirectCast(Activator.CreateInstance(plugInType), BaseCommand))
            End If
        Next
        Return commands
    End Function

    Private Sub ShowContents()
        _contents.Items.Clear()
        _contents.Items.Add("Map: " & _map.SpatialReference.Name)
        Dim layers As IEnumLayer = _map.Layers(New UID With {.Value = GetType(IDataLayer).GUID.ToString("B")}, True)
        layers.Reset()
        Dim layer As ILayer = layers.Next()
        While layer IsNot Nothing
            Dim layerSystem As ISpatialReference = DirectCast(layer, IGeoDataset).SpatialReference
            _contents.Items.Add("Layer " & layer.Name & ": " & If(layerSystem Is Nothing, "no spatial reference", layerSystem.Name))
            layer = layers.Next()
        End While
        Dim transformations As IGeoTransformationOperationSet = _map.GeographicTransformations
        Dim direction As esriTransformDirection
        Dim transformation As IGeoTransformation = Nothing
        transformations.Reset()
        transformations.Next(direction, transformation)
        While transformation IsNot Nothing
            _contents.Items.Add("Transformation " & transformation.Name & " (" & direction.ToString() & ")")
            transformations.Next(direction, transformation)
        End While
    End Sub

End Class
