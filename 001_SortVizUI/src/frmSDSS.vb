Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.Serialization.Formatters.Binary

Public Class frmSDSS

    Friend Shared Licensed As Boolean = False
    Private SawFieldIdx As Integer
    Private TopFieldIdx As Integer

    Private dicWeightsi As Dictionary(Of Integer, Single)
    Private dicMaxMini As Dictionary(Of Integer, Single)
    Private WithEvents cboEditing As ComboBox

    Public mMap As IMap

    ''' <summary>
    ''' Closing the form drops any unsaved configuration; nothing here writes it out first.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads a configuration saved by cmdSave_Click. The stored layer is reselected, which refills
    ''' the field lists. The two result fields are then restored and the criteria rows imported. Any
    ''' failure while reading is reported instead of thrown.
    ''' </summary>
    Private Sub cmdLoad_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles cmdLoad.Click

        OpenFileDialog1.Filter = My.Resources.labels.sOpenFileDialogFilter

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso _
           OpenFileDialog1.FileName.Length > 0 Then

            ' With nothing selected beforehand, a stored layer that matches no list item leaves
            ' SelectedItem as Nothing, which the check below reports as a missing layer.
            cboLayers.SelectedIndex = -1

            Dim fs As IO.Stream
            fs = OpenFileDialog1.OpenFile()

            If Not fs Is Nothing Then
                Dim formatter As Runtime.Serialization.IFormatter _
                    = New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                formatter.Binder = New DataSetBinder
                Try
                    ' Empties the field lists, the data set and the totals before anything is
                    ' read, so a failed read leaves an empty form rather than a mix of old and new
                    ' values.
                    ClearForm()
                    Dim dsloaded As DataSet = DirectCast(formatter.Deserialize(fs), DataSet)

                    Dim dtrdr As DataTableReader = dsloaded.CreateDataReader()
                    Dim ds As New DataSet
                    ds.BeginInit()
                    ' Load maps the reader's tables to these names by position, so a saved file
                    ' must hold its tables in this order: criteria rows, system pairs, fields.
                    ds.Load(dtrdr, LoadOption.OverwriteChanges, "dtConfigParams", "systemParams", "fields")
                    ds.EndInit()
                    Dim dtsys = ds.Tables("systemParams")

                    Dim selectedLayer As New cboItem
                    ' Each system value is found by its key in the name column; the keys are the
                    ' four that cmdSave_Click writes.
                    selectedLayer.name = CType(dtsys.Select( _
                                                    String.Format("{0}='{1}'", colNameDtSystem.ColumnName, "cboLayersName"))(0)(colValueDtSystem.ColumnName), String)

                    selectedLayer.itemType = CType(dtsys.Select( _
                                                    String.Format("{0}='{1}'", colNameDtSystem.ColumnName, "cboLayersType"))(0)(colValueDtSystem.ColumnName), Int32)

                    ' Selecting the layer raises cboLayers_SelectedIndexChanged, which clears the
                    ' form again and refills the result-field lists and dtFields. The result
                    ' fields and the criteria rows can only be restored after this step.
                    cboLayers.SelectedItem = selectedLayer

                    If cboLayers.SelectedItem Is Nothing Then
                        common.MsgErr(String.Format(My.Resources.labels.sMsgLayerMissing, selectedLayer.name))
                    Else
                        cboSawField.Text = CType(dtsys.Select( _
                                            String.Format("{0}='{1}'", colNameDtSystem.ColumnName, "cboSAW"))(0)(colValueDtSystem.ColumnName), String)

                        cboTopField.Text = CType(dtsys.Select( _
                                            String.Format("{0}='{1}'", colNameDtSystem.ColumnName, "cboTOP"))(0)(colValueDtSystem.ColumnName), String)


                        ' Rows are imported one by one into the grid's own table, so the grid's
                        ' binding stays in place.
                        Dim dtParams = ds.Tables("dtConfigParams")
                        For Each dr As DataRow In dtParams.Rows
                            dtConfigParams.ImportRow(dr)
                        Next
                        ' Recomputes the weight total shown in txtWeigthSum for the imported rows,
                        ' since importing does not pass through the grid's edit events.
                        ComputeWeight()
                    End If
                Catch ex As Exception
                    common.MsgErr(My.Resources.labels.sMsgReadError + vbNewLine + ex.ToString)
                End Try

                fs.Close()
            End If

        End If

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles cmdSave.Click

        ' save setting to file
        Dim selectedLayer = CType(cboLayers.SelectedItem, cboItem)
        ' Saving needs a layer, because its name and type are the keys cmdLoad_Click uses to find
        ' it again.
        If selectedLayer Is Nothing Then
            common.MsgErr(My.Resources.labels.sMsgNoLayerSelected)
            Exit Sub
        End If

        ' The system table is rebuilt from scratch as four name/value rows. The keys here must
        ' match the ones cmdLoad_Click selects.
        dtSystem.Clear()

        Dim dr As DataRow
        dr = dtSystem.NewRow()
        dr.Item(colNameDtSystem) = "cboLayersName"
        dr.Item(colValueDtSystem) = selectedLayer.name
        dtSystem.Rows.Add(dr)

        dr = dtSystem.NewRow()
        dr.Item(colNameDtSystem) = "cboLayersType"
        dr.Item(colValueDtSystem) = selectedLayer.itemType
        dtSystem.Rows.Add(dr)

        dr = dtSystem.NewRow()
        dr.Item(colNameDtSystem) = "cboSAW"
        dr.Item(colValueDtSystem) = cboSawField.Text
        dtSystem.Rows.Add(dr)

        dr = dtSystem.NewRow()
        dr.Item(colNameDtSystem) = "cboTOP"
        dr.Item(colValueDtSystem) = cboTopField.Text
        dtSystem.Rows.Add(dr)

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso _
           SaveFileDialog1.FileName.Length > 0 Then

            Dim fs As IO.Stream = SaveFileDialog1.OpenFile()

            If Not fs Is Nothing Then
                Dim formatter As Runtime.Serialization.IFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                ' The whole DataSet2 is written, not only dtSystem, so the criteria rows in the
                ' grid are saved together with these pairs.
                formatter.Serialize(fs, Me.DataSet2)
                fs.Close()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Sets up the min/max choices and fills the layer list with the map's layers and standalone
    ''' tables. Selecting the first entry then fills the field lists. mMap must be assigned before
    ''' the form loads.
    ''' </summary>
    Private Sub frmSDSS_Load(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) Handles Me.Load

        Dim dr As DataRow
        ' In these rows 0 is labelled min and 1 is labelled max; the calculation treats a
        ' criterion whose min/max value is 0 as one to minimise.
        dr = dtMinMax.NewRow()
        dr("label") = "min"
        dr("value") = 0
        dtMinMax.Rows.Add(dr)

        dr = dtMinMax.NewRow()
        dr("label") = "max"
        dr("value") = 1
        dtMinMax.Rows.Add(dr)
        ' Accepting the changes marks the two rows as unchanged, as if they had been loaded from a
        ' file.
        dtMinMax.AcceptChanges()

        Try

            ' Map layers get item type 1 and standalone tables get type 2. GetCurrentTable
            ' branches on exactly these two values.
            Dim layerNames() As String = HelperFunctions.GetLayersNames(mMap)

            For Each layer As String In layerNames
                Dim newcbIt As New cboItem
                newcbIt.name = layer
                newcbIt.itemType = 1
                cboLayers.Items.Add(newcbIt)
            Next
            Dim tables As IStandaloneTableCollection = CType(mMap, IStandaloneTableCollection)
            Dim table As IStandaloneTable
            For i As Integer = 0 To tables.StandaloneTableCount - 1
                table = tables.StandaloneTable(i)
                Dim newcbIt As New cboItem
                newcbIt.name = table.Name
                newcbIt.itemType = 2
                cboLayers.Items.Add(newcbIt)
            Next

            ' Setting the index raises cboLayers_SelectedIndexChanged for the first entry; an
            ' empty map leaves every list empty.
            If cboLayers.Items.Count > 0 Then
                cboLayers.SelectedIndex = 0
            End If

            ' The grid is bound last, after the field list for its combo column has been filled.
            dgvParams.DataSource = dtConfigParams
        Catch ex As Exception
            common.MsgErr(My.Resources.labels.sMsgException & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gives back the data behind the selected layer or table through one of the two ByRef
    ''' arguments. If rows are selected, only pSelectionSetFinal is set; otherwise only pTableFinal
    ''' is set. Callers fall back to the selection's Target when the table comes back Nothing. With
    ''' useJoinedFields the display table, including joined fields, is used; otherwise the layer's
    ''' own feature class or table is used.
    ''' </summary>
    Private Sub GetCurrentTable(ByVal useJoinedFields As Boolean, _
                                ByRef pTableFinal As ITable, ByRef pSelectionSetFinal As SelectionSet)

        Dim selectedItem = CType(cboLayers.SelectedItem, cboItem)
        Select Case selectedItem.itemType
            Case 1
                Dim gLayer As ILayer = HelperFunctions.FindLayerByName(selectedItem.name, mMap)
                Dim fSelection As IFeatureSelection = Nothing
                Dim selSet As ISelectionSet = Nothing
                Dim pTable As ITable = Nothing

                ' The display selection set and display table include any joined fields; the
                ' feature selection and feature class do not.
                If useJoinedFields Then
                    Dim pDTable As IDisplayTable = CType(gLayer, IDisplayTable)
                    selSet = pDTable.DisplaySelectionSet
                    pTable = pDTable.DisplayTable
                Else
                    fSelection = CType(gLayer, IFeatureSelection)
                    selSet = fSelection.SelectionSet
                    Dim layerFC As IFeatureLayer = CType(gLayer, IFeatureLayer)
                    pTable = CType(layerFC.FeatureClass, ITable)
                End If

                ' A selection with no rows counts as no selection, so the whole table is used.
                If selSet.Count > 0 Then
                    pSelectionSetFinal = CType(selSet, SelectionSet)
                Else
                    pTableFinal = pTable
                End If

            Case 2
                Dim table As IStandaloneTable = HelperFunctions.FindTable(selectedItem.name, mMap)
                Dim pTable As ITable = Nothing
                Dim selSet As ISelectionSet = Nothing

                If useJoinedFields Then
                    Dim pDTable As IDisplayTable = CType(table, IDisplayTable)
                    selSet = pDTable.DisplaySelectionSet
                    pTable = pDTable.DisplayTable

                    ' If a table window is open for this table, its selection and table replace
                    ' the display ones.
                    Dim pTWin As ITableWindow = New TableWindow
                    pTWin = pTWin.FindViaTable(CType(table, ITable), True)
                    If Not pTWin Is Nothing Then
                        selSet = pTWin.SelectionSet
                        pTable = pTWin.Table
                    End If
                Else
                    Dim tSelection As ITableSelection = CType(table, ITableSelection)
                    selSet = tSelection.SelectionSet
                    pTable = table.Table
                End If

                If selSet.Count > 0 Then
                    pSelectionSetFinal = CType(selSet, SelectionSet)
                Else
                    pTableFinal = pTable
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Collects the field values of the used criteria rows and checks that the set is complete. The
    ''' result is Nothing after a message if no layer is chosen, no criterion qualifies, or
    ''' txtWeigthSum is above 2. With ignoreWeight false, a row also needs a weight above 0.
    ''' </summary>
    Private Function TryToGetSelectedFieldNames(ByVal ignoreWeight As Boolean) As ArrayList

        If cboLayers.SelectedIndex < 0 Then
            common.MsgErr(My.Resources.labels.sMsgNoLayerSelected)
            Return Nothing
        End If

        Dim selectedFieldNames = New ArrayList
        ' Counts the rows whose use flag is set, to compare with the rows that actually qualify.
        Dim totalEnabledFields = CType(dtConfigParams.Compute( _
                                            String.Format("Count({0})", colUseParameter.ColumnName), _
                                            String.Format("{0}=1", colUseParameter.ColumnName)), Integer)

        For Each dr As DataRow In dtConfigParams.Rows
            If CType(dr.Item(colUseParameter), Boolean) AndAlso _
               Not IsDBNull(dr.Item(colFieldName)) AndAlso _
               Not IsDBNull(dr.Item(colMinMax)) Then

                ' For example, with three rows in use where one has weight 0, only two qualify
                ' when weights count. Since 2 is less than 3, the call is refused below.
                Dim enabledField = If(ignoreWeight, True, _
                                      If(Not IsDBNull(dr.Item(colWeight)) AndAlso _
                                         dr.Item(colWeight) > 0, True, False))
                If enabledField Then
                    selectedFieldNames.Add(dr.Item(colFieldName))
                End If
            End If
        Next

        ' Fewer qualifying rows than rows in use means a used row lacks a field, a min/max choice
        ' or, when weights count, a positive weight.
        If selectedFieldNames.Count < 1 OrElse selectedFieldNames.Count < totalEnabledFields OrElse _
           CType(txtWeigthSum.Text, Double) > 2 Then
            common.MsgInfo(My.Resources.labels.sMsgParametersRequired)
            Return Nothing
        Else
            Return selectedFieldNames
        End If

    End Function

    ''' <summary>
    ''' Runs the weighted ranking on the selected layer. The selected rows are read into a
    ''' DataTable, and SAW and/or TOPSIS scores are computed depending on which result fields are
    ''' chosen. The scores are then written back into those fields inside an edit session.
    ''' </summary>
    Private Sub cmdCalculate_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) Handles cmdCalculate.Click

        Dim selectedFieldNames = Me.TryToGetSelectedFieldNames(False)
        If selectedFieldNames Is Nothing Then Exit Sub

        ' Both dictionaries are rebuilt on every run and keyed by the DataTable's criteria column
        ' index.
        dicWeightsi = New Dictionary(Of Integer, Single)
        dicMaxMini = New Dictionary(Of Integer, Single)

        Dim arcsdb As SdeDb = Nothing

        Dim pTable As ITable = Nothing
        Dim rowsInfoTable As ITable = Nothing
        Try
            Dim pSelectionSet As SelectionSet = Nothing
            Dim pSelectionSet2 As SelectionSet = Nothing

            ' Two views of the same layer are taken. pTable, without joins, is the one written to.
            ' rowsInfoTable, with joins, supplies the values and the result field indexes.
            GetCurrentTable(False, pTable, pSelectionSet)
            GetCurrentTable(True, rowsInfoTable, pSelectionSet2)

            If pTable Is Nothing Then pTable = CType(pSelectionSet, ISelectionSet).Target
            If rowsInfoTable Is Nothing Then rowsInfoTable = CType(pSelectionSet2, ISelectionSet).Target

            ' FindField gives -1 for a name that is not in the table, for example when no result
            ' field is chosen.
            SawFieldIdx = rowsInfoTable.FindField(cboSawField.Text)
            TopFieldIdx = rowsInfoTable.FindField(cboTopField.Text)

            ' Results are written back row by row through the object ID, so a table without one
            ' cannot be processed.
            If Not rowsInfoTable.HasOID Then
                common.MsgErr(My.Resources.labels.sMsgOID_required)
                Exit Sub
            End If
            ' The OID field index is appended after the criteria fields, so the object ID ends up
            ' in the last column of the DataTable.
            selectedFieldNames.Add(rowsInfoTable.FindField(rowsInfoTable.OIDFieldName))

            Dim dt As DataTable = HelperFunctions.CreateTableByIndex(rowsInfoTable.Fields, selectedFieldNames)

            If dt Is Nothing Then
                common.MsgErr(My.Resources.labels.sMsgCheckFields)
                Exit Sub
            End If

            ' A result above -1 is a position that FillDataTable reports as invalid, and nothing
            ' is computed.
            Dim offset = HelperFunctions.FillDataTable(dt, rowsInfoTable, pSelectionSet2)

            If offset > -1 Then
                common.MsgErr(String.Format(My.Resources.labels.sMsgInvalidCellValueFound, offset))
                Exit Sub
            End If

            Dim statC = New StatisticalCalculations.Calculator

            ' The last column holds the object ID, so the criteria span columns 0 to Count-2. With
            ' two criteria, dt has three columns, lastDataColumnIndex is 1 and the OID sits in
            ' column 2.
            Dim lastDataColumnIndex = dt.Columns.Count - 2

            For jk As Integer = 0 To lastDataColumnIndex
                ' Each DataTable column is traced back to its grid row: dtFields finds the field
                ' by column name, and its DataColumn2 value is matched against the grid's field
                ' column. Ranks are added in column order, so rank i describes column i.
                Dim tableColumn = dt.Columns(jk)

                'In memory row which is used for saving field configuration
                Dim iRow As DataRow = dtFields.Select(String.Format("name = '{0}'", tableColumn.ColumnName))(0)
                'Current row from grid
                iRow = dtConfigParams.Select("field = " & iRow(DataColumn2))(0)

                dicWeightsi.Add(jk, CType(iRow.Item(colWeight), Single))
                dicMaxMini.Add(jk, CType(iRow.Item(colMinMax), Single))

                Dim autoqr = New StatisticalCalculations.AutoQRankData
                autoqr.q = CType(iRow.Item(colWeight), Decimal)
                ' A min/max value of 0 marks a criterion to minimise.
                autoqr.isMin = iRow.Item(colMinMax) = 0
                statC.Ranks.Add(autoqr)

            Next
            Dim dtCopy As DataTable

            ' The score is computed on a copy, so the calculator can overwrite the criteria
            ' values. Only the score column is then copied back into dt, matched on the object ID.
            If SawFieldIdx > 0 Then
                dt.Columns.Add("_saw_", GetType(Single))
                dtCopy = dt.Copy
                statC.saw(dtCopy, lastDataColumnIndex)
                HelperFunctions.UpdateTableField(dtCopy, dt, rowsInfoTable.OIDFieldName, "_saw_", "_saw_")
            End If

            Dim errMessage As String = String.Empty

            If TopFieldIdx > 0 Then
                dt.Columns.Add("_top_", GetType(Single))
                ' This copy is taken after _saw_ exists, but lastDataColumnIndex still limits
                ' TOPSIS to the criteria columns.
                dtCopy = dt.Copy

                ' When TOPSIS reports failure its score is not copied back, but any SAW score is
                ' still written, and the message is shown after the save.
                Dim bRez = statC.topsis(dtCopy, lastDataColumnIndex)
                If bRez Then
                    HelperFunctions.UpdateTableField(dtCopy, dt, rowsInfoTable.OIDFieldName, "_top_", "_top_")
                Else
                    errMessage = My.Resources.labels.sMsgTopsisFail
                End If
            End If

            ' All rows are written in one edit session that is saved only after every row is
            ' stored. Any exception aborts the edit operation in the Catch block.
            arcsdb = New SdeDb(pTable)
            arcsdb.StartEditing()
            Call CopyDataToTable(pTable, dt, lastDataColumnIndex + 1)
            arcsdb.StopEditing(True)

            If String.IsNullOrEmpty(errMessage) Then
                common.MsgInfo(My.Resources.labels.sMsgSuccess)
            Else
                common.MsgErr(errMessage)
            End If

        Catch ex As Exception
            If Not arcsdb Is Nothing Then
                arcsdb.AbortEditOperation()
            End If
            common.MsgErr(My.Resources.labels.sMsgException & ex.ToString)
        Finally
            ' The COM tables are released here whether the run succeeded, stopped early or failed.
            If Not pTable Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(pTable) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(pTable)
            End If
            If Not rowsInfoTable Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(rowsInfoTable) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(rowsInfoTable)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Writes the _saw_ and _top_ values of each DataTable row into the table row whose object ID
    ''' is in column oidFieldIndex. A result field is skipped when its index is -1. It expects an
    ''' edit session to be open already.
    ''' </summary>
    Public Function CopyDataToTable(ByRef pTable As ITable, ByVal dt As DataTable, ByVal oidFieldIndex As Integer) As Boolean

        For Each row As DataRow In dt.Rows
            ' GetRow raises an error for an object ID that no longer exists, which ends the whole
            ' run in cmdCalculate_Click's Catch block.
            Dim tableRow As IRow = pTable.GetRow(CType(row(oidFieldIndex), Integer))

            If SawFieldIdx > -1 Then tableRow.Value(SawFieldIdx) = row.Item("_saw_")
            If TopFieldIdx > -1 Then tableRow.Value(TopFieldIdx) = row.Item("_top_")
            ' Each row is stored and its COM reference released before the next one, so only one
            ' row object is held at a time.
            tableRow.Store()
            If System.Runtime.InteropServices.Marshal.IsComObject(tableRow) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(tableRow)
        Next
    End Function

    ''' <summary>
    ''' Resets everything that depends on the chosen layer. The layer list, dtMinMax and txtRowCount
    ''' are kept.
    ''' </summary>
    Private Sub ClearForm()
        cboSawField.Items.Clear()
        cboTopField.Items.Clear()
        DataSet2.Clear()
        txtWeigthSum.Text = ""
        txtSelectionCount.Text = ""
    End Sub

    ''' <summary>
    ''' Refills the result-field lists and the criteria field list from the fields of the chosen
    ''' layer or table, joins included. It also shows the row count and the count of selected rows.
    ''' </summary>
    Private Sub cboLayers_SelectedIndexChanged(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) Handles cboLayers.SelectedIndexChanged
        ' Index -1 is reached when cmdLoad_Click clears the selection, and there is nothing to
        ' list then.
        If cboLayers.SelectedIndex < 0 Then Exit Sub

        Call ClearForm()

        Try

            Dim pSelectionSet As SelectionSet = Nothing
            Dim pTable As ITable = Nothing
            GetCurrentTable(True, pTable, pSelectionSet)

            Dim pFields As IFields
            If pTable Is Nothing Then
                pTable = CType(pSelectionSet, ISelectionSet).Target
                pFields = pTable.Fields
            Else
                pFields = pTable.Fields
            End If

            If Not pFields Is Nothing Then

                Dim al As New ArrayList
                Dim alFields As New ArrayList

                ' for buch options we have to check that we have some numeric fields inside selected layer
                ' option we have to write number fields

                Dim bStartWith As Boolean
                ' Joined tables qualify each field with its table name and a dot.
                Dim lyerNamePrefix = cboLayers.Text & "."

                ' If the first field has no prefix, the fields are taken as unqualified and every
                ' editable field may hold a result. Otherwise only fields of this layer may, so
                ' joined fields are never written to. For example, with layer parcels,
                ' parcels.AREA qualifies but other.X does not.
                bStartWith = Not pFields.Field(0).Name.StartsWith(lyerNamePrefix)

                Dim fieldCount As Integer = pFields.FieldCount
                For i As Integer = 0 To fieldCount - 1

                    Dim fld As IField = pFields.Field(i)
                    ' Any numeric field can be a criterion, but only editable Single or Double
                    ' fields can hold a score.
                    If fld.Type = esriFieldType.esriFieldTypeSingle OrElse _
                       fld.Type = esriFieldType.esriFieldTypeDouble OrElse _
                       fld.Type = esriFieldType.esriFieldTypeInteger OrElse _
                       fld.Type = esriFieldType.esriFieldTypeSmallInteger Then
                        Dim cbItem As New cboItem
                        cbItem.name = fld.Name
                        ' itemType holds the field's position in the table, not a layer/table kind
                        ' as in cboLayers.
                        cbItem.itemType = i
                        alFields.Add(cbItem)

                        If fld.Editable AndAlso _
                          (fld.Type = esriFieldType.esriFieldTypeSingle OrElse _
                           fld.Type = esriFieldType.esriFieldTypeDouble) AndAlso _
                          (bStartWith OrElse cbItem.name.StartsWith(lyerNamePrefix)) Then
                            al.Add(cbItem)
                        End If
                    End If
                Next

                Dim ddata As Object() = al.ToArray
                cboSawField.Items.AddRange(ddata)
                cboTopField.Items.AddRange(ddata)

                ' Only the criteria fields go to dtFields, which the grid's field column and the
                ' calculation's lookups read.
                common.FillFieldsDataTable(dtFields, alFields)
                ' The row count is of the whole table, while the selection count is only shown
                ' when rows are selected.
                txtRowCount.Text = CType(pTable.RowCount(Nothing), String)
                If Not pSelectionSet Is Nothing Then
                    txtSelectionCount.Text = CType(CType(pSelectionSet, ISelectionSet).Count, String)
                End If
            End If

        Catch ex As Exception
            common.MsgErr(My.Resources.labels.sMsgException & ex.ToString)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Computes a SAW score in place. Each criteria column is rescaled to 0..100, where 100 is the
    ''' best value, and the weighted sum is written to the last column. For a max criterion with
    ''' values 10, 20, 30, the value 20 becomes 100*(20-10)/(30-10)=50. For a min criterion, 10
    ''' becomes 100 and 30 becomes 0.
    ''' </summary>
    Sub saw(ByRef dtCount As DataTable, ByVal iLastDataColumnIndex As Integer)
        ' normalization
        For jk As Integer = 0 To iLastDataColumnIndex
            ' The minimum and maximum are taken before the column is overwritten, so every cell is
            ' scaled against the original range.
            Dim min As Single = minCelltb0(dtCount, jk, dtCount.Rows.Count - 1)
            Dim max As Single = maxCelltb0(dtCount, jk, dtCount.Rows.Count - 1)
            For i As Integer = 0 To dtCount.Rows.Count - 1
                Dim Row As DataRow = dtCount.Rows.Item(i)
                ' A dicMaxMini value of 1 means higher is better; any other value is treated as
                ' lower is better.
                If dicMaxMini.Item(jk) = 1 Then
                    Row.Item(jk) = 100 * ((Row.Item(jk) - min) / (max - min))
                Else
                    Row.Item(jk) = 100 * ((Row.Item(jk) - max) / (min - max))
                End If
            Next
        Next

        'sum
        For i As Integer = 0 To dtCount.Rows.Count - 1
            Dim Row As DataRow = dtCount.Rows.Item(i)
            Dim sum As Single = 0
            For jk As Integer = 0 To iLastDataColumnIndex
                sum += Row.Item(jk) * dicWeightsi.Item(jk)
            Next
            ' The score column is assumed to be the last column of the table.
            Row.Item(dtCount.Columns.Count - 1) = sum
        Next
    End Sub

    ''' <summary>
    ''' Computes a TOPSIS closeness in place. Each criterion is divided by its column's Euclidean
    ''' length and multiplied by its weight. Each row's distances to the best and worst values per
    ''' column are then measured, and the result sumMin/(sumMax+sumMin) lies between 0 and 1. For
    ''' example, a column holding 3 and 4 has length 5, so the values become 0.6 and 0.8 before
    ''' weighting.
    ''' </summary>
    Sub topsis(ByRef dtCount As DataTable, ByVal iLastDataColumnIndex As Integer)
        ' sqr
        For jk As Integer = 0 To iLastDataColumnIndex
            Dim dsqrt As Single = 0
            For i As Integer = 0 To dtCount.Rows.Count - 1
                Dim Row As DataRow = dtCount.Rows.Item(i)
                dsqrt += (Row.Item(jk) ^ 2)
            Next
            dsqrt = CType(Math.Sqrt(dsqrt), Single)

            For i As Integer = 0 To dtCount.Rows.Count - 1
                Dim Row As DataRow = dtCount.Rows.Item(i)
                ' Column j is finished before column j+1 starts, so the extremes read later are of
                ' the normalised, weighted values.
                Row.Item(jk) = Row.Item(jk) / dsqrt * dicWeightsi.Item(jk)
            Next
        Next

        'sum
        For i As Integer = 0 To dtCount.Rows.Count - 1
            Dim Row As DataRow = dtCount.Rows.Item(i)
            Dim sumMax As Single = 0
            Dim sumMin As Single = 0
            For jk As Integer = 0 To iLastDataColumnIndex

                ' For a max criterion the ideal is the column maximum. For a min criterion, marked
                ' 0, the ideal is the column minimum. A value that is neither 0 nor 1 adds nothing
                ' to either distance.
                If dicMaxMini.Item(jk) = 1 Then
                    sumMax += (Row.Item(jk) - maxCelltb0(dtCount, jk, dtCount.Rows.Count - 1)) ^ 2
                    sumMin += (Row.Item(jk) - minCelltb0(dtCount, jk, dtCount.Rows.Count - 1)) ^ 2
                End If
                If dicMaxMini.Item(jk) = 0 Then
                    sumMax += (Row.Item(jk) - minCelltb0(dtCount, jk, dtCount.Rows.Count - 1)) ^ 2
                    sumMin += (Row.Item(jk) - maxCelltb0(dtCount, jk, dtCount.Rows.Count - 1)) ^ 2
                End If
            Next
            sumMax = CType(Math.Sqrt(sumMax), Single)
            sumMin = CType(Math.Sqrt(sumMin), Single)
            ' A row lying at the ideal on every criterion has sumMax 0 and gets 1; a row lying at
            ' the worst value on every criterion gets 0.
            Row.Item(dtCount.Columns.Count - 1) = sumMin / (sumMax + sumMin)
        Next
    End Sub

    ''' <summary>
    ''' Returns the largest value in rows 0 to endrow, both included, of the column. For 3, 7, 5 it
    ''' returns 7. A cell that cannot be read as a number, such as DBNull, leads to an
    ''' InvalidCastException carrying the form's own message. A table with no rows fails on row 0
    ''' with a different exception.
    ''' </summary>
    Function maxCelltb0(ByRef dt As DataTable, ByVal col As Integer, ByVal endrow As Integer) As Single
        Try
            Dim CurrentMax As Single
            Dim Row As DataRow = dt.Rows.Item(0)
            CurrentMax = Row.Item(col)
            For i As Integer = 1 To endrow
                Row = dt.Rows.Item(i)
                If Row.Item(col) > CurrentMax Then CurrentMax = Row.Item(col)
            Next
            Return CurrentMax
        Catch icex As InvalidCastException
            Throw New InvalidCastException(My.Resources.labels.sMsgFieldsMustBeNumbers)
        End Try
    End Function

    ''' <summary>
    ''' Gives the smallest value, with the same range and errors as maxCelltb0; for 3, 7, 5 it
    ''' returns 3.
    ''' </summary>
    Function minCelltb0(ByRef dt As DataTable, ByVal col As Integer, ByVal endrow As Integer) As Single
        Try
            Dim CurrentMin As Single
            Dim Row As DataRow = dt.Rows.Item(0)
            CurrentMin = Row.Item(col)
            For i As Integer = 1 To endrow
                Row = dt.Rows.Item(i)
                If Row.Item(col) < CurrentMin Then CurrentMin = Row.Item(col)
            Next
            Return CurrentMin
        Catch icex As InvalidCastException
            Throw New InvalidCastException(My.Resources.labels.sMsgFieldsMustBeNumbers)
        End Try
    End Function

    ''' <summary>
    ''' Sums the weights of the rows in use whose weight is present and parses as a number, and
    ''' shows the total in txtWeigthSum. TryToGetSelectedFieldNames refuses a total above 2.
    ''' </summary>
    Private Sub ComputeWeight()
        Try

            Dim weight_Sum As Single = 0
            Dim wSingle As Single

            ' The rows as the grid shows them, read from its data view: use is column 0, weight column 3.
            For Each rowView As DataRowView In dtConfigParams.DefaultView
                ' Rows that are not in use, or that have an empty or unparsable weight, are
                ' skipped, so one bad cell does not block the total.
                If Not ((rowView(0) And _
                         Not DBNull.Value.Equals(rowView(3)) AndAlso _
                         Single.TryParse(CStr(rowView(3)), wSingle))) Then Continue For
                weight_Sum += wSingle
            Next

            Me.txtWeigthSum.Text = CStr(weight_Sum)
        Catch ex As Exception
            common.MsgErr(My.Resources.labels.sMsgException + ex.ToString)
        End Try

    End Sub

    Private Sub dtConfigParams_ColumnChanged(ByVal sender As System.Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles dtConfigParams.ColumnChanged

        ' Only weight and use changes can alter the total; edits to the field or min/max columns
        ' are ignored.
        If e.Column Is Me.colWeight OrElse e.Column Is Me.colUseParameter Then
            ComputeWeight()
        End If
    End Sub


    ''' <summary>
    ''' cboEditing is only visible while a combo cell is being edited, so other data errors are left
    ''' alone.
    ''' </summary>
    Private Sub dgvParams_DataError(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvParams.DataError

        ' Mono reads a combo box cell's shown name or label as its value and fails: the cell keeps the
        ' value it has and leaves the edit.
        If cboEditing IsNot Nothing AndAlso cboEditing.Visible Then dgvParams.CancelEdit()
    End Sub


    Private Sub dgvParams_UserAddedRow(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgvParams.UserAddedRow

        'this is the Control column was added to the datagrid 
        ' Mono also raises this when the grid first makes its new row current, before any row is added.
        If Me.dgvParams.Rows.Count < 2 Then Exit Sub
        ' The second-to-last grid row is the one just added, because the last is always the empty
        ' new row. Its use box is ticked.
        Me.dgvParams.Rows(Me.dgvParams.Rows.Count - 2).Cells(0).Value = True
    End Sub

    Private Sub dgvParams_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvParams.MouseDown

        ' Mono's grid, once in its new row, adds rows to the table of its own accord, several and left
        ' unfinished: a click in the new row finds one used criteria row there instead.
        If dgvParams.NewRowIndex >= 0 AndAlso dgvParams.HitTest(e.X, e.Y).RowIndex = dgvParams.NewRowIndex Then AddUsedRow()
    End Sub

    Private Sub dgvParams_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvParams.CurrentCellChanged

        ' The same for a key that moves from the last criteria row into the new row (with no criteria
        ' row the grid is only being set up).
        If dgvParams.CurrentCell Is Nothing OrElse dgvParams.CurrentCell.RowIndex <> dgvParams.NewRowIndex OrElse _
           dgvParams.NewRowIndex = 0 Then Exit Sub
        ' The column is kept, so the caret stays in the same column of the added row.
        Dim column As Integer = dgvParams.CurrentCell.ColumnIndex
        AddUsedRow()
        dgvParams.CurrentCell = dgvParams.Rows(dgvParams.NewRowIndex - 1).Cells(column)
    End Sub

    ''' <summary>
    ''' The row is added straight to the bound table with its use flag set; the grid shows it
    ''' through its binding.
    ''' </summary>
    Private Sub AddUsedRow()
        Dim dr As DataRow = dtConfigParams.NewRow()
        dr(colUseParameter) = True
        dtConfigParams.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Handles both RowChanging and RowDeleting. The new row comes back in
    ''' dtConfigParams_RowChanged after an add, or in dtConfigParams_RowDeleted.
    ''' </summary>
    Private Sub dtConfigParams_RowChanging(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles dtConfigParams.RowChanging, dtConfigParams.RowDeleting

        ' While a row comes or goes the new row is taken away: Mono's grid would move into it meanwhile.
        If e.Action = DataRowAction.Add OrElse e.Action = DataRowAction.Delete Then dgvParams.AllowUserToAddRows = False
    End Sub

    Private Sub dtConfigParams_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles dtConfigParams.RowChanged
        If e.Action = DataRowAction.Add Then dgvParams.AllowUserToAddRows = True
    End Sub

    ''' <summary>
    ''' The value is looked up in the column's own list, so field values are shown as their names
    ''' and 0 or 1 as min or max.
    ''' </summary>
    Private Sub dgvParams_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvParams.CellFormatting

        ' Mono shows a combo cell's value itself: show the field's name or the min/max label.
        Dim column = TryCast(dgvParams.Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
        If column Is Nothing OrElse e.Value Is Nothing Then Exit Sub
        For Each item As DataRow In CType(column.DataSource, DataTable).Rows
            If item(column.ValueMember).Equals(e.Value) Then
                e.Value = item(column.DisplayMember)
                e.FormattingApplied = True
            End If
        Next
    End Sub

    Private Sub dgvParams_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvParams.EditingControlShowing

        ' The combo box opens on the cell's own item: Mono leaves it on its list's current one.
        cboEditing = TryCast(e.Control, ComboBox)
        ' The editing combo is kept in cboEditing for the DataError and selection handlers below.
        If cboEditing IsNot Nothing Then cboEditing.SelectedValue = dgvParams.CurrentCell.Value
    End Sub

    Private Sub cboEditing_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEditing.SelectionChangeCommitted

        ' Mono would parse the chosen name or label as the cell's value: store the item's value instead.
        dgvParams.CurrentCell.Value = cboEditing.SelectedValue
        ' The value has already been stored, so cancelling only drops the combo's text, which
        ' would otherwise be parsed back into the cell.
        dgvParams.CancelEdit()
    End Sub

    Private Sub dtConfigParams_RowDeleted(ByVal sender As System.Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles dtConfigParams.RowDeleted
        Me.dgvParams.AllowUserToAddRows = True
        ' A deleted row takes its weight out of the total.
        Me.ComputeWeight()
    End Sub

    Private Sub cboSawField_SelectedIndexChanged(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) Handles cboSawField.SelectedIndexChanged
        UpdateListStatus()
    End Sub

    Private Sub cboTopField_SelectedIndexChanged(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) Handles cboTopField.SelectedIndexChanged
        UpdateListStatus()
    End Sub

    Private Sub UpdateListStatus()
        ' The criteria grid can only be edited once at least one result field, SAW or TOPSIS, is
        ' chosen.
        Me.dgvParams.Enabled = Not (cboSawField.SelectedIndex < 0 AndAlso cboTopField.SelectedIndex < 0)
    End Sub

    ''' <summary>
    ''' Estimates a weight for every criterion from the selected rows' values and writes it into the
    ''' grid. It then reports the concordance that the calculator returns.
    ''' </summary>
    Private Sub AutoQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAutoQ.Click
        ' Weights are being computed here, so rows without a weight are accepted.
        Dim selectedFieldNames = Me.TryToGetSelectedFieldNames(True)
        If selectedFieldNames Is Nothing Then Exit Sub

        Dim CurrentTable As ITable = Nothing
        Dim rowsInfoTable As ITable = Nothing
        Try
            Dim pSelectionSet As SelectionSet = Nothing
            Dim pSelectionSet2 As SelectionSet = Nothing

            GetCurrentTable(False, CurrentTable, pSelectionSet)
            GetCurrentTable(True, rowsInfoTable, pSelectionSet2)

            If CurrentTable Is Nothing Then CurrentTable = CType(pSelectionSet, ISelectionSet).Target
            If rowsInfoTable Is Nothing Then rowsInfoTable = CType(pSelectionSet2, ISelectionSet).Target

            ' Unlike cmdCalculate_Click, no OID field is appended, so every column of dt is a
            ' criterion.
            Dim dt As DataTable = HelperFunctions.CreateTableByIndex(rowsInfoTable.Fields, selectedFieldNames)

            If dt Is Nothing Then
                common.MsgErr(My.Resources.labels.sMsgCheckFields)
                Exit Sub
            End If

            Dim offset = HelperFunctions.FillDataTable(dt, rowsInfoTable, pSelectionSet2)

            If offset > -1 Then
                common.MsgErr(String.Format(My.Resources.labels.sMsgInvalidCellValueFound, offset))
                Exit Sub
            End If

            Dim statC As New StatisticalCalculations.Calculator

            For i As Integer = 0 To dt.Columns.Count - 1
                Dim tableColumn As DataColumn = dt.Columns(i)
                Dim iRow As DataRow = dtFields.Select(String.Format("name = '{0}'", tableColumn.ColumnName))(0)

                iRow = dtConfigParams.Select("field = " & iRow(DataColumn2))(0)

                Dim autoqr As New StatisticalCalculations.AutoQRankData

                ' Only the min/max direction is passed in; the weights are what CalculateAutoQ
                ' produces.
                autoqr.isMin = (iRow.Item(Me.colMinMax) = 0)
                statC.Ranks.Add(autoqr)
            Next

            statC.CalculateAutoQ(dt)

            ' Ranks are in column order, so rank i's q goes back to column i's grid row. Each
            ' change raises ColumnChanged, which updates the weight total.
            For i As Integer = 0 To dt.Columns.Count - 1
                Dim tableColumn As DataColumn = dt.Columns(i)
                Dim iRow As DataRow = dtFields.Select(String.Format("name = '{0}'", tableColumn.ColumnName))(0)

                iRow = dtConfigParams.Select("field = " & iRow(DataColumn2))(0)
                iRow(Me.colWeight) = statC.Ranks(i).q
            Next

            Dim autoQConcordation As Single = Convert.ToSingle(statC.w)

            ' A concordance of 0 or less adds the failure text to the message.
            Dim norm = String.Format(My.Resources.labels.sAutoQConcordationPatern, autoQConcordation, _
                                     IIf(autoQConcordation > 0, "", My.Resources.labels.sAutoQConcordationFailed))

            common.MsgInfo(norm)

        Catch ex As Exception
            common.MsgErr(My.Resources.labels.sMsgException & ex.ToString)
        Finally
            If Not CurrentTable Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(CurrentTable) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(CurrentTable)
            End If
            If Not rowsInfoTable Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(rowsInfoTable) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(rowsInfoTable)
            End If
        End Try
    End Sub
End Class
