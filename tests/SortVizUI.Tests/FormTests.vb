Imports System.IO
Imports System.Reflection
Imports SortViz.UI.My.Resources

''' <summary>
''' xUnit makes a new instance for each test, so the constructor rewrites the CSV files before each
''' test and Dispose calls CloseAll after it.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private folder As String
    Private toolbar As ToolStrip
    Private form As frmSDSS

    ''' <summary>Starts the host on these CSV files of folder and opens the form with the SDSS command.</summary>
    Private Sub Open(ByVal ParamArray args As String())
        ' Arguments starting with "--" pass through unchanged and all others are joined onto
        ' folder, keeping any "#..." suffix; Single requires Start to return exactly one window.
        Dim window = ArcMap.Host.Start(args.Select(Function(a) If(a.StartsWith("--"), a, Path.Combine(folder, a))).ToArray()).Single()
        frmSDSS.Licensed = True
        ArcMap.Host.RefreshItems()
        ' The window must hold exactly one ToolStrip; OpenForm clicks its first item.
        toolbar = window.Controls.OfType(Of ToolStrip)().Single()
        OpenForm()
    End Sub

    ''' <summary>Clicks the SDSS command; the form must open with no fault, which would end ArcMap's message loop.</summary>
    Private Sub OpenForm()
        Dim faults As New List(Of Exception)
        ' Exceptions thrown by UI event handlers go to Application.ThreadException rather than out
        ' of PerformClick, so they are collected here and checked only after the handler is
        ' removed.
        Dim record As Threading.ThreadExceptionEventHandler = Sub(sender, e) faults.Add(e.Exception)
        AddHandler Application.ThreadException, record
        Assert.Empty(Answering(Sub() toolbar.Items(0).PerformClick()))
        RemoveHandler Application.ThreadException, record
        Assert.Empty(faults)
        ' Application.OpenForms lists forms in the order they opened, so Last picks the newest
        ' form when OpenForm runs a second time in one test.
        form = Application.OpenForms.OfType(Of frmSDSS)().Last()
    End Sub

    ''' <summary>Types text in a file dialog's name box and presses its accept button.</summary>
    Private Shared Sub Type(ByVal dialog As Form, ByVal text As String)
        ' Only a box of exactly type ComboBox qualifies, and any box whose text contains "(*." is
        ' skipped, as a file-type filter list's would be.
        dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = text
        dialog.AcceptButton.PerformClick()
    End Sub

    ''' <summary>TOPSIS closeness worked out from its formulas, for columns of values, weights and lower-is-better flags.</summary>
    Private Shared Function Topsis(ByVal columns As Double()(), ByVal weights As Double(), ByVal isMin As Boolean()) As Double()
        ' Each value is divided by its column's Euclidean length and then multiplied by the
        ' column's weight; for example, price {80, 100, 160} has length √42000 ≈ 204.9, so 80
        ' becomes 0.390 × weight.
        Dim v = columns.Select(Function(col, j) col.Select(Function(x) x / Math.Sqrt(col.Sum(Function(y) y * y)) * weights(j)).ToArray()).ToArray()
        Dim best = v.Select(Function(col, j) If(isMin(j), col.Min(), col.Max())).ToArray()
        Dim worst = v.Select(Function(col, j) If(isMin(j), col.Max(), col.Min())).ToArray()
        ' A row best in every column has toBest 0 and closeness 1, and a row worst in every column
        ' has closeness 0; when all rows are equal, both distances are 0 and the result is 0/0,
        ' which is NaN.
        Return Enumerable.Range(0, columns(0).Length).Select(Function(i)
                   Dim toBest = Math.Sqrt(v.Select(Function(col, j) (col(i) - best(j)) ^ 2).Sum())
                   Dim toWorst = Math.Sqrt(v.Select(Function(col, j) (col(i) - worst(j)) ^ 2).Sum())
                   Return toWorst / (toBest + toWorst)
               End Function).ToArray()
    End Function

    Public Sub New()
        ' Appending "/" makes GetDirectoryName return the path CsvFolder gave, not its parent.
        folder = Path.GetDirectoryName(SdeDbTests.CsvFolder("homes", "name,price,area,saw,topsis", "A,80,50,,", "B,100,100,,", "C,160,25,,") & "/")
        ' flats starts as a copy of homes; tests that need other data overwrite it.
        File.Copy(Path.Combine(folder, "homes.csv"), Path.Combine(folder, "flats.csv"))
        ' schools has a single numeric field, pupils.
        File.WriteAllLines(Path.Combine(folder, "schools.csv"), {"name,pupils", "S1,300", "S2,200"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>A criteria row as the user fills it in the grid: use, field, min (0) or max (1), then the weight.</summary>
    Private Sub AddCriterion(ByVal field As String, ByVal minMax As Integer, Optional ByVal weight As Single = 0)
        Dim row = form.dtConfigParams.NewRow()
        row("naudoti") = True
        ' "field" stores the index from dtFields, not the name; (0) throws when no listed field
        ' has that name.
        row("field") = form.dtFields.Select("name = '" & field & "'")(0)("index")
        row("minMax") = minMax
        form.dtConfigParams.Rows.Add(row)
        row("weight") = weight
    End Sub

    Private Function Column(ByVal name As String, ByVal index As Integer) As Double?()
        ' The index counts name as 0 because Save writes no OBJECTID, so 3 is saw and 4 is topsis;
        ' an empty cell gives Nothing, which marks a row that got no score.
        Return File.ReadAllLines(Path.Combine(folder, name)).Skip(1).Select(Function(l) l.Split(","c)(index)) _
            .Select(Function(v) If(v = "", CType(Nothing, Double?), Double.Parse(v, Globalization.CultureInfo.InvariantCulture))).ToArray()
    End Function

    Private Sub ChooseResultFields()
        form.cboSawField.Text = "saw"
        form.cboTopField.Text = "topsis"
    End Sub

    <Fact>
    Public Sub Lists_layers_and_tables_and_a_chosen_one_fills_the_field_lists_and_counts()
        ' The suffix "#1,3" selects OIDs 1 and 3, hence the selection count of 2. Only Double
        ' fields are listed: name is text, while saw and topsis hold only empty cells and so are
        ' read as numeric.
        Open("homes.csv#1,3", "--table", "schools.csv")
        Assert.Equal({"homes", "schools"}, form.cboLayers.Items.Cast(Of cboItem)().Select(Function(i) i.name))
        Assert.Equal({"price", "area", "saw", "topsis"}, form.cboSawField.Items.Cast(Of cboItem)().Select(Function(i) i.name))
        Assert.Equal({"price", "area", "saw", "topsis"}, form.cboTopField.Items.Cast(Of cboItem)().Select(Function(i) i.name))
        Assert.Equal({"price", "area", "saw", "topsis"}, form.dtFields.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("name"))))
        Assert.Equal("3", form.txtRowCount.Text)
        Assert.Equal("2", form.txtSelectionCount.Text)

        form.cboLayers.SelectedIndex = 1
        Assert.Equal({"pupils"}, form.cboSawField.Items.Cast(Of cboItem)().Select(Function(i) i.name))
        Assert.Equal("2", form.txtRowCount.Text)
        ' The schools table has no selection, so the count is empty.
        Assert.Equal("", form.txtSelectionCount.Text)

        form.cmdClose.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    ''' <summary>Clicks a cell of the criteria grid's new row, as the mouse does.</summary>
    Private Sub ClickNewRow(ByVal column As Integer)
        ' OnMouseDown is protected, so it is called by reflection, at a point 5 pixels inside the
        ' cell so the click falls within it.
        Dim cell = form.dgvParams.GetCellDisplayRectangle(column, form.dgvParams.NewRowIndex, False)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(form.dgvParams, {New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0)})
    End Sub

    ''' <summary>Opens the combo box of a cell of the last criteria row and picks the item that shows text, as a click in its list does.</summary>
    Private Sub Choose(ByVal column As Integer, ByVal text As String)
        ' NewRowIndex - 1 is the last criteria row, just above the grid's new row.
        form.dgvParams.CurrentCell = form.dgvParams.Rows(form.dgvParams.NewRowIndex - 1).Cells(column)
        form.dgvParams.BeginEdit(True)
        Dim combo = CType(form.dgvParams.EditingControl, ComboBox)
        ' FindStringExact gives -1 when no item shows text, which leaves nothing picked.
        combo.SelectedIndex = combo.FindStringExact(text)
        ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, which only a
        ' user's pick raises, so the event is raised by reflection.
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Each_click_in_the_new_row_adds_one_used_criteria_row()
        Open("homes.csv")
        ChooseResultFields()
        For Each count In {1, 2}
            ClickNewRow(1)
            ' Lets messages queued by the click be handled before the counts are read.
            Application.DoEvents()
            Assert.Equal(count, form.dtConfigParams.Rows.Count)
            ' The grid shows one more row than the table: its new row.
            Assert.Equal(count + 1, form.dgvParams.Rows.Count)
            Assert.True(CBool(form.dtConfigParams.Rows(count - 1)("naudoti")))
        Next
        ' So does moving into the new row from the last criteria row, as Enter or Tab does.
        form.dgvParams.CurrentCell = form.dgvParams.Rows(form.dgvParams.NewRowIndex).Cells(3)
        Assert.Equal(3, form.dtConfigParams.Rows.Count)
        ' The current cell stays on the third criteria row, index 2, and the new row moves down to
        ' index 3.
        Assert.Equal({2, 3}, {form.dgvParams.CurrentCellAddress.Y, form.dgvParams.NewRowIndex})
    End Sub

    <Fact>
    Public Sub A_field_and_min_or_max_chosen_by_name_and_label_are_stored_as_index_and_value()
        Open("homes.csv")
        ChooseResultFields()
        ClickNewRow(1)
        Choose(1, "area")
        Choose(2, "max")
        Dim row = form.dtConfigParams.Rows(0)
        Assert.Equal(form.dtFields.Select("name = 'area'")(0)("index"), row("field"))
        ' The label "max" is stored as 1, matching AddCriterion's convention.
        Assert.Equal(1, row("minMax"))
        Assert.Equal({"area", "max"}, {form.dgvParams.Rows(0).Cells(1).FormattedValue, form.dgvParams.Rows(0).Cells(2).FormattedValue})

        ' A combo box left with no item picked leaves the edit, and the cell keeps its value.
        form.dgvParams.CurrentCell = form.dgvParams.Rows(0).Cells(1)
        form.dgvParams.BeginEdit(True)
        form.dgvParams.EndEdit()
        Assert.False(form.dgvParams.IsCurrentCellInEditMode)
        Assert.Equal(form.dtFields.Select("name = 'area'")(0)("index"), row("field"))
    End Sub

    <Fact>
    Public Sub The_weight_sum_follows_each_change_and_each_deleted_row()
        Open("homes.csv")
        AddCriterion("price", 0, 0.25)
        AddCriterion("area", 1, 0.5)
        ' The precision of 5 places absorbs Single rounding, since 0.3 has no exact Single value;
        ' 0.25 + 0.5 = 0.75.
        Assert.Equal(0.75, CDbl(form.txtWeigthSum.Text), 5)
        form.dtConfigParams.Rows(0)("weight") = 0.3
        ' 0.3 + 0.5 = 0.8.
        Assert.Equal(0.8, CDbl(form.txtWeigthSum.Text), 5)
        form.dtConfigParams.Rows(0).Delete()
        ' Deleting the row removes its 0.3, leaving 0.5.
        Assert.Equal(0.5, CDbl(form.txtWeigthSum.Text), 5)
    End Sub

    <Fact>
    Public Sub AutoQ_writes_the_weights_of_the_used_criteria_into_the_grid()
        File.WriteAllLines(Path.Combine(folder, "flats.csv"), {"name,price,area,saw,topsis", "A,80,50,,", "B,,100,,", "C,160,25,,"})
        Open("homes.csv", "flats.csv")
        ' With no criteria rows, AutoQ only reports that parameters are required.
        Assert.Equal({labels.sMsgParametersRequired}, Answering(Sub() form.cmdAutoQ.PerformClick()))
        AddCriterion("price", 0)
        AddCriterion("area", 1)
        Dim messages = Answering(Sub() form.cmdAutoQ.PerformClick())

        ' Cells over the best (price 80, lower is better; area 100), rounded to 3 places, give the
        ' averages; each weight is 1 - its share of their total, over the sum of those.
        Dim avg = {Math.Round((80D / 80 + 80D / 100 + 80D / 160) / 3, 3), Math.Round((50D / 100 + 100D / 100 + 25D / 100) / 3, 3)}
        Dim share = avg.Select(Function(a) Math.Round(a / avg.Sum(), 3)).ToArray()
        ' Traced: avg is {0.767, 0.583}, which sums to 1.35, giving shares 0.568 and 0.432; 1 - g
        ' gives 0.432 and 0.568, whose sum is 1, so q is {0.432, 0.568}.
        Dim q = share.Select(Function(g) CSng(Math.Round((1 - g) / share.Sum(Function(x) 1 - x), 3)))
        Assert.Equal(q, form.dtConfigParams.Rows.Cast(Of DataRow)().Select(Function(r) CSng(r("weight"))))
        ' The pattern is checked only up to its first "{" placeholder.
        Assert.StartsWith(labels.sAutoQConcordationPatern.Split("{"c)(0), Assert.Single(messages))

        ' An empty cell stops AutoQ before any weight is written.
        form.cboLayers.SelectedIndex = 1
        ' Only these two rows are checked afterwards, so the test expects the layer change to have
        ' cleared the earlier criteria.
        AddCriterion("price", 0)
        AddCriterion("area", 1)
        Assert.Equal({labels.sMsgInvalidCellValueFound}, Answering(Sub() form.cmdAutoQ.PerformClick()))
        ' The weights stay at AddCriterion's default of 0.
        Assert.Equal({0.0F, 0.0F}, form.dtConfigParams.Rows.Cast(Of DataRow)().Select(Function(r) CSng(r("weight"))))
    End Sub

    <Fact>
    Public Sub Calculate_writes_SAW_and_TOPSIS_scores_into_every_row_or_only_the_selected_ones()
        Open("homes.csv#1,3", "flats.csv")
        ' flats, with no selection, is scored first, then homes, where only OIDs 1 and 3 are
        ' selected.
        For Each layer In {1, 0}
            form.cboLayers.SelectedIndex = layer
            ChooseResultFields()
            AddCriterion("price", 0, 0.4)
            AddCriterion("area", 1, 0.6)
            Assert.Equal({labels.sMsgSuccess}, Answering(Sub() form.cmdCalculate.PerformClick()))
        Next

        ' SAW: the weighted sum of cell / best (best / cell where lower is better).
        Dim flatsSaw = {0.4 * 80 / 80 + 0.6 * 50 / 100, 0.4 * 80 / 100 + 0.6 * 100 / 100, 0.4 * 80 / 160 + 0.6 * 25 / 100}
        ' Traced: A = 0.4 + 0.3 = 0.7, B = 0.32 + 0.6 = 0.92, C = 0.2 + 0.15 = 0.35.
        Assert.Equal(flatsSaw, Column("flats.csv", 3).Select(Function(v) v.Value), New Comparer())
        Assert.Equal(Topsis({({80.0, 100, 160}), ({50.0, 100, 25})}, {0.4, 0.6}, {True, False}), Column("flats.csv", 4).Select(Function(v) v.Value), New Comparer())

        Dim homesSaw = Column("homes.csv", 3)
        ' The best values come from the selected rows only, so area's best is 50, not 100; A
        ' scores 0.4 + 0.6 = 1.0 and C scores 0.2 + 0.3 = 0.5.
        Assert.Equal({0.4 * 80 / 80 + 0.6 * 50 / 50, 0.4 * 80 / 160 + 0.6 * 25 / 50}, {homesSaw(0).Value, homesSaw(2).Value}, New Comparer())
        ' Row B is unselected, so its saw cell stays empty.
        Assert.Null(homesSaw(1))
        Dim homesTopsis = Column("homes.csv", 4)
        Assert.Equal(Topsis({({80.0, 160}), ({50.0, 25})}, {0.4, 0.6}, {True, False}), {homesTopsis(0).Value, homesTopsis(2).Value}, New Comparer())
        Assert.Null(homesTopsis(1))
    End Sub

    <Fact>
    Public Sub Calculate_stops_at_an_empty_cell_and_reports_a_failed_TOPSIS()
        Dim lines = {"name,price,area,saw,topsis", "A,80,50,,", "B,,100,,", "C,160,25,,"}
        File.WriteAllLines(Path.Combine(folder, "homes.csv"), lines)
        File.WriteAllLines(Path.Combine(folder, "flats.csv"), {"name,price,area,saw,topsis", "A,80,50,,", "B,80,50,,"})
        Open("homes.csv", "flats.csv")
        For Each layer In {0, 1}
            form.cboLayers.SelectedIndex = layer
            ChooseResultFields()
            AddCriterion("price", 0, 0.4)
            AddCriterion("area", 1, 0.6)
            ' On homes, the empty price of B stops the run; on flats, the two identical rows make
            ' TOPSIS fail.
            Assert.Equal({If(layer = 0, labels.sMsgInvalidCellValueFound, labels.sMsgTopsisFail)}, Answering(Sub() form.cmdCalculate.PerformClick()))
        Next
        ' The empty cell stops Calculate before anything is written, SAW included.
        Assert.Equal(lines, File.ReadAllLines(Path.Combine(folder, "homes.csv")))
        ' Every row the same: no row is closer to the ideal, so only SAW is written.
        Assert.Equal({1.0, 1.0}, Column("flats.csv", 3).Select(Function(v) v.Value), New Comparer())
        Assert.Equal({Nothing, Nothing}, Column("flats.csv", 4))
    End Sub

    <Fact>
    Public Sub Save_then_Load_on_a_fresh_form_restores_the_layer_the_result_fields_and_the_grid()
        Open("homes.csv", "--table", "schools.csv")
        ChooseResultFields()
        AddCriterion("price", 0, 0.4)
        AddCriterion("area", 1, 0.6)
        ' Each criteria row is flattened into one string so it can be compared after Load.
        Dim saved = form.dtConfigParams.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray)).ToArray()
        Assert.Empty(Answering(Sub() form.cmdSave.PerformClick(), Sub(dialog) Type(dialog, Path.Combine(folder, "config"))))
        ' The name was typed without an extension; the test expects Save to add ".sortviz".
        Assert.True(File.Exists(Path.Combine(folder, "config.sortviz")))

        OpenForm()
        ' Choosing the other layer lets the test show that Load switches back to homes.
        form.cboLayers.SelectedIndex = 1
        Dim listed As String() = Nothing
        ' The handler runs more than once: while Tag is empty it types the folder path and marks
        ' Tag; on the next call it records the listed file names; once they are recorded it types
        ' the file name.
        Assert.Empty(Answering(Sub() form.cmdLoad.PerformClick(),
                               Sub(dialog)
                                   If listed IsNot Nothing Then
                                       Type(dialog, "config.sortviz")
                                   ElseIf dialog.Tag Is Nothing Then
                                       Type(dialog, folder)
                                       dialog.Tag = folder
                                   Else
                                       listed = dialog.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                                   End If
                               End Sub))
        Assert.Contains("config.sortviz", listed)
        Assert.Equal("homes", form.cboLayers.Text)
        Assert.Equal("saw", form.cboSawField.Text)
        Assert.Equal("topsis", form.cboTopField.Text)
        Assert.Equal(saved, form.dtConfigParams.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray)))
        ' 0.4 + 0.6 = 1.0.
        Assert.Equal(1.0, CDbl(form.txtWeigthSum.Text), 5)
    End Sub

    <Fact>
    Public Sub Save_without_a_layer_and_Load_of_a_file_that_holds_something_else_only_say_so()
        Open()
        ' With no files opened there is no layer, so Save only reports that.
        Assert.Equal({labels.sMsgNoLayerSelected}, Answering(Sub() form.cmdSave.PerformClick()))

        Using stream = File.Create(Path.Combine(folder, "other.sortviz"))
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(stream, New Marker())
        End Using
        Dim messages = Answering(Sub() form.cmdLoad.PerformClick(), Sub(dialog) Type(dialog, Path.Combine(folder, "other.sortviz")))
        Assert.StartsWith(labels.sMsgReadError, Assert.Single(messages))
        ' Made is set only by Marker's OnDeserialized callback, so it stays False when Load never
        ' rebuilds the object from the file.
        Assert.False(Marker.Made)
    End Sub

    ''' <summary>An object of a type that no configuration holds; it notes being made from a file.</summary>
    <Serializable>
    Private Class Marker
        Friend Shared Made As Boolean
        <Runtime.Serialization.OnDeserialized>
        Private Sub Deserialized(ByVal context As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    Private Class Comparer
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(ByVal x As Double, ByVal y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            ' Values within 1e-6 of each other count as equal.
            Return Math.Abs(x - y) < 0.000001
        End Function
        Public Overloads Function GetHashCode(ByVal obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            ' A constant hash sends every pair to Equals, since values within the tolerance could
            ' not otherwise be given matching hashes.
            Return 0
        End Function
    End Class

End Class
