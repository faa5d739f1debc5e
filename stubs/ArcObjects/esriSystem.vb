' Stand-in for ArcObjects: esriSystem and DataSourcesGDB. The licence manager always refuses.
Imports System.Runtime.InteropServices

Namespace esriSystem

    Public Enum esriLicenseProductCode
        esriLicenseProductCodeBasic = 40
        esriLicenseProductCodeStandard = 50
        esriLicenseProductCodeAdvanced = 60
    End Enum

    Public Enum esriLicenseStatus
        esriLicenseAvailable = 10
        esriLicenseNotLicensed = 20
        esriLicenseUnavailable = 30
        esriLicenseFailure = 40
        esriLicenseAlreadyInitialized = 50
        esriLicenseNotInitialized = 60
        esriLicenseCheckedOut = 70
        esriLicenseCheckedIn = 80
    End Enum

    Public Interface IAoInitialize
        Function IsProductCodeAvailable(ByVal ProductCode As esriLicenseProductCode) As esriLicenseStatus
        Function Initialize(ByVal ProductCode As esriLicenseProductCode) As esriLicenseStatus
    End Interface

    ''' <summary>ArcGIS's licence manager: no licence is to be had here, so it never grants one.</summary>
    Public Class AoInitializeClass
        Implements IAoInitialize
        ''' <summary>
        ''' Fixed answers regardless of ProductCode: NotLicensed here and NotInitialized from
        ''' Initialize, whereas ArcObjects reports the licences actually present.
        ''' </summary>
        Public Function IsProductCodeAvailable(ByVal ProductCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.IsProductCodeAvailable
            Return esriLicenseStatus.esriLicenseNotLicensed
        End Function
        Public Function Initialize(ByVal ProductCode As esriLicenseProductCode) As esriLicenseStatus Implements IAoInitialize.Initialize
            Return esriLicenseStatus.esriLicenseNotInitialized
        End Function
    End Class

    Public Interface IPropertySet
        Sub SetProperty(ByVal Name As String, ByVal Value As Object)
        Function GetProperty(ByVal Name As String) As Object
    End Interface

    Public Class PropertySet
        Implements IPropertySet
        Private ReadOnly values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Sub SetProperty(ByVal Name As String, ByVal Value As Object) Implements IPropertySet.SetProperty
            values(Name) = Value
        End Sub
        Public Function GetProperty(ByVal Name As String) As Object Implements IPropertySet.GetProperty
            Dim value As Object = Nothing
            values.TryGetValue(Name, value)
            Return value
        End Function
    End Class

    Public Class UID
        Public Property Value As Object
    End Class

End Namespace

Namespace DataSourcesGDB

    ''' <summary>ArcSDE connections: there is no ArcSDE server here.</summary>
    Public Class SdeWorkspaceFactory
        Implements Geodatabase.IWorkspaceFactory
        Public Function Open(ByVal ConnectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As Geodatabase.IWorkspace Implements Geodatabase.IWorkspaceFactory.Open
            ' Always throws a COMException naming the INSTANCE property, where ArcObjects would
            ' open a connection to the server.
            Throw New COMException("No ArcSDE server is here: " & CStr(ConnectionProperties.GetProperty("INSTANCE")))
        End Function
    End Class

End Namespace
