' Makes an ArcMap command that shows a localised message box when clicked. COM registration adds
' or removes the class's CLSID key in the ArcMap commands category. The constructor reads the
' category from the labels resources, then the caption, message and tooltip. OnCreate turns the
' enabled flag on exactly when the hook is an IMxApplication, and leaves it unchanged for a null
' hook.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports System.Resources

<ComClass(About.ClassId, About.InterfaceId, About.EventsId), _
 ProgId("ArcGISMCSDSS.About")> _
Public NotInheritable Class About
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ArcMap finds the command by this GUID, and the registration functions write its key, so a
    ''' changed value registers under a new key.
    ''' </summary>
    Public Const ClassId As String = "961a1dc2-5d90-42b6-8fa0-ab4a2c72e74c"
    Public Const InterfaceId As String = "e0d7276d-aac7-4134-8387-a72e80b376a4"
    Public Const EventsId As String = "48b8278b-c565-453a-8bfc-447292a6cc56"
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
        ' The doubled braces come out as literal braces around the GUID, giving
        ' HKEY_CLASSES_ROOT\CLSID\{961a1dc2-5d90-42b6-8fa0-ab4a2c72e74c}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        Dim rm As ResourceManager = My.Resources.labels.ResourceManager
        m_category = rm.GetString("category") 'localizable text
        m_name = "MC-SDSS_About" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        DoLocaliseItem(rm)
    End Sub
    ''' <summary>
    ''' GetString looks the keys up for the current UI culture, so calling this again after a
    ''' culture change refreshes the three texts.
    ''' </summary>
    Public Sub DoLocaliseItem(ByVal rm As ResourceManager)
        ' Keys resolve to "About_caption", "About_message" and "About_toolTip".
        m_caption = rm.GetString(Me.GetType().Name & "_caption") 'can be localised
        m_message = rm.GetString(Me.GetType().Name & "_message") 'can be localised
        m_toolTip = rm.GetString(Me.GetType().Name & "_toolTip") 'can be localised
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            m_enabled = TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' When the resources lack an About_message entry, GetString gave Nothing, and that is what
        ' is shown.
        common.MsgInfo(m_message)
    End Sub
End Class
