' Defines an ArcMap command that, when clicked, passes the culture name "lt" to
' SDSSCommand.doLocalizeApp. The constructor fills the category, name, caption, message and
' tooltip from the labels resource table. OnCreate enables the command only when the host is
' ArcMap. The shared COM functions add the class to the ArcMap commands category when the assembly
' is registered, and remove it when it is unregistered.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports System.Resources

<ComClass(Lang_lt_command.ClassId, Lang_lt_command.InterfaceId, Lang_lt_command.EventsId), _
 ProgId("ArcGISMCSDSS.Lang_lt_command")> _
Public NotInheritable Class Lang_lt_command
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ClassId is the CLSID that the Language menu passes to AddItem to place this command on it,
    ''' so changing it here without changing that string drops the entry from the menu.
    ''' </summary>
    Public Const ClassId As String = "384e2e89-1534-4877-ae1b-b90b08d1fc5c"
    Public Const InterfaceId As String = "907af4be-9522-4719-a3f1-9cbb69ce82d9"
    Public Const EventsId As String = "78e576a5-57fc-4675-9056-0f3140f223e1"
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
        ' The doubled braces emit literal braces, so a GUID of
        ' 384e2e89-1534-4877-ae1b-b90b08d1fc5c gives
        ' HKEY_CLASSES_ROOT\CLSID\{384e2e89-1534-4877-ae1b-b90b08d1fc5c}.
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
        m_name = "MC-SDSS_Lang_lt_command" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        DoLocaliseItem(rm)


        Try

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")

        End Try

    End Sub
    Public Sub DoLocaliseItem(ByVal rm As ResourceManager)
        ' Each key is the runtime type name plus a suffix, here "Lang_lt_command_caption", so
        ' renaming the class also requires renaming the resource entries.
        m_caption = rm.GetString(Me.GetType().Name & "_caption") 'can be localised
        m_message = rm.GetString(Me.GetType().Name & "_message") 'can be localised 
        m_toolTip = rm.GetString(Me.GetType().Name & "_toolTip") 'can be localised
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' A Nothing hook leaves m_enabled at whatever value it already had.
        If Not hook Is Nothing Then
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    Public Overrides Sub OnClick()
        SDSSCommand.doLocalizeApp("lt")
    End Sub

End Class
