Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports System.Resources

<ComClass(Lang_en_command.ClassId, Lang_en_command.InterfaceId, Lang_en_command.EventsId), _
 ProgId("ArcGISMCSDSS.Lang_en_command")> _
Public NotInheritable Class Lang_en_command
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' The Language menu adds this command by this ClassId, so both strings must change together.
    ''' </summary>
    Public Const ClassId As String = "c4702d1b-78c0-479d-b094-0cd7dba77a0a"
    Public Const InterfaceId As String = "8e0021a3-48b7-4c4b-a6d6-917bd2ae1e0f"
    Public Const EventsId As String = "410d1dab-42f1-4248-8ac7-0f0cf7180132"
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
        ' Braces are doubled to escape them in the format string, so the key reads e.g.
        ' HKEY_CLASSES_ROOT\CLSID\{c4702d1b-78c0-479d-b094-0cd7dba77a0a}.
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
        m_category = rm.GetString("category")  'localizable text 
        m_name = "MC-SDSS_Lang_en_command" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        DoLocaliseItem(rm)


        Try

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")

        End Try

    End Sub
    Public Sub DoLocaliseItem(ByVal rm As ResourceManager)
        ' Keys are built from the type name, e.g. "Lang_en_command_caption", so renaming the class
        ' needs matching resource entries.
        m_caption = rm.GetString(Me.GetType().Name & "_caption") 'can be localised
        m_message = rm.GetString(Me.GetType().Name & "_message") 'can be localised 
        m_toolTip = rm.GetString(Me.GetType().Name & "_toolTip") 'can be localised
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' A Nothing hook leaves m_enabled at its base value; only an IMxApplication hook enables
        ' the command.
        If Not hook Is Nothing Then
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    Public Overrides Sub OnClick()
        ' "en" is the culture name handed on for the switch.
        SDSSCommand.doLocalizeApp("en")
    End Sub

End Class
