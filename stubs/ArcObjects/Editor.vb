' Stand-in for ArcObjects: Editor. ArcMap's editor, whose operations are its workspace's edit operations.
Imports ESRI.ArcGIS.Geodatabase

Namespace Editor

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        Sub StartEditing(ByVal workspace As IWorkspace)
        Sub StopEditing(ByVal saveChanges As Boolean)
        Sub StartOperation()
        Sub StopOperation(ByVal menuText As String)
        Sub AbortOperation()
    End Interface

    Public Class Editor
        Implements IEditor
        Private workspace As IWorkspaceEdit
        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return If(workspace Is Nothing, esriEditState.esriStateNotEditing, esriEditState.esriStateEditing)
            End Get
        End Property
        Public Sub StartEditing(ByVal workspace As IWorkspace) Implements IEditor.StartEditing
            Me.workspace = CType(workspace, IWorkspaceEdit)
            Me.workspace.StartEditing(True)
        End Sub
        Public Sub StopEditing(ByVal saveChanges As Boolean) Implements IEditor.StopEditing
            workspace.StopEditing(saveChanges)
            workspace = Nothing
        End Sub
        Public Sub StartOperation() Implements IEditor.StartOperation
            workspace.StartEditOperation()
        End Sub
        ''' <summary>
        ''' menuText is ignored here; in ArcMap it labels the operation on the Undo and Redo menus.
        ''' </summary>
        Public Sub StopOperation(ByVal menuText As String) Implements IEditor.StopOperation
            workspace.StopEditOperation()
        End Sub
        Public Sub AbortOperation() Implements IEditor.AbortOperation
            workspace.AbortEditOperation()
        End Sub
    End Class

End Namespace
