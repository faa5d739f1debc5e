' Defines the ArcMap command that checks for a Standard ArcGIS licence and, when one is available,
' initializes it and sets frmSDSS.Licensed. Its constructor and DoLocaliseItem load text from the
' labels resources. OnCreate stores the hook and enables the command only in ArcMap. The shared
' COM functions add it to the ArcMap commands category, and SDSSMenu lists it by its ClassId.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports System.Resources

<ComClass(Registration.ClassId, Registration.InterfaceId, Registration.EventsId), _
 ProgId("ArcGISMCSDSS.Registration")> _
Public NotInheritable Class Registration
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "572a9226-a32d-476c-bb17-ab547e08e00f"
    Public Const InterfaceId As String = "9af66615-1630-46b8-bb6d-0f624ed13b69"
    Public Const EventsId As String = "45a4679d-dd33-4634-a140-1501002862b7"
#End Region

    ''' <summary>
    ''' This field is set from the hook in OnCreate and holds the host application that the command
    ''' was created in.
    ''' </summary>
    Private m_application As IApplication

    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

    Public Sub New()
        Dim rm As ResourceManager = My.Resources.labels.ResourceManager
        m_category = rm.GetString("category") 'localizable text
        ' Unlike the other fields, m_name is fixed text, so it stays the same whatever culture the
        ' resources resolve to.
        m_name = "MC-SDSS_Registration" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        DoLocaliseItem(rm)

        Try
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
    Public Sub DoLocaliseItem(ByVal rm As ResourceManager)
        ' For this class the keys are "Registration_caption", "Registration_message" and
        ' "Registration_toolTip".
        m_caption = rm.GetString(Me.GetType().Name & "_caption") 'can be localised
        m_message = rm.GetString(Me.GetType().Name & "_message") 'can be localised 
        m_toolTip = rm.GetString(Me.GetType().Name & "_toolTip") 'can be localised
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook IsNot Nothing Then
            ' The cast runs before the ArcMap test, and CType raises an InvalidCastException for a
            ' hook that does not implement IApplication.
            m_application = CType(hook, IApplication)
            If TypeOf hook Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' The same check as SdeDb's: the Standard licence must be available before Initialize.
        Dim productCode As esriLicenseProductCode = esriLicenseProductCode.esriLicenseProductCodeStandard
        Dim aoInitialize As IAoInitialize = New AoInitializeClass
        ' Initialize runs only when the product reports esriLicenseAvailable. Any other status
        ' takes the error branch and leaves frmSDSS.Licensed untouched.
        If aoInitialize.IsProductCodeAvailable(productCode) = esriLicenseStatus.esriLicenseAvailable Then
            aoInitialize.Initialize(productCode)
            frmSDSS.Licensed = True
            common.MsgInfo(My.Resources.labels.sMsgLicenceOk)
        Else
            common.MsgErr(My.Resources.labels.sMsgLicenceFailed)
        End If
    End Sub
End Class
