<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryDesignerDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._bar = New System.Windows.Forms.FlowLayoutPanel()
        Me._cmbMaster = New System.Windows.Forms.ComboBox()
        Me._join = New System.Windows.Forms.Button()
        Me._relations = New System.Windows.Forms.Button()
        Me._filter = New System.Windows.Forms.Button()
        Me._addFilter = New System.Windows.Forms.Button()
        Me._preview = New System.Windows.Forms.Button()
        Me._save = New System.Windows.Forms.Button()
        Me._lstColumns = New System.Windows.Forms.ListBox()
        Me._grid = New System.Windows.Forms.DataGridView()
        Me.colDest = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAlias = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGroupBy = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colSort = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colFilter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOutput = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me._bar.SuspendLayout()
        CType(Me._grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_bar
        '
        Me._bar.AutoSize = True
        Me._bar.Controls.Add(Me._cmbMaster)
        Me._bar.Controls.Add(Me._join)
        Me._bar.Controls.Add(Me._relations)
        Me._bar.Controls.Add(Me._filter)
        Me._bar.Controls.Add(Me._addFilter)
        Me._bar.Controls.Add(Me._preview)
        Me._bar.Controls.Add(Me._save)
        Me._bar.Dock = System.Windows.Forms.DockStyle.Top
        Me._bar.Name = "_bar"
        '
        '_cmbMaster
        '
        Me._cmbMaster.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbMaster.Name = "_cmbMaster"
        Me._cmbMaster.Width = 220
        '
        '_join
        '
        Me._join.AutoSize = True
        Me._join.Name = "_join"
        Me._join.Text = "Join..."
        '
        '_relations
        '
        Me._relations.AutoSize = True
        Me._relations.Name = "_relations"
        Me._relations.Text = "Relations..."
        '
        '_filter
        '
        Me._filter.AutoSize = True
        Me._filter.Name = "_filter"
        Me._filter.Text = "Filter..."
        '
        '_addFilter
        '
        Me._addFilter.AutoSize = True
        Me._addFilter.Name = "_addFilter"
        Me._addFilter.Text = "Add filter..."
        '
        '_preview
        '
        Me._preview.AutoSize = True
        Me._preview.Name = "_preview"
        Me._preview.Text = "Preview"
        '
        '_save
        '
        Me._save.AutoSize = True
        Me._save.Name = "_save"
        Me._save.Text = "Save"
        '
        '_lstColumns
        '
        Me._lstColumns.Dock = System.Windows.Forms.DockStyle.Left
        Me._lstColumns.Name = "_lstColumns"
        Me._lstColumns.Width = 240
        '
        '_grid
        '
        Me._grid.AllowUserToAddRows = False
        Me._grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDest, Me.colTable, Me.colSource, Me.colAlias, Me.colGroupBy, Me.colSort, Me.colFilter, Me.colOutput})
        Me._grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me._grid.Name = "_grid"
        '
        'colDest
        '
        Me.colDest.DataPropertyName = "dest_Field"
        Me.colDest.HeaderText = "dest_Field"
        Me.colDest.Name = "colDest"
        Me.colDest.ReadOnly = True
        '
        'colTable
        '
        Me.colTable.DataPropertyName = "Table"
        Me.colTable.HeaderText = "Table"
        Me.colTable.Name = "colTable"
        '
        'colSource
        '
        Me.colSource.DataPropertyName = "source_Field"
        Me.colSource.HeaderText = "source_Field"
        Me.colSource.Name = "colSource"
        '
        'colAlias
        '
        Me.colAlias.DataPropertyName = "Alias"
        Me.colAlias.HeaderText = "Alias"
        Me.colAlias.Name = "colAlias"
        '
        'colGroupBy
        '
        Me.colGroupBy.DataPropertyName = "GroupBy"
        Me.colGroupBy.HeaderText = "GroupBy"
        Me.colGroupBy.Name = "colGroupBy"
        '
        'colSort
        '
        Me.colSort.DataPropertyName = "Sort"
        Me.colSort.HeaderText = "Sort"
        Me.colSort.Name = "colSort"
        '
        'colFilter
        '
        Me.colFilter.DataPropertyName = "Filter"
        Me.colFilter.HeaderText = "Filter"
        Me.colFilter.Name = "colFilter"
        Me.colFilter.ReadOnly = True
        '
        'colOutput
        '
        Me.colOutput.DataPropertyName = "Output"
        Me.colOutput.HeaderText = "Output"
        Me.colOutput.Name = "colOutput"
        '
        'QueryDesignerDialog
        '
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me._grid)
        Me.Controls.Add(Me._lstColumns)
        Me.Controls.Add(Me._bar)
        Me.Name = "QueryDesignerDialog"
        Me.Text = "Mapping Tool"
        Me._bar.ResumeLayout(False)
        Me._bar.PerformLayout()
        CType(Me._grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _bar As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _cmbMaster As System.Windows.Forms.ComboBox
    Friend WithEvents _join As System.Windows.Forms.Button
    Friend WithEvents _relations As System.Windows.Forms.Button
    Friend WithEvents _filter As System.Windows.Forms.Button
    Friend WithEvents _addFilter As System.Windows.Forms.Button
    Friend WithEvents _preview As System.Windows.Forms.Button
    Friend WithEvents _save As System.Windows.Forms.Button
    Friend WithEvents _lstColumns As System.Windows.Forms.ListBox
    Friend WithEvents _grid As System.Windows.Forms.DataGridView
    Friend WithEvents colDest As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTable As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSource As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAlias As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGroupBy As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colSort As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colFilter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOutput As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
