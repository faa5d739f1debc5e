Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' Reads the map's layers and tables, and moves a table's rows to and from System.Data tables.
''' </summary>
Public Module HelperFunctions

    Public Function GetLayersNames(ByVal map As IMap) As String()
        Dim names As New List(Of String)
        For i As Integer = 0 To map.LayerCount - 1
            If TypeOf map.Layer(i) Is IFeatureLayer Then names.Add(map.Layer(i).Name)
        Next
        Return names.ToArray()
    End Function

    Public Function FindLayerByName(ByVal name As String, ByVal map As IMap) As ILayer
        For i As Integer = 0 To map.LayerCount - 1
            If map.Layer(i).Name = name Then Return map.Layer(i)
        Next
        Return Nothing
    End Function

    Public Function FindTable(ByVal name As String, ByVal map As IMap) As IStandaloneTable
        Dim tables As IStandaloneTableCollection = CType(map, IStandaloneTableCollection)
        For i As Integer = 0 To tables.StandaloneTableCount - 1
            If tables.StandaloneTable(i).Name = name Then Return tables.StandaloneTable(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' One Decimal column per field index, named by the field, in the order given; Nothing when an
    ''' index names no field or a field comes twice.
    ''' </summary>
    Public Function CreateTableByIndex(ByVal fields As IFields, ByVal indices As ArrayList) As DataTable
        Dim dt As New DataTable
        Try
            For Each index As Integer In indices
                dt.Columns.Add(fields.Field(index).Name, GetType(Decimal))
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Adds a row to dt for each row of the table, or of the selection when there is one. Returns -1,
    ''' or the offset of the first row with an empty or non-numeric value.
    ''' </summary>
    Public Function FillDataTable(ByVal dt As DataTable, ByVal table As ITable, ByVal selectionSet As ISelectionSet) As Integer
        Dim cursor As ICursor = Nothing
        If selectionSet Is Nothing Then
            cursor = table.Search(Nothing, False)
        Else
            selectionSet.Search(Nothing, False, cursor)
        End If
        Dim indices = dt.Columns.Cast(Of DataColumn).Select(Function(c) table.FindField(c.ColumnName)).ToArray()
        Dim offset As Integer = 0
        Dim row As IRow = cursor.NextRow()
        Do While row IsNot Nothing
            Dim dr = dt.NewRow()
            For c As Integer = 0 To indices.Length - 1
                Dim value As Decimal
                If IsDBNull(row.Value(indices(c))) OrElse Not Decimal.TryParse(CStr(row.Value(indices(c))), value) Then Return offset
                dr(c) = value
            Next
            dt.Rows.Add(dr)
            offset += 1
            row = cursor.NextRow()
        Loop
        Return -1
    End Function

    ''' <summary>Copies sourceColumn's values into target's targetColumn, rows matched by keyColumn.</summary>
    Public Sub UpdateTableField(ByVal source As DataTable, ByVal target As DataTable, ByVal keyColumn As String, _
                                ByVal sourceColumn As String, ByVal targetColumn As String)
        Dim values = source.Rows.Cast(Of DataRow).ToDictionary(Function(r) r(keyColumn), Function(r) r(sourceColumn))
        For Each dr As DataRow In target.Rows
            dr(targetColumn) = values(dr(keyColumn))
        Next
    End Sub

End Module
