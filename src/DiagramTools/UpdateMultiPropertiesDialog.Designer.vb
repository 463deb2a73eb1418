Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateMultiPropertiesDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateMultiPropertiesDialog))
        Me.TableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.AttributeGrid = New PropertyGridView()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayout.SuspendLayout()
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayout
        '
        resources.ApplyResources(Me.TableLayout, "TableLayoutPanel1")
        Me.TableLayout.Controls.Add(Me.OkButton, 0, 0)
        Me.TableLayout.Controls.Add(Me.CancelButton, 1, 0)
        Me.TableLayout.Name = "TableLayoutPanel1"
        '
        'OkButton
        '
        resources.ApplyResources(Me.OkButton, "OK_Button")
        Me.OkButton.Name = "OK_Button"
        '
        'CancelButton
        '
        resources.ApplyResources(Me.CancelButton, "Cancel_Button")
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Name = "Cancel_Button"
        '
        'AttributeGrid
        '
        resources.ApplyResources(Me.AttributeGrid, "DataGridViewAttribute")
        Me.AttributeGrid.AllowUserToAddRows = False
        Me.AttributeGrid.AllowUserToDeleteRows = False
        Me.AttributeGrid.AllowUserToResizeRows = False
        Me.AttributeGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AttributeGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AttributeGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NameColumn, Me.ValueColumn, Me.TypeColumn})
        Me.AttributeGrid.Name = "DataGridViewAttribute"
        Me.AttributeGrid.RowHeadersVisible = False
        Me.AttributeGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.AttributeGrid.RowTemplate.Height = 21
        '
        'NameColumn
        '
        Me.NameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.NameColumn.FillWeight = 20.0!
        Me.NameColumn.Frozen = True
        resources.ApplyResources(Me.NameColumn, "DataName")
        Me.NameColumn.Name = "DataName"
        Me.NameColumn.ReadOnly = True
        Me.NameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ValueColumn
        '
        Me.ValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ValueColumn.FillWeight = 167.1309!
        resources.ApplyResources(Me.ValueColumn, "DataValue")
        Me.ValueColumn.Name = "DataValue"
        Me.ValueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TypeColumn
        '
        Me.TypeColumn.FillWeight = 132.8691!
        resources.ApplyResources(Me.TypeColumn, "DataType")
        Me.TypeColumn.Name = "DataType"
        '
        'UpdateMultiPropertiesDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.AttributeGrid)
        Me.Controls.Add(Me.TableLayout)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateMultiPropertiesDialog"
        Me.ShowInTaskbar = False
        Me.TableLayout.ResumeLayout(False)
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AttributeGrid As PropertyGridView
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
