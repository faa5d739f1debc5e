' Stand-in for ArcObjects: Geodatabase. A workspace is a folder of CSV files, each table one file,
' held in memory as a System.Data.DataTable with an OBJECTID field numbered 1, 2, 3... in file order.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
    End Enum

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Editable As Boolean
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IRow
        Property Value(ByVal Index As Integer) As Object
        Sub Store()
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IQueryFilter
        Property WhereClause As String
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter
        Public Property WhereClause As String Implements IQueryFilter.WhereClause
    End Class

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(ByVal Name As String) As Integer
        ReadOnly Property HasOID As Boolean
        ReadOnly Property OIDFieldName As String
    End Interface

    Public Interface ITable
        Inherits IClass
        Function RowCount(ByVal QueryFilter As IQueryFilter) As Integer
        Function GetRow(ByVal OID As Integer) As IRow
        Function Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor
    End Interface

    Public Interface IFeatureClass
        Inherits IClass
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property BrowseName As String
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenTable(ByVal Name As String) As ITable
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Sub StopEditing(ByVal saveEdits As Boolean)
        Function IsBeingEdited() As Boolean
    End Interface

    Public Interface IDomain
        ReadOnly Property Name As String
    End Interface

    Public Interface ICodedValueDomain
        ReadOnly Property CodeCount As Integer
        ReadOnly Property Name(ByVal Index As Integer) As String
        ReadOnly Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface IWorkspaceDomains
        ReadOnly Property DomainByName(ByVal Name As String) As IDomain
    End Interface

    Public Interface IVersion
        ReadOnly Property VersionName As String
    End Interface

    Public Interface IVersionEdit
        Function Reconcile(ByVal VersionName As String) As Boolean
    End Interface

    Public Interface IWorkspaceFactory
        Function Open(ByVal ConnectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        ReadOnly Property Target As ITable
        Sub Add(ByVal OID As Integer)
        Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor)
    End Interface

    ''' <summary>The OIDs chosen from one table.</summary>
    Public Class SelectionSet
        Implements ISelectionSet
        Private ReadOnly oids As New SortedSet(Of Integer)
        Private ReadOnly m_target As Table
        Public Sub New(ByVal target As ITable)
            m_target = target
        End Sub
        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return oids.Count
            End Get
        End Property
        Public ReadOnly Property Target As ITable Implements ISelectionSet.Target
            Get
                Return m_target
            End Get
        End Property
        Public Sub Add(ByVal OID As Integer) Implements ISelectionSet.Add
            oids.Add(OID)
        End Sub
        Public Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor) Implements ISelectionSet.Search
            Cursor = m_target.Select(QueryFilter, oids)
        End Sub
    End Class

    Public Class Field
        Implements IField
        Private ReadOnly column As DataColumn
        Friend Sub New(ByVal column As DataColumn)
            Me.column = column
        End Sub
        Public ReadOnly Property Name As String Implements IField.Name
            Get
                Return column.ColumnName
            End Get
        End Property
        Public ReadOnly Property Type As esriFieldType Implements IField.Type
            Get
                ' Only OID, Double or String comes out of this stub: a column is Double when every
                ' non-empty cell parses as a number, so whole-number fields report Double and
                ' dates report String, whereas ArcObjects reports each field's stored type.
                If column.AutoIncrement Then Return esriFieldType.esriFieldTypeOID
                Return If(column.DataType Is GetType(Double), esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeString)
            End Get
        End Property
        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return Not column.AutoIncrement
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IFields
        Private ReadOnly columns As DataColumnCollection
        Friend Sub New(ByVal columns As DataColumnCollection)
            Me.columns = columns
        End Sub
        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return columns.Count
            End Get
        End Property
        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return New Field(columns(Index))
            End Get
        End Property
        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            Return columns.IndexOf(Name)
        End Function
    End Class

    ''' <summary>A row; values set are held until Store.</summary>
    Public Class Row
        Implements IRow
        Private ReadOnly m_row As DataRow
        Private ReadOnly m_table As Table
        Friend Sub New(ByVal table As Table, ByVal row As DataRow)
            m_table = table
            m_row = row
        End Sub
        Public Property Value(ByVal Index As Integer) As Object Implements IRow.Value
            Get
                Return m_row(Index)
            End Get
            Set(ByVal value As Object)
                m_row.BeginEdit()
                m_row(Index) = value
            End Set
        End Property
        Public Sub Store() Implements IRow.Store
            m_row.EndEdit()
            m_table.Changed = True
            If Not m_table.Owner.IsBeingEdited() Then m_table.Save()
        End Sub
    End Class

    Public Class Cursor
        Implements ICursor
        Private ReadOnly rows As IEnumerator(Of DataRow)
        Private ReadOnly m_table As Table
        Friend Sub New(ByVal table As Table, ByVal rows As IEnumerable(Of DataRow))
            m_table = table
            Me.rows = rows.GetEnumerator()
        End Sub
        Public Function NextRow() As IRow Implements ICursor.NextRow
            If rows.MoveNext() Then Return New Row(m_table, rows.Current)
            Return Nothing
        End Function
    End Class

    ''' <summary>A table or feature class read from one CSV file.</summary>
    Public Class Table
        Implements ITable, IFeatureClass, IDataset
        Public Const OID As String = "OBJECTID"
        Friend Data As DataTable
        Friend Changed As Boolean
        Friend ReadOnly Owner As Workspace
        Private ReadOnly file As String

        Friend Sub New(ByVal owner As Workspace, ByVal name As String)
            Me.Owner = owner
            file = Path.Combine(owner.PathName, name & ".csv")
            ' A table with no CSV file gives a FileNotFoundException in this stub, whereas
            ' ArcObjects' OpenTable throws a COMException.
            Dim lines As String() = System.IO.File.ReadAllLines(file)
            Dim cells = lines.Skip(1).Where(Function(l) l.Length > 0).Select(Function(l) l.Split(","c)).ToList()
            Data = New DataTable(name)
            Dim oidColumn = Data.Columns.Add(OID, GetType(Integer))
            oidColumn.AutoIncrement = True
            oidColumn.AutoIncrementSeed = 1
            Data.PrimaryKey = {oidColumn}
            Dim header As String() = lines(0).Split(","c)
            For c As Integer = 0 To header.Length - 1
                Dim col = c, d As Double
                Dim numeric = cells.All(Function(r) col >= r.Length OrElse r(col).Length = 0 OrElse _
                                            Double.TryParse(r(col), NumberStyles.Float, CultureInfo.InvariantCulture, d))
                Data.Columns.Add(header(c).Trim(), If(numeric, GetType(Double), GetType(String)))
            Next
            For Each r In cells
                Dim dr = Data.NewRow()
                For c As Integer = 0 To Math.Min(r.Length, header.Length) - 1
                    If r(c).Length > 0 Then dr(c + 1) = Convert.ChangeType(r(c), Data.Columns(c + 1).DataType, CultureInfo.InvariantCulture)
                Next
                Data.Rows.Add(dr)
            Next
        End Sub

        ''' <summary>Writes the rows back to the CSV file, OBJECTID left out.</summary>
        Friend Sub Save()
            Dim lines As New List(Of String)
            lines.Add(String.Join(",", Data.Columns.Cast(Of DataColumn).Skip(1).Select(Function(col) col.ColumnName)))
            For Each dr As DataRow In Data.Rows
                lines.Add(String.Join(",", dr.ItemArray.Skip(1).Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture))))
            Next
            System.IO.File.WriteAllLines(file, lines)
            Changed = False
        End Sub

        Friend Function [Select](ByVal filter As IQueryFilter, ByVal oids As ICollection(Of Integer)) As ICursor
            Dim where As String = If(filter Is Nothing, Nothing, filter.WhereClause)
            ' The where clause is read as a DataTable filter expression, not in the SQL of the
            ' underlying data source as in ArcObjects, and rows always come back sorted by
            ' OBJECTID.
            Dim rows = Data.Select(where, OID).Where(Function(r) oids Is Nothing OrElse oids.Contains(CInt(r(OID))))
            Return New Cursor(Me, rows.ToList())
        End Function

        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return New Fields(Data.Columns)
            End Get
        End Property
        Public Function FindField(ByVal Name As String) As Integer Implements IClass.FindField
            Return Data.Columns.IndexOf(Name)
        End Function
        Public ReadOnly Property HasOID As Boolean Implements IClass.HasOID
            Get
                ' Always True in this stub; ArcObjects gives False for a table that has no OID
                ' field.
                Return True
            End Get
        End Property
        Public ReadOnly Property OIDFieldName As String Implements IClass.OIDFieldName
            Get
                Return OID
            End Get
        End Property
        Public Function RowCount(ByVal QueryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return Data.Select(If(QueryFilter Is Nothing, Nothing, QueryFilter.WhereClause)).Length
        End Function
        Public Function GetRow(ByVal OID As Integer) As IRow Implements ITable.GetRow
            Dim dr = Data.Rows.Find(OID)
            If dr Is Nothing Then Throw New COMException("No row with OID " & OID)
            Return New Row(Me, dr)
        End Function
        ''' <summary>
        ''' Recycling is ignored, so every NextRow gives a new Row object; a recycling ArcObjects
        ''' cursor hands back the same row object refilled, so a row kept from an earlier call would
        ''' change there but not here.
        ''' </summary>
        Public Function Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean) As ICursor Implements ITable.Search
            Return [Select](QueryFilter, Nothing)
        End Function
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return Data.TableName
            End Get
        End Property
        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Data.TableName
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Owner
            End Get
        End Property
    End Class

    ''' <summary>A coded value domain read from name.domain.csv: a header, then one code,description line a code.</summary>
    Public Class CodedValueDomain
        Implements IDomain, ICodedValueDomain
        Private ReadOnly m_name As String
        Private ReadOnly codes As List(Of String())
        Friend Sub New(ByVal name As String, ByVal file As String)
            m_name = name
            codes = System.IO.File.ReadAllLines(file).Skip(1).Where(Function(l) l.Length > 0).Select(Function(l) l.Split(","c)).ToList()
        End Sub
        Public ReadOnly Property Name As String Implements IDomain.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property CodeCount As Integer Implements ICodedValueDomain.CodeCount
            Get
                Return codes.Count
            End Get
        End Property
        Public ReadOnly Property Name(ByVal Index As Integer) As String Implements ICodedValueDomain.Name
            Get
                Return codes(Index)(1)
            End Get
        End Property
        Public ReadOnly Property Value(ByVal Index As Integer) As Object Implements ICodedValueDomain.Value
            Get
                ' Each code is returned as the string read from the file, whereas ArcObjects
                ' returns the code in its field's type, such as an integer.
                Return codes(Index)(0)
            End Get
        End Property
    End Class

    ''' <summary>A folder of CSV tables, with one edit session and one edit operation at a time.</summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit, IWorkspaceDomains
        Private ReadOnly folder As String
        Private ReadOnly tables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Private sessionCopies As Dictionary(Of Table, DataTable)
        Private operationCopies As Dictionary(Of Table, DataTable)

        Public Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub
        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return folder
            End Get
        End Property
        Public Function OpenTable(ByVal Name As String) As ITable Implements IFeatureWorkspace.OpenTable
            If Not tables.ContainsKey(Name) Then tables(Name) = New Table(Me, Name)
            Return tables(Name)
        End Function
        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return OpenTable(Name)
        End Function
        Public ReadOnly Property DomainByName(ByVal Name As String) As IDomain Implements IWorkspaceDomains.DomainByName
            Get
                Dim file = Path.Combine(folder, Name & ".domain.csv")
                Return If(System.IO.File.Exists(file), New CodedValueDomain(Name, file), Nothing)
            End Get
        End Property

        Private Function CopyTables() As Dictionary(Of Table, DataTable)
            Return tables.Values.ToDictionary(Function(t) t, Function(t) t.Data.Copy())
        End Function
        Private Shared Sub Restore(ByVal copies As Dictionary(Of Table, DataTable))
            For Each kv In copies
                kv.Key.Data = kv.Value
            Next
        End Sub
        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return sessionCopies IsNot Nothing
        End Function
        ''' <summary>
        ''' withUndoRedo is ignored: an edit operation here can only be aborted while open, never
        ''' undone or redone once stopped.
        ''' </summary>
        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            If IsBeingEdited() Then Throw New COMException("The workspace is already being edited.")
            sessionCopies = CopyTables()
        End Sub
        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            If Not IsBeingEdited() OrElse operationCopies IsNot Nothing Then Throw New COMException("An edit operation cannot start here.")
            operationCopies = CopyTables()
        End Sub
        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            If operationCopies Is Nothing Then Throw New COMException("No edit operation is open.")
            operationCopies = Nothing
        End Sub
        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            If operationCopies Is Nothing Then Throw New COMException("No edit operation is open.")
            Restore(operationCopies)
            operationCopies = Nothing
        End Sub
        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If operationCopies IsNot Nothing Then Throw New COMException("An edit operation is still open.")
            If saveEdits Then
                For Each t In tables.Values.Where(Function(x) x.Changed)
                    t.Save()
                Next
            Else
                Restore(sessionCopies)
            End If
            sessionCopies = Nothing
        End Sub
    End Class

End Namespace
