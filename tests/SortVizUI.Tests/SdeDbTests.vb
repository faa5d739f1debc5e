Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Runs SdeDb, common.FillList and ArcMapEditing against workspaces backed by CSV files in
''' temporary folders.
''' </summary>
Public Class SdeDbTests

    ''' <summary>A new folder holding name.csv with these lines.</summary>
    Friend Shared Function CsvFolder(ByVal name As String, ParamArray lines As String()) As String
        ' The "N" format gives 32 hex digits without hyphens, so each call gets its own folder;
        ' nothing here deletes it.
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(folder, name & ".csv"), lines)
        Return folder
    End Function

    <Fact>
    Public Sub GetTableName_joins_database_owner_and_table()
        ' Empty and Nothing both leave a part out; the owner is passed already ending in a dot
        ' while the database gets its dot added, so ("PARCELS", "GIS.", "SDE") gives
        ' "SDE.GIS.PARCELS".
        Assert.Equal("PARCELS", SdeDb.GetTableName("PARCELS", "", ""))
        Assert.Equal("GIS.PARCELS", SdeDb.GetTableName("PARCELS", "GIS.", Nothing))
        Assert.Equal("SDE.PARCELS", SdeDb.GetTableName("PARCELS", Nothing, "SDE"))
        Assert.Equal("SDE.GIS.PARCELS", SdeDb.GetTableName("PARCELS", "GIS.", "SDE"))
    End Sub

    ''' <summary>A dataset in a workspace whose edit session fails to stop with a COM error.</summary>
    Private Class FailingWorkspace
        Implements IDataset, IWorkspace, IFeatureWorkspace, IWorkspaceEdit
        ''' <summary>
        ''' One property answers three interface members and is never set, so it stays Nothing.
        ''' </summary>
        Public ReadOnly Property Name As String Implements IDataset.Name, IDataset.BrowseName, IWorkspace.PathName
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                ' Returning itself means SdeDb reaches this same object when it asks the dataset
                ' for its workspace.
                Return Me
            End Get
        End Property
        Public Function OpenTable(ByVal name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Return Nothing
        End Function
        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return Nothing
        End Function
        ''' <summary>
        ''' A single empty sub stands in for starting, stopping and aborting an edit operation.
        ''' </summary>
        Public Sub Operation() Implements IWorkspaceEdit.StartEditOperation, IWorkspaceEdit.StopEditOperation, IWorkspaceEdit.AbortEditOperation
        End Sub
        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
        End Sub
        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            ' Only stopping the edit session fails, so the failing case gets past StartEditing and
            ' throws at StopEditing.
            Throw New COMException("The edits could not be saved.")
        End Sub
        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return True
        End Function
    End Class

    <Fact>
    Public Sub A_saved_edit_is_written_back_an_aborted_one_leaves_the_rows_as_they_were_and_a_failed_one_throws()
        Dim folder = CsvFolder("parcels", "name,area", "a,10", "b,20")
        Dim table As ITable = New Workspace(folder).OpenTable("parcels")
        Dim area = table.FindField("area")

        Using db As New SdeDb(CType(table, IDataset))
            db.StartEditing()
            ' Row IDs start at 1 here, so row 2 is "b" with area 20 and row 1 is "a" with area 10.
            Dim row = table.GetRow(2)
            row.Value(area) = 25.5
            row.Store()
            db.StopEditing(True)
        End Using
        ' Saving rewrites the whole CSV, with the new value written as 25.5.
        Assert.Equal({"name,area", "a,10", "b,25.5"}, File.ReadAllLines(Path.Combine(folder, "parcels.csv")))

        Dim db2 As New SdeDb(CType(table, IDataset))
        db2.StartEditing()
        Dim row2 = table.GetRow(1)
        row2.Value(area) = 99
        row2.Store()
        ' The stored change is aborted, then a new empty session is saved; the row and the file
        ' must both still hold 10.
        db2.AbortEditOperation()
        db2.StartEditing()
        db2.StopEditing(True)
        Assert.Equal(10.0, table.GetRow(1).Value(area))
        Assert.Equal("a,10", File.ReadAllLines(Path.Combine(folder, "parcels.csv"))(1))

        Dim failing As New SdeDb(New FailingWorkspace())
        failing.StartEditing()
        ' The COM error from the workspace must reach the caller of StopEditing.
        Assert.Throws(Of COMException)(Sub() failing.StopEditing(True))
    End Sub

    <Fact>
    Public Sub A_wrapped_dataset_opens_the_tables_of_its_workspace_and_searches_them()
        Dim folder = CsvFolder("parcels", "name,area", "a,10", "b,20", "c,30")
        ' A domain is read from a file named after it plus ".domain.csv", with code and name
        ' columns in that order.
        File.WriteAllLines(Path.Combine(folder, "zoning.domain.csv"), {"code,name", "R,Residential", "C,Commercial", "I,Industrial"})
        Dim dataset = CType(New Workspace(folder).OpenTable("parcels"), IDataset)
        Using db As New SdeDb(dataset)
            ' Opening "parcels" through the wrapper must give back the very dataset it was built
            ' on, whether opened as a table or as a feature class.
            Assert.Same(dataset, db.OpenTable("parcels", ""))
            Assert.Same(dataset, db.OpenFeatureClass("parcels"))
            ' Of areas 10, 20 and 30, only b and c pass "area > 15"; field 1 holds the name.
            Dim cursor = SdeDb.DoSearch(db.OpenTable("parcels", ""), "area > 15", True)
            Assert.Equal("b", cursor.NextRow().Value(1))
            Assert.Equal("c", cursor.NextRow().Value(1))
            Assert.Null(cursor.NextRow())
            Dim zoning = CType(db.GetCodedValueDomain("zoning"), ICodedValueDomain)
            Assert.Equal(3, zoning.CodeCount)
            Assert.Equal({"R", "C", "I"}, Enumerable.Range(0, 3).Select(Function(i) CStr(zoning.Value(i))))
            Assert.Equal({"Residential", "Commercial", "Industrial"}, Enumerable.Range(0, 3).Select(Function(i) zoning.Name(i)))
            ' An unknown domain gives Nothing instead of throwing.
            Assert.Null(db.GetCodedValueDomain("nosuch"))
            ' A value with no code, asked for twice, and one of a missing domain give their own text.
            Assert.Equal({"Commercial", "X", "X", "R"}, {db.GetDomainValue("zoning", "C"), db.GetDomainValue("zoning", "X"),
                                                        db.GetDomainValue("zoning", "X"), db.GetDomainValue("nosuch", "R")})
        End Using
    End Sub

    <Fact>
    Public Sub FillList_interleaves_the_empty_registration_settings_with_numbers()
        ' With both arguments empty, the seven entries alternate, so positions 1, 3 and 5 are
        ' empty and positions 0, 2, 4 and 6 hold numbers.
        Dim list = common.FillList("", "")
        Assert.Equal(7, list.Count)
        Assert.Equal({"", "", ""}, {list(1), list(3), list(5)})
        ' CInt throws on any entry that is not a number, which also fails the test.
        Assert.All({list(0), list(2), list(4), list(6)}, Sub(n) Assert.InRange(CInt(n), 1, 999))
    End Sub

    <Fact>
    Public Sub The_connection_constructor_throws_without_a_licence()
        ' The connection constructor checks the licence before anything else and throws an
        ' ApplicationException with this exact message.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() New SdeDb("sde:5151", "gis", "pw", "SDE", "SDE.DEFAULT"))
        Assert.Equal("License is not available.", ex.Message)
    End Sub

    <Fact>
    Public Sub ArcMapEditing_keeps_at_most_one_operation_open()
        Dim workspace As New Workspace(CsvFolder("t", "x", "1"))
        workspace.OpenTable("t")
        Dim editor As New Editor()
        ' The editor is already editing when ArcMapEditing wraps it, which IsEditting must report.
        editor.StartEditing(workspace)
        Using editing As New ArcMapEditing(editor)
            Assert.True(editing.IsEditting)
            editing.StartOperation()
            ' A second start while one operation is open, a stop with none open and an abort with
            ' none open must all pass without throwing.
            editing.StartOperation()
            editing.StopOperation("first")
            editing.StopOperation("again")
            editing.AbortOperation()
        End Using
        ' Disposing ArcMapEditing leaves the editor's session open, so it is stopped here without
        ' saving.
        editor.StopEditing(False)
        Assert.Equal(esriEditState.esriStateNotEditing, editor.EditState)
    End Sub

End Class
