Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Answers the modal boxes and dialogs that open while a test acts, as a user would.</summary>
Friend Module Ui

    ''' <summary>
    ''' Runs action; each message box that opens is read and closed with its OK button, and each
    ''' other modal dialog is handed to answer. Returns the messages in the order they came.
    ''' </summary>
    Friend Function Answering(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                                       Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text Is Nothing Then
                                           answer(box)
                                       Else
                                           messages.Add(CStr(text.GetValue(box)))
                                           box.AcceptButton.PerformClick()
                                       End If
                                   Next
                               End Sub
        Application.DoEvents()
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return messages
    End Function

    ''' <summary>After a test: takes the licence flag back and closes every window it left open.</summary>
    Friend Sub CloseAll()
        frmSDSS.Licensed = False
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
    End Sub

End Module
