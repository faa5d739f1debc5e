Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class labels

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SortViz.UI.labels", GetType(labels).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Automatic field concordation failed. Fields F1...Fn must be in the layer..
        '''</summary>
        Friend Shared ReadOnly Property sAutoQConcordationFailed() As String
            Get
                Return ResourceManager.GetString("sAutoQConcordationFailed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to F.
        '''</summary>
        Friend Shared ReadOnly Property sAutoQConcordationPatern() As String
            Get
                Return ResourceManager.GetString("sAutoQConcordationPatern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Target file must not be the same as source file.
        '''</summary>
        Friend Shared ReadOnly Property sMsgCheckFields() As String
            Get
                Return ResourceManager.GetString("sMsgCheckFields", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An error occured.
        '''</summary>
        Friend Shared ReadOnly Property sMsgError() As String
            Get
                Return ResourceManager.GetString("sMsgError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Exception:.
        '''</summary>
        Friend Shared ReadOnly Property sMsgException() As String
            Get
                Return ResourceManager.GetString("sMsgException", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Selected fields must be numerical.
        '''</summary>
        Friend Shared ReadOnly Property sMsgFieldsMustBeNumbers() As String
            Get
                Return ResourceManager.GetString("sMsgFieldsMustBeNumbers", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid value has been found in a cell.
        '''</summary>
        Friend Shared ReadOnly Property sMsgInvalidCellValueFound() As String
            Get
                Return ResourceManager.GetString("sMsgInvalidCellValueFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The selected layer is missing.
        '''</summary>
        Friend Shared ReadOnly Property sMsgLayerMissing() As String
            Get
                Return ResourceManager.GetString("sMsgLayerMissing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Licence failed to initialize..
        '''</summary>
        Friend Shared ReadOnly Property sMsgLicenceFailed() As String
            Get
                Return ResourceManager.GetString("sMsgLicenceFailed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Licence initialized successfully.
        '''</summary>
        Friend Shared ReadOnly Property sMsgLicenceOk() As String
            Get
                Return ResourceManager.GetString("sMsgLicenceOk", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You must select a layer.
        '''</summary>
        Friend Shared ReadOnly Property sMsgNoLayerSelected() As String
            Get
                Return ResourceManager.GetString("sMsgNoLayerSelected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to OID field is required..
        '''</summary>
        Friend Shared ReadOnly Property sMsgOID_required() As String
            Get
                Return ResourceManager.GetString("sMsgOID_required", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please fill in all the required parameters.
        '''</summary>
        Friend Shared ReadOnly Property sMsgParametersRequired() As String
            Get
                Return ResourceManager.GetString("sMsgParametersRequired", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error reading layer file..
        '''</summary>
        Friend Shared ReadOnly Property sMsgReadError() As String
            Get
                Return ResourceManager.GetString("sMsgReadError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Task completed succesfuly.
        '''</summary>
        Friend Shared ReadOnly Property sMsgSuccess() As String
            Get
                Return ResourceManager.GetString("sMsgSuccess", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Some notational values represent 0.
        '''TOPSIS analysis fails..
        '''</summary>
        Friend Shared ReadOnly Property sMsgTopsisFail() As String
            Get
                Return ResourceManager.GetString("sMsgTopsisFail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Action Maps *.amap (*.amap)|*.amap.
        '''</summary>
        Friend Shared ReadOnly Property sOpenFileDialogFilter() As String
            Get
                Return ResourceManager.GetString("sOpenFileDialogFilter", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
