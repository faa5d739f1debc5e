<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSDSS
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSDSS))
        Me.cmdCalculate = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboLayers = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboTopField = New System.Windows.Forms.ComboBox()
        Me.cboSawField = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdAutoQ = New System.Windows.Forms.Button()
        Me.dgvParams = New System.Windows.Forms.DataGridView()
        Me.DataSet2 = New System.Data.DataSet()
        Me.dtConfigParams = New System.Data.DataTable()
        Me.colUseParameter = New System.Data.DataColumn()
        Me.colFieldName = New System.Data.DataColumn()
        Me.colMinMax = New System.Data.DataColumn()
        Me.colWeight = New System.Data.DataColumn()
        Me.dtSystem = New System.Data.DataTable()
        Me.colNameDtSystem = New System.Data.DataColumn()
        Me.colValueDtSystem = New System.Data.DataColumn()
        Me.dtFields = New System.Data.DataTable()
        Me.DataColumn1 = New System.Data.DataColumn()
        Me.DataColumn2 = New System.Data.DataColumn()
        Me.dsSystem = New System.Data.DataSet()
        Me.dtMinMax = New System.Data.DataTable()
        Me.DataColumn3 = New System.Data.DataColumn()
        Me.DataColumn4 = New System.Data.DataColumn()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtRowCount = New System.Windows.Forms.TextBox()
        Me.txtSelectionCount = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtWeigthSum = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.dataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dataGridViewComboBoxColumn1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.dataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgvParams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataSet2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtConfigParams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtMinMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCalculate
        '
        resources.ApplyResources(Me.cmdCalculate, "cmdCalculate")
        Me.cmdCalculate.Name = "cmdCalculate"
        Me.cmdCalculate.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cboLayers
        '
        resources.ApplyResources(Me.cboLayers, "cboLayers")
        Me.cboLayers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLayers.FormattingEnabled = True
        Me.cboLayers.Name = "cboLayers"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.cboTopField)
        Me.GroupBox1.Controls.Add(Me.cboSawField)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'cboTopField
        '
        resources.ApplyResources(Me.cboTopField, "cboTopField")
        Me.cboTopField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTopField.FormattingEnabled = True
        Me.cboTopField.Name = "cboTopField"
        '
        'cboSawField
        '
        resources.ApplyResources(Me.cboSawField, "cboSawField")
        Me.cboSawField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSawField.FormattingEnabled = True
        Me.cboSawField.Name = "cboSawField"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.cmdAutoQ)
        Me.GroupBox2.Controls.Add(Me.dgvParams)
        Me.GroupBox2.Controls.Add(Me.cmdSave)
        Me.GroupBox2.Controls.Add(Me.cmdLoad)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'cmdAutoQ
        '
        resources.ApplyResources(Me.cmdAutoQ, "cmdAutoQ")
        Me.cmdAutoQ.Name = "cmdAutoQ"
        Me.cmdAutoQ.UseVisualStyleBackColor = True
        '
        'dgvParams
        '
        resources.ApplyResources(Me.dgvParams, "dgvParams")
        Me.dgvParams.AllowUserToResizeRows = False
        Me.dgvParams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvParams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dataGridViewCheckBoxColumn1, Me.dataGridViewTextBoxColumn1, Me.dataGridViewComboBoxColumn1, Me.dataGridViewTextBoxColumn2})
        Me.dgvParams.Name = "dgvParams"
        Me.dgvParams.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        '
        'DataSet2
        '
        Me.DataSet2.DataSetName = "NewDataSet"
        Me.DataSet2.Relations.AddRange(New System.Data.DataRelation() {New System.Data.DataRelation("FK_fields", "fields", "dtConfigParams", New String() {"index"}, New String() {"field"}, False)})
        Me.DataSet2.RemotingFormat = System.Data.SerializationFormat.Binary
        Me.DataSet2.Tables.AddRange(New System.Data.DataTable() {Me.dtConfigParams, Me.dtSystem, Me.dtFields})
        '
        'dtConfigParams
        '
        Me.dtConfigParams.Columns.AddRange(New System.Data.DataColumn() {Me.colUseParameter, Me.colFieldName, Me.colMinMax, Me.colWeight})
        Me.dtConfigParams.Constraints.AddRange(New System.Data.Constraint() {New System.Data.ForeignKeyConstraint("FK_fields", "fields", New String() {"index"}, New String() {"field"}, System.Data.AcceptRejectRule.None, System.Data.Rule.SetDefault, System.Data.Rule.None)})
        Me.dtConfigParams.RemotingFormat = System.Data.SerializationFormat.Binary
        Me.dtConfigParams.TableName = "dtConfigParams"
        '
        'colUseParameter
        '
        Me.colUseParameter.ColumnMapping = System.Data.MappingType.Attribute
        Me.colUseParameter.ColumnName = "naudoti"
        Me.colUseParameter.DataType = GetType(Boolean)
        Me.colUseParameter.DefaultValue = False
        '
        'colFieldName
        '
        Me.colFieldName.Caption = "Atributinis laukas (rodiklis)"
        Me.colFieldName.ColumnName = "field"
        Me.colFieldName.DataType = GetType(Integer)
        '
        'colMinMax
        '
        Me.colMinMax.ColumnName = "minMax"
        Me.colMinMax.DataType = GetType(Integer)
        '
        'colWeight
        '
        Me.colWeight.ColumnName = "weight"
        Me.colWeight.DataType = GetType(Single)
        '
        'dtSystem
        '
        Me.dtSystem.Columns.AddRange(New System.Data.DataColumn() {Me.colNameDtSystem, Me.colValueDtSystem})
        Me.dtSystem.RemotingFormat = System.Data.SerializationFormat.Binary
        Me.dtSystem.TableName = "systemParams"
        '
        'colNameDtSystem
        '
        Me.colNameDtSystem.ColumnName = "name"
        '
        'colValueDtSystem
        '
        Me.colValueDtSystem.ColumnName = "value"
        '
        'dtFields
        '
        Me.dtFields.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2})
        Me.dtFields.Constraints.AddRange(New System.Data.Constraint() {New System.Data.UniqueConstraint("Constraint1", New String() {"index"}, False)})
        Me.dtFields.RemotingFormat = System.Data.SerializationFormat.Binary
        Me.dtFields.TableName = "fields"
        '
        'DataColumn1
        '
        Me.DataColumn1.ColumnName = "name"
        '
        'DataColumn2
        '
        Me.DataColumn2.ColumnName = "index"
        Me.DataColumn2.DataType = GetType(Integer)
        '
        'dsSystem
        '
        Me.dsSystem.DataSetName = "NewDataSet"
        Me.dsSystem.Tables.AddRange(New System.Data.DataTable() {Me.dtMinMax})
        '
        'dtMinMax
        '
        Me.dtMinMax.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn3, Me.DataColumn4})
        Me.dtMinMax.TableName = "minMax"
        '
        'DataColumn3
        '
        Me.DataColumn3.ColumnName = "label"
        '
        'DataColumn4
        '
        Me.DataColumn4.ColumnName = "value"
        Me.DataColumn4.DataType = GetType(Integer)
        '
        'cmdSave
        '
        resources.ApplyResources(Me.cmdSave, "cmdSave")
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdLoad
        '
        resources.ApplyResources(Me.cmdLoad, "cmdLoad")
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.txtRowCount)
        Me.GroupBox3.Controls.Add(Me.txtSelectionCount)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.txtWeigthSum)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'txtRowCount
        '
        resources.ApplyResources(Me.txtRowCount, "txtRowCount")
        Me.txtRowCount.Name = "txtRowCount"
        Me.txtRowCount.ReadOnly = True
        '
        'txtSelectionCount
        '
        resources.ApplyResources(Me.txtSelectionCount, "txtSelectionCount")
        Me.txtSelectionCount.Name = "txtSelectionCount"
        Me.txtSelectionCount.ReadOnly = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtWeigthSum
        '
        resources.ApplyResources(Me.txtWeigthSum, "txtWeigthSum")
        Me.txtWeigthSum.Name = "txtWeigthSum"
        Me.txtWeigthSum.ReadOnly = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'OpenFileDialog1
        '
        resources.ApplyResources(Me.OpenFileDialog1, "OpenFileDialog1")
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "sortviz"
        resources.ApplyResources(Me.SaveFileDialog1, "SaveFileDialog1")
        '
        'dataGridViewCheckBoxColumn1
        '
        Me.dataGridViewCheckBoxColumn1.DataPropertyName = "naudoti"
        resources.ApplyResources(Me.dataGridViewCheckBoxColumn1, "dataGridViewCheckBoxColumn1")
        Me.dataGridViewCheckBoxColumn1.Name = "dataGridViewCheckBoxColumn1"
        Me.dataGridViewCheckBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'dataGridViewTextBoxColumn1
        '
        Me.dataGridViewTextBoxColumn1.DataPropertyName = "field"
        Me.dataGridViewTextBoxColumn1.DataSource = Me.dtFields
        Me.dataGridViewTextBoxColumn1.DisplayMember = "name"
        resources.ApplyResources(Me.dataGridViewTextBoxColumn1, "dataGridViewTextBoxColumn1")
        Me.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1"
        Me.dataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.dataGridViewTextBoxColumn1.ValueMember = "index"
        '
        'dataGridViewComboBoxColumn1
        '
        Me.dataGridViewComboBoxColumn1.DataPropertyName = "minMax"
        Me.dataGridViewComboBoxColumn1.DataSource = Me.dtMinMax
        Me.dataGridViewComboBoxColumn1.DisplayMember = "label"
        resources.ApplyResources(Me.dataGridViewComboBoxColumn1, "dataGridViewComboBoxColumn1")
        Me.dataGridViewComboBoxColumn1.Name = "dataGridViewComboBoxColumn1"
        Me.dataGridViewComboBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewComboBoxColumn1.ValueMember = "value"
        '
        'dataGridViewTextBoxColumn2
        '
        Me.dataGridViewTextBoxColumn2.DataPropertyName = "weight"
        resources.ApplyResources(Me.dataGridViewTextBoxColumn2, "dataGridViewTextBoxColumn2")
        Me.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2"
        Me.dataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmSDSS
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cboLayers)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdCalculate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSDSS"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.dgvParams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataSet2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtConfigParams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtSystem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsSystem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtMinMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCalculate As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboLayers As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboTopField As System.Windows.Forms.ComboBox
    Friend WithEvents cboSawField As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtWeigthSum As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtRowCount As System.Windows.Forms.TextBox
    Friend WithEvents txtSelectionCount As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DataSet2 As System.Data.DataSet
    Friend WithEvents dtConfigParams As System.Data.DataTable
    Friend WithEvents colUseParameter As System.Data.DataColumn
    Friend WithEvents colFieldName As System.Data.DataColumn
    Friend WithEvents dtSystem As System.Data.DataTable
    Friend WithEvents colMinMax As System.Data.DataColumn
    Friend WithEvents colWeight As System.Data.DataColumn
    Friend WithEvents colNameDtSystem As System.Data.DataColumn
    Friend WithEvents colValueDtSystem As System.Data.DataColumn
    Friend WithEvents colWeight_dgv4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvParams As System.Windows.Forms.DataGridView
    Friend WithEvents dsSystem As System.Data.DataSet
    Friend WithEvents dtFields As System.Data.DataTable
    Friend WithEvents DataColumn1 As System.Data.DataColumn
    Friend WithEvents DataColumn2 As System.Data.DataColumn
    Friend WithEvents dtMinMax As System.Data.DataTable
    Friend WithEvents DataColumn3 As System.Data.DataColumn
    Friend WithEvents DataColumn4 As System.Data.DataColumn
    Friend WithEvents dgv_col_Field As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cmdAutoQ As System.Windows.Forms.Button
    Friend WithEvents dataGridViewCheckBoxColumn1 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents dataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dataGridViewComboBoxColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents dataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
