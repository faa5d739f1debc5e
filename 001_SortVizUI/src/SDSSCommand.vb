' Provides an ArcMap command whose click opens frmSDSS on the active map, and a shared routine
' that switches the interface language. OnCreate must run first, because it stores the application
' in a shared field that OnClick and doLocalizeApp both read. Registration files the class by its
' COM GUID. doLocalizeApp later finds this command and sibling commands and bars by GUID, then
' reloads their texts from the labels resources.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Threading
Imports SortViz.UI.common
Imports SortViz.UI.My.Resources

<ComClass(SDSSCommand.ClassId, SDSSCommand.InterfaceId, SDSSCommand.EventsId), _
 ProgId("ArcGISMCSDSS.SDSSCommand")> _
Public NotInheritable Class SDSSCommand : Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' SDSSToolbar adds this command, and doLocalizeApp finds it, by this ClassId.
    ''' </summary>
    Public Const ClassId As String = "6202ec28-ff05-4711-8437-a25925457183"
    Public Const InterfaceId As String = "1ad64b89-9ae9-431c-afed-e5f226d87fae"
    Public Const EventsId As String = "0875bd63-a7ed-4a75-910b-b49c20e9b056"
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
        ' The doubled braces emit literal braces, giving a key such as
        ' HKEY_CLASSES_ROOT\CLSID\{guid}, which MxCommands registers under the ArcMap commands
        ' category.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Shared so that the shared doLocalizeApp can reach it; each OnCreate overwrites it, and
    ''' TryCast leaves Nothing for a hook that is not an IApplication.
    ''' </summary>
    Private Shared m_application As IApplication

    Public Sub New()
        Dim rmLocal As System.Resources.ResourceManager
        rmLocal = labels.ResourceManager
        m_category = rmLocal.GetString("category")
        ' Unlike the category and the texts set below, the name is fixed rather than read from
        ' resources.
        m_name = "MC-SDSS_SDSSCommand" 'localizable text

        'localizable text 
        DoLocaliseItem(rmLocal)
        Try
        Catch ex As Exception
            Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try

    End Sub

    ''' <summary>
    ''' Keys come from the runtime type name, so this class reads SDSSCommand_caption,
    ''' SDSSCommand_message and SDSSCommand_toolTip; a missing key yields Nothing.
    ''' </summary>
    Public Sub DoLocaliseItem(ByVal rm As System.Resources.ResourceManager)
        m_caption = rm.GetString(Me.GetType.Name & "_caption")
        m_message = rm.GetString(Me.GetType.Name & "_message")
        m_toolTip = rm.GetString(Me.GetType.Name & "_toolTip")
    End Sub
    Friend Shared Sub doLocalizeApp(ByVal locale As String)
        Try
            Dim cultureInfo As CultureInfo = New CultureInfo(locale)
            ' Change language
            System.Threading.Thread.CurrentThread.CurrentUICulture = cultureInfo
            common.SetValue(locale)

            Dim uid As UID = New UID
            Dim rm As System.Resources.ResourceManager
            rm = labels.ResourceManager
            uid.Value = "{6202ec28-ff05-4711-8437-a25925457183}"

            Dim ribbonTool As ICommandItem = m_application.Document.CommandBars.Find(uid, False, False)
            ' If Find returns Nothing, this access throws and jumps to the handler, leaving this
            ' item and every later one untranslated.
            Dim command As SDSSCommand = ribbonTool.Command

            command.DoLocaliseItem(rm)

            'About action
            uid.Value = "{961a1dc2-5d90-42b6-8fa0-ab4a2c72e74c}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)
            Dim About As About = ribbonTool.Command

            About.DoLocaliseItem(rm)

            'Registration
            uid.Value = "{572a9226-a32d-476c-bb17-ab547e08e00f}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)
            Dim Registration As Registration = ribbonTool.Command

            Registration.DoLocaliseItem(rm)

            uid.Value = "{384e2e89-1534-4877-ae1b-b90b08d1fc5c}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)
            Dim Lang_lt_command As Lang_lt_command = ribbonTool.Command

            Lang_lt_command.DoLocaliseItem(rm)

            uid.Value = "{c4702d1b-78c0-479d-b094-0cd7dba77a0a}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)
            Dim Lang_en_command As Lang_en_command = ribbonTool.Command

            Lang_en_command.DoLocaliseItem(rm)

            uid.Value = "{3678964f-8a19-4604-9546-385c2d88080c}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)

            ' For these bars only the caption is replaced, taken from a fixed resource key rather
            ' than one built from a type name.
            ribbonTool.Caption = rm.GetString("SDSSToolbar_caption")

            uid.Value = "{02afd1bd-9706-4d1d-9a4a-cdc0e03c1264}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)

            ribbonTool.Caption = rm.GetString("SDSSMenu_caption")

            uid.Value = "{b841be9e-1436-4398-8e68-62be8ea591ab}"
            ribbonTool = m_application.Document.CommandBars.Find(uid, False, False)

            ribbonTool.Caption = rm.GetString("Language_caption")

        Catch ex As Exception
            ' Items updated before a failure keep their new texts, and the thread culture and
            ' saved locale stay changed.
            common.MsgErr(labels.sMsgException & ex.ToString)
        End Try


    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook IsNot Nothing Then
            m_application = TryCast(hook, IApplication)
        End If
    End Sub

    Public Overrides Sub OnClick()
        Dim form As New frmSDSS
        ' The form receives the document's active map before it is shown; each click creates a
        ' separate modeless form.
        form.mMap = CType(m_application.Document, IMxDocument).FocusMap
        form.Show()
    End Sub
    Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' ArcMap reads this to decide whether the button is available, so the command is
            ' usable only while frmSDSS.Licensed is True.
            Return frmSDSS.Licensed
        End Get
    End Property
End Class
