Imports System.Runtime.InteropServices
Imports System.Data
Imports System.IO.Path
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports System.Diagnostics
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Wraps one geodatabase workspace with its table-name prefixes and a single edit session.
''' m_EditState records whether this class opened that session.
''' </summary>
Public Class SdeDb
    Implements IDisposable
    Private aoInitialize As IAoInitialize = Nothing
    Private featureWorkspace As IFeatureWorkspace = Nothing
    Private m_EditState As Boolean = False

    Private m_Database As String
    Private m_Owner As String
    ''' <summary>
    ''' Shared by every instance. Keys are the domain name joined directly to a code, and values are
    ''' the code's description.
    ''' </summary>
    Private Shared domains As IDictionary(Of String, String) = New Dictionary(Of String, String)
    Public Sub New(pDataset As IDataset)
        MyBase.New()

        ' The owner prefix keeps its trailing dot. m_Database stays unset here, so names built
        ' later get no database part.
        m_Owner = SdeDb.Get_Prefix(pDataset)
        featureWorkspace = pDataset.Workspace
    End Sub
    Public Shared Function Get_Prefix(ByRef pDataset As IDataset) As String
        Try
            Dim bname As String = pDataset.BrowseName
            ' Keeps everything up to and including the last dot, so "GIS.PARCELS" gives "GIS.". A
            ' name with no dot gives "".
            bname = Left(bname, InStrRev(bname, "."))
            Return bname
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Sub New(ByVal connectionString As String, ByVal user As String, _
                     ByVal password As String, ByVal database As String, _
                     ByVal version As String)
        MyBase.New()
        ' The license must be available before Initialize is called. Otherwise New throws and no
        ' workspace is opened.
        Dim productCode As esriLicenseProductCode = esriLicenseProductCode.esriLicenseProductCodeStandard
        aoInitialize = New AoInitializeClass

        Dim esriLicenseStatus As ESRI.ArcGIS.esriSystem.esriLicenseStatus = _
            aoInitialize.IsProductCodeAvailable(productCode)

        If esriLicenseStatus = ESRI.ArcGIS.esriSystem.esriLicenseStatus.esriLicenseAvailable Then
            aoInitialize.Initialize(productCode)

            Dim propertySet As IPropertySet = New PropertySet
            With propertySet
                .SetProperty("INSTANCE", connectionString)
                .SetProperty("USER", user)
                .SetProperty("PASSWORD", password)
                .SetProperty("DATABASE", database)
                .SetProperty("VERSION", version)
            End With

            Dim featureWorkspaceFactory As IWorkspaceFactory = New SdeWorkspaceFactory()

            featureWorkspace = featureWorkspaceFactory.Open(propertySet, 0)
            m_Database = database
            ' The trailing dot matches the form Get_Prefix returns, because GetTableName appends
            ' owner and table with no separator.
            m_Owner = user + "."
        Else
            Throw New ApplicationException("License is not available.")
        End If
    End Sub
    ''' <summary>
    ''' The owner must already end in a dot, and the database gets one added. For example,
    ''' "PARCELS", "GIS." and "SDE" give "SDE.GIS.PARCELS".
    ''' </summary>
    Public Shared Function GetTableName(ByVal tableName As String, ByVal owner As String, ByVal database As String) As String
        If String.IsNullOrEmpty(database) Then
            If String.IsNullOrEmpty(owner) Then
                Return "" + tableName
            Else
                Return "" + owner + tableName
            End If
        Else
            If String.IsNullOrEmpty(owner) Then
                Return database + "." + tableName
            Else
                Return database + "." + owner + tableName
            End If
        End If
    End Function
    Public Function GetTableName(ByVal tableName As String, ByVal owner As String) As String
        Return GetTableName(tableName, owner, m_Database)
    End Function
    Public Function OpenTable(ByVal tableName As String, ByVal owner As String) As ITable
        Dim fullTableName As String = GetTableName(tableName, owner, m_Database)
        Return featureWorkspace.OpenTable(fullTableName)
    End Function
    Public Function OpenFeatureClass(ByVal tableName As String, ByVal owner As String) As IFeatureClass
        Dim fullTableName As String = GetTableName(tableName, owner, m_Database)
        Return featureWorkspace.OpenFeatureClass(fullTableName)
    End Function
    Public Function OpenFeatureClass(ByVal tableName As String) As IFeatureClass
        Return OpenFeatureClass(tableName, m_Owner)

    End Function
    Public Shared Function DoSearch(ByVal pTable As ITable, ByVal whereClause As String, ByVal recycling As Boolean) As ICursor
        Dim pCursor As ICursor = Nothing
        Dim pQFilter As IQueryFilter = New QueryFilter
        pQFilter.WhereClause = whereClause
        ' With recycling set to True, the cursor reuses one row object for every fetch. The caller
        ' owns the returned cursor.
        pCursor = pTable.Search(pQFilter, recycling)

        ' Only the filter is released here, after Search has used it.
        If Marshal.IsComObject(pQFilter) Then Marshal.ReleaseComObject(pQFilter)

        Return pCursor
    End Function
    Public Function GetCodedValueDomain(ByVal DomainName As String) As IDomain
        Dim pDomain As IDomain
        Dim workspaceDom As IWorkspaceDomains = featureWorkspace
        pDomain = workspaceDom.DomainByName(DomainName)
        Return pDomain
    End Function
    ''' <summary>
    ''' A domain that is missing or not coded gives an empty table with both columns. The
    ''' "DomainName" column holds each code's description, and "DomainValue" holds the code.
    ''' </summary>
    Friend Function GetDomainValuesAsDatatable(ByVal DomainName As String) As DataTable
        Dim codedDomain As ICodedValueDomain
        Dim dt As DataTable
        Dim dr As DataRow

        dt = New DataTable()
        dt.Columns.Add("DomainName", Type.GetType("System.String"))
        dt.Columns.Add("DomainValue", Type.GetType("System.String"))
        codedDomain = TryCast(GetCodedValueDomain(DomainName), ICodedValueDomain)
        If (Not codedDomain Is Nothing) Then
            For i As Integer = 0 To codedDomain.CodeCount - 1
                dr = dt.NewRow()
                dr.Item("DomainName") = codedDomain.Name(i)
                dr.Item("DomainValue") = codedDomain.Value(i)
                dt.Rows.Add(dr)
            Next
        End If
        Return dt
    End Function
    Friend Function GetDomainValue(ByVal DomainName As String, ByVal value As Object) As String
        ' Checks the cache first. The domain is read only if this name and value pair is absent,
        ' and then all its codes are cached at once (anew for a value with no code). A missing or
        ' uncoded domain caches nothing.
        If Not domains.ContainsKey(DomainName & value) Then
            Dim codedDomain As ICodedValueDomain = TryCast(GetCodedValueDomain(DomainName), ICodedValueDomain)
            If codedDomain Is Nothing Then Return value.ToString
            For i As Integer = 0 To codedDomain.CodeCount - 1
                domains(DomainName & codedDomain.Value(i)) = codedDomain.Name(i)
            Next
            If Marshal.IsComObject(codedDomain) Then Marshal.ReleaseComObject(codedDomain)
        End If
        If domains.ContainsKey(DomainName & value) Then
            Return domains.Item(DomainName & value)
        End If
        ' A value with no cached description is returned as its own text.
        Return value.ToString
    End Function
    Public Sub StartEditing()
        If m_EditState Then
            Return
        End If

        Dim edit As IWorkspaceEdit = featureWorkspace

        ' Opens the session without undo and redo, then one edit operation that StopEditing
        ' closes. A second call while the session is open does nothing.
        edit.StartEditing(False)
        edit.StartEditOperation()
        m_EditState = True

    End Sub
    Friend Sub AbortEditOperation()
        ' The operation is aborted and the session ended without saving. The flag is then cleared,
        ' so later StopEditing and Dispose calls return, and StartEditing can open a new session.
        If Not m_EditState Then Return

        Dim edit As IWorkspaceEdit = featureWorkspace
        edit.AbortEditOperation()
        edit.StopEditing(False)
        m_EditState = False
    End Sub
    Public Sub StopEditing(ByVal saveChanges As Boolean)
        If Not m_EditState Then Return

        Dim edit As IWorkspaceEdit = featureWorkspace

        'ecognizes that some edit operations (such as the FieldCalculator edit dialog) make additional call(s) to
        'IWorkspaceEdit::StartEditing to create internal sub-operations. It could be that when editing the
        'DomainTableScheme class, the GeodatabaseTableScheme class, and the TableScheme base class, we
        'had made calls to IWorkspaceEdit::StopEditOperation too many times. The net effect was we ended with a
        'call to IWorkspaceEdit::StopEditing before calling IWorkspaceEdit::StopEditOperation.

        'This resulted in two problems:
        '1. An unhandled exception in the DomainTableScheme::EditSchema method.
        '2. An undo stack in ArcMap where the last few operations could not be undone. This resulted in the undo button
        'being disabled earlier than was needed.

        Try
            ' The operation must be stopped before the session, because the session cannot end
            ' while an operation is still open.
            edit.StopEditOperation()
            edit.StopEditing(saveChanges)
        Catch e As System.Runtime.InteropServices.COMException
            ' Only the two error codes tested below lead to a reconcile of the current version
            ' against its own name, followed by another try to stop. This repeats while a retry
            ' fails with one of those codes. Any other COM error ends the loop and is rethrown,
            ' the session still open.
            Dim reconcileTries As Integer = e.ErrorCode
            Do While (reconcileTries = -2147217147 OrElse _
                                    reconcileTries = -2147217137)
                reconcileTries = 0
                Try
                    Dim versionInteface As IVersion = CType(edit, IVersion)
                    Dim versionEditInterface As IVersionEdit = CType(edit, IVersionEdit)
                    versionEditInterface.Reconcile(versionInteface.VersionName)
                    edit.StopEditing(saveChanges)
                Catch ex As System.Runtime.InteropServices.COMException
                    reconcileTries = ex.ErrorCode
                End Try
            Loop
            If reconcileTries <> 0 Then Throw
        End Try
        ' Cleared once the session has stopped. An exception leaves the flag set.
        m_EditState = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_EditState Then
            Try
                ' Unsaved edits are discarded, not saved. A failure is only traced, so Dispose
                ' still releases the COM objects.
                StopEditing(False)
                m_EditState = False
            Catch ex As Exception
                Trace.WriteLine("SdeDb::Dispose: " + ex.Message)
            End Try
        End If
        If Not (aoInitialize Is Nothing) Then
            If Marshal.IsComObject(aoInitialize) Then Marshal.ReleaseComObject(aoInitialize)
            aoInitialize = Nothing
        End If
        If Not (featureWorkspace Is Nothing) Then
            ' The workspace is released even when it came from the dataset passed to New.
            If Marshal.IsComObject(featureWorkspace) Then Marshal.ReleaseComObject(featureWorkspace)
            featureWorkspace = Nothing
        End If
    End Sub
End Class
