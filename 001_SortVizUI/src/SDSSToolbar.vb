' Defines the top-level ArcMap toolbar of the add-in. Its constructor switches the current
' thread's UI culture to "lt", then adds one command bar item, a group separator and the SDSSMenu
' menu. The caption comes from resources each time it is read, so it follows whatever UI culture
' is current then. The shared COM functions register the toolbar in the ArcMap command bars
' category.
#Region "Namespaces"
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Threading
#End Region

<ComClass(SDSSToolbar.ClassId, SDSSToolbar.InterfaceId, SDSSToolbar.EventsId), _
 ProgId("ArcGISMCSDSS.SDSSToolbar")> _
Public NotInheritable Class SDSSToolbar
    Inherits BaseToolbar

#Region "COM GUIDs"
    Public Const ClassId As String = "3678964f-8a19-4604-9546-385c2d88080c"
    Public Const InterfaceId As String = "59c2d715-e61b-432e-b3ba-4cc37ea56df2"
    Public Const EventsId As String = "f1341fdf-4117-471c-a7a6-64152f509862"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        ' Once the culture is set, later GetString calls on this thread resolve against the "lt"
        ' resources and fall back to the neutral resources for any missing key.
        Dim Con_Lang As CultureInfo = New CultureInfo("lt")
        Thread.CurrentThread.CurrentUICulture = Con_Lang
        AddItem("{6202ec28-ff05-4711-8437-a25925457183}")
        ' BeginGroup marks the next added item as the start of a new group, so a separator appears
        ' before SDSSMenu.
        BeginGroup()
        ' This string matches SDSSMenu.ClassId.
        AddItem("{02afd1bd-9706-4d1d-9a4a-cdc0e03c1264}")

    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return My.Resources.labels.ResourceManager.GetString("SDSSToolbar_caption")
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Return "SDSSToolbar"
        End Get
    End Property


End Class
