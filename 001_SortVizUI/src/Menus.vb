' Defines two ArcMap menus that are built from CLSID strings. Language lists the Lang_lt_command
' entry and one more command. SDSSMenu nests the Language menu and the Registration command among
' two further items. Both menus register in the ArcMap command bars category through their shared
' COM functions. Language reads its caption from resources on every request, while SDSSMenu reads
' its caption once in the constructor and then returns the cached text.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices

<ComClass(Language.ClassId, Language.InterfaceId, Language.EventsId), _
 ProgId("ArcGISMCSDSS.Language")> _
Public NotInheritable Class Language
    Inherits BaseMenu

#Region "COM GUIDs"
    ''' <summary>
    ''' This ClassId is the first item that SDSSMenu adds, which is how Language appears as a
    ''' submenu there.
    ''' </summary>
    Public Const ClassId As String = "b841be9e-1436-4398-8e68-62be8ea591ab"
    Public Const InterfaceId As String = "18c1f9ef-605e-4e65-8f6f-5558a1690fb7"
    Public Const EventsId As String = "13c9cfbe-6bd2-41b5-aebb-02a46334a6a4"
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
        ' The key has the same layout the commands use, but it is registered under MxCommandBars
        ' because a menu is a command bar, not a command.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' The caption is read on each access, so it follows the thread's current UI culture at
            ' the moment ArcMap asks for it.
            Return My.Resources.labels.ResourceManager.GetString("Language_caption")
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Return "Language_BaseMenu"
        End Get
    End Property

    Public Sub New()
        ' This string matches Lang_lt_command.ClassId, and items appear in the order they are
        ' added.
        AddItem("{384e2e89-1534-4877-ae1b-b90b08d1fc5c}")
        AddItem("{c4702d1b-78c0-479d-b094-0cd7dba77a0a}")
    End Sub


End Class

<ComClass(SDSSMenu.ClassId, SDSSMenu.InterfaceId, SDSSMenu.EventsId), _
 ProgId("ArcGISMCSDSS.SDSSMenu")> _
Public NotInheritable Class SDSSMenu
    Inherits BaseMenu

#Region "COM GUIDs"
    ''' <summary>
    ''' SDSSToolbar adds this ClassId as its second item, which places this menu on the toolbar.
    ''' </summary>
    Public Const ClassId As String = "02afd1bd-9706-4d1d-9a4a-cdc0e03c1264"
    Public Const InterfaceId As String = "6ed697c9-390b-450b-b882-e1424cddec5c"
    Public Const EventsId As String = "2f23aff1-1413-4ab3-b0c5-5effb19cc436"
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

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' Returns the text stored by DoLocaliseItem, which changes only when DoLocaliseItem
            ' runs again.
            Return m_barCaption
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Return "SDSSMenu"
        End Get
    End Property

    Public Sub New()
        ' The first item matches Language.ClassId and the third matches Registration.ClassId.
        AddItem("{b841be9e-1436-4398-8e68-62be8ea591ab}")
        AddItem("{84a37df4-9f69-4b48-af40-73ba433f3630}")
        AddItem("{572a9226-a32d-476c-bb17-ab547e08e00f}")
        AddItem("{961a1dc2-5d90-42b6-8fa0-ab4a2c72e74c}")
        DoLocaliseItem(My.Resources.labels.ResourceManager)
    End Sub

    Public Overloads Sub DoLocaliseItem(ByVal rm As System.Resources.ResourceManager)
        ' The key is built from the runtime type name, giving "SDSSMenu_caption", and GetString
        ' resolves it against the UI culture that is current when this runs.
        m_barCaption = rm.GetString(Me.GetType().Name & "_caption") 'can be localised 
    End Sub
End Class
