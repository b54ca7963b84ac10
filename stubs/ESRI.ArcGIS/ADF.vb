' Stand-in for ArcGIS (ESRI.ArcGIS.ADF): the command base class and the component category
' registration that GeoTransform's command calls.
Imports Microsoft.Win32

Namespace ESRI.ArcGIS.ADF.BaseClasses

    ''' <summary>
    ''' A command of a host's toolbar: the fields that a command sets, read by the host to show it.
    ''' </summary>
    Public MustInherit Class BaseCommand
        Protected m_bitmap As Bitmap
        Protected m_caption As String
        Protected m_category As String
        Protected m_message As String
        Protected m_toolTip As String
        Protected m_name As String
        Protected m_enabled As Boolean = True

        Public MustOverride Sub OnCreate(ByVal hook As Object)

        Public Overridable Sub OnClick()
        End Sub

        Public ReadOnly Property Bitmap() As Bitmap
            Get
                Return m_bitmap
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return m_caption
            End Get
        End Property

        Public ReadOnly Property Category() As String
            Get
                Return m_category
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return m_message
            End Get
        End Property

        Public ReadOnly Property Tooltip() As String
            Get
                Return m_toolTip
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>
    ''' ArcMap's Commands category: a class is in it while its registry key holds
    ''' "Implemented Categories\{CATID}".
    ''' </summary>
    Public NotInheritable Class MxCommands
        Public Const CATID As String = "{B56A7C42-83D4-11D2-A2E9-080009B6F22B}"

        Public Shared Sub Register(ByVal regKey As String)
            Registry.ClassesRoot.CreateSubKey(CategoryKey(regKey)).Close()
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
            Registry.ClassesRoot.DeleteSubKey(CategoryKey(regKey), False)
        End Sub

        ''' <summary>The category's key below HKEY_CLASSES_ROOT, for a key such as HKEY_CLASSES_ROOT\CLSID\{...}.</summary>
        Private Shared Function CategoryKey(ByVal regKey As String) As String
            Return regKey.Substring(regKey.IndexOf("\"c) + 1) & "\Implemented Categories\" & CATID
        End Function
    End Class

End Namespace
