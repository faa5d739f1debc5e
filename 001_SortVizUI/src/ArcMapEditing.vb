' Wraps an ArcMap editor so that an edit operation opens at most once, and closes or aborts only
' while one is open. A private flag tracks this, so repeated StartOperation calls do nothing until
' StopOperation or AbortOperation clears it.
Imports ESRI.ArcGIS.Editor

Public Class ArcMapEditing
    Implements IDisposable
    Private pEditor As IEditor
    Public Sub New(pEditor As IEditor)
        MyBase.New()
        Me.pEditor = pEditor
    End Sub
    Public Sub Dispose() Implements System.IDisposable.Dispose

    End Sub
    Private isOperationStarted As Boolean = False
    Public Sub StartOperation()
        If Not isOperationStarted Then
            pEditor.StartOperation()
            isOperationStarted = True
        End If
    End Sub
    Public Sub StopOperation(ByVal operationName As String)
        If isOperationStarted Then
            pEditor.StopOperation(operationName)
            isOperationStarted = False
        End If
    End Sub
    Friend ReadOnly Property IsEditting As Boolean
        Get
            ' Reports the editor's session state, independent of the operation flag.
            Return pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
        End Get
    End Property
    Friend Sub AbortOperation()
        If isOperationStarted Then
            pEditor.AbortOperation()
            isOperationStarted = False
        End If
    End Sub
End Class
