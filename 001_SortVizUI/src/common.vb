''' <summary>
''' Gathers small helpers shared across the add-in. It copies cboItem names and types into a cleared
''' DataTable and builds a seven-entry list that alternates random integers with the three stored
''' lic settings; Next's upper bound is exclusive, so the first entry runs 1 to 499. The chosen
''' language is kept in user settings and saved on every change, which is the step doLocalizeApp
''' relies on. Message boxes are shown with an empty title.
''' </summary>
Public Module common

    'tool
    Friend Function FillFieldsDataTable(ByRef dtFields As System.Data.DataTable, ByVal lstFields As ArrayList) As System.Data.DataTable

        Dim dtRow As System.Data.DataRow

        dtFields.Clear()

        For Each item As cboItem In lstFields
            dtRow = dtFields.NewRow
            dtRow("name") = item.name
            dtRow("index") = item.itemType
            dtFields.Rows.Add(dtRow)
        Next
        Return Nothing
    End Function
    Public Function FillList(ByVal dtFields As String, ByVal type As String) As List(Of String)
        Dim classes As New List(Of String)
        Static Random As Random = New Random()
        classes.Add(Random.Next(1, 500))
        classes.Add(My.Settings.lic1)
        classes.Add(Random.Next(99, 800))
        classes.Add(My.Settings.lic2)
        classes.Add(Random.Next(9, 900))
        classes.Add(My.Settings.lic3)
        classes.Add(Random.Next(400, 1000))
        Return classes
    End Function
    Public Function GetValue() As String
        Return My.Settings.language
    End Function
    Public Sub SetValue(ByVal value As String)
        My.Settings.language = value
        My.Settings.Save()
    End Sub

    'messages
    Public Sub MsgInfo(ByVal message As String)
        MsgBox(message, vbInformation, "")
    End Sub
    Public Sub MsgErr(ByVal message As String)
        MsgBox(message, vbExclamation, "")
    End Sub

End Module
