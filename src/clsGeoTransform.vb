Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' ComClass gives the class the GUID ClassId, to which registration and creation refer.
''' </summary>
<ProgId("GeoTransform.clsGeoTransform"), _
 ComClass(clsGeoTransform.ClassId, clsGeoTransform.InterfaceId, clsGeoTransform.EventsId)> _
Public NotInheritable Class clsGeoTransform
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComVisible(False), _
    ComRegisterFunctionAttribute()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call
    End Sub

    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComVisible(False), _
    ComUnregisterFunctionAttribute()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Required method for ArcGIS Component Category registration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces print literal braces, giving a key like
        ' HKEY_CLASSES_ROOT\CLSID\{ef85b0f5-...}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    ''' <summary>
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region


    ' A creatable COM class must have a Guid attribute to specify the GUID
    Public Const ClassId As String = "ef85b0f5-338a-44da-b8f8-69df39cac218"

    ' This is the GUID of the COM class's default interface
    Public Const InterfaceId As String = "ac955acd-4b44-40b9-8319-16bdaecc00ee"

    ' The event interface has its own GUID
    Public Const EventsId As String = "f2c62dbf-8a6a-45df-8790-cd7ac5ae96bb"

    ' Declare our application object (hooked into ArcMap)
    Private m_application As IApplication

    ' Modeless dialog on which control is placed.
    Private frmGeoTransform As frmGeoTransform

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()

        MyBase.m_category = "JalmerelTools"       'localizable text
        MyBase.m_caption = "GeoTransform"  'localizable text
        MyBase.m_message = "GeoTransformation tool" 'localizable text 
        MyBase.m_toolTip = "GeoTransformation tool" 'localizable text 
        MyBase.m_name = "JalmerelTools_GeoTransform"   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        Try
            Dim bitmapResourceName As String = "GeoTransform.jpg"
            ' The image is read as an embedded resource named relative to this type's namespace.
            ' If it is missing, the error is logged and the button has no image.
            MyBase.m_bitmap = New Bitmap(Me.GetType(), bitmapResourceName)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            m_application = hook

            'Disable if it is not ArcMap
            If TypeOf hook Is IMxApplication Then
                ' The command is enabled only inside ArcMap (IMxApplication). Other ArcGIS hosts
                ' get a disabled button.
                MyBase.m_enabled = True
            Else
                MyBase.m_enabled = False
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        'Create modeless dialog on which this control will be displayed with no arguments.
        
        If (frmGeoTransform Is Nothing OrElse frmGeoTransform.IsDisposed = True) Then
            ' Closing a modeless form disposes it, so a new one is created after the user closes
            ' it.
            frmGeoTransform = New frmGeoTransform
        Else
            ' Restores the reused window if the user minimized it.
            frmGeoTransform.WindowState = FormWindowState.Normal
        End If

        With frmGeoTransform
            ' Set on every click so the form always works on the document currently open.
            .MxDoc = m_application.Document
            ' Show with an owner throws if the form is already visible, so it is hidden first.
            ' This lets a second click reuse the open window.
            .Visible = False
            .WindowState = System.Windows.Forms.FormWindowState.Normal
            .TopMost = True
            ' Passing ArcMap's window as owner keeps the tool window above ArcMap, and the window
            ' minimizes and closes along with ArcMap.
            .Show(New ModelessDialog(m_application.hWnd))
            FormHelper.MakeTopOnOwner(Me.frmGeoTransform, m_application.hWnd)
        End With

    End Sub

End Class

''' <summary>
''' Wraps a raw window handle so a native window can own a Windows Forms form.
''' </summary>
Public Class ModelessDialog
    Implements Windows.Forms.IWin32Window

    Private hwnd As IntPtr
    Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return hwnd
        End Get
    End Property

    'Constructor
    Public Sub New(ByVal handle As IntPtr)
        hwnd = handle
    End Sub

    'Overloaded constructor
    Public Sub New(ByVal handle As Integer)
        hwnd = New IntPtr(handle)
    End Sub

End Class
