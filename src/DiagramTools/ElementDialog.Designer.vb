Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ElementDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ElementDialog))
        Me.TableLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.MainTab = New System.Windows.Forms.TabPage()
        Me.AliasBox = New System.Windows.Forms.TextBox()
        Me.AliasLabel = New System.Windows.Forms.Label()
        Me.IdBox = New System.Windows.Forms.TextBox()
        Me.IdLabel = New System.Windows.Forms.Label()
        Me.NotesBox = New System.Windows.Forms.TextBox()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.NameBox = New System.Windows.Forms.TextBox()
        Me.NotesLabel = New System.Windows.Forms.Label()
        Me.SubTab = New System.Windows.Forms.TabPage()
        Me.AttributeGrid = New PropertyGridView()
        Me.NameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayout.SuspendLayout()
        Me.MainTabs.SuspendLayout()
        Me.MainTab.SuspendLayout()
        Me.SubTab.SuspendLayout()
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
        'MainTabs
        '
        resources.ApplyResources(Me.MainTabs, "TabControlMain")
        Me.MainTabs.Controls.Add(Me.MainTab)
        Me.MainTabs.Controls.Add(Me.SubTab)
        Me.MainTabs.Name = "TabControlMain"
        Me.MainTabs.SelectedIndex = 0
        '
        'MainTab
        '
        resources.ApplyResources(Me.MainTab, "TabPageMain")
        Me.MainTab.Controls.Add(Me.AliasBox)
        Me.MainTab.Controls.Add(Me.AliasLabel)
        Me.MainTab.Controls.Add(Me.IdBox)
        Me.MainTab.Controls.Add(Me.IdLabel)
        Me.MainTab.Controls.Add(Me.NotesBox)
        Me.MainTab.Controls.Add(Me.NameLabel)
        Me.MainTab.Controls.Add(Me.NameBox)
        Me.MainTab.Controls.Add(Me.NotesLabel)
        Me.MainTab.Name = "TabPageMain"
        Me.MainTab.UseVisualStyleBackColor = True
        '
        'AliasBox
        '
        resources.ApplyResources(Me.AliasBox, "TextBoxAlias")
        Me.AliasBox.Name = "TextBoxAlias"
        '
        'AliasLabel
        '
        resources.ApplyResources(Me.AliasLabel, "Label4")
        Me.AliasLabel.Name = "Label4"
        '
        'IdBox
        '
        resources.ApplyResources(Me.IdBox, "TextBoxID")
        Me.IdBox.Name = "TextBoxID"
        '
        'IdLabel
        '
        resources.ApplyResources(Me.IdLabel, "Label3")
        Me.IdLabel.Name = "Label3"
        '
        'NotesBox
        '
        Me.NotesBox.AcceptsReturn = True
        resources.ApplyResources(Me.NotesBox, "TextBoxNotes")
        Me.NotesBox.Name = "TextBoxNotes"
        '
        'NameLabel
        '
        resources.ApplyResources(Me.NameLabel, "Label2")
        Me.NameLabel.Name = "Label2"
        '
        'NameBox
        '
        resources.ApplyResources(Me.NameBox, "TextBoxName")
        Me.NameBox.Name = "TextBoxName"
        '
        'NotesLabel
        '
        resources.ApplyResources(Me.NotesLabel, "Label1")
        Me.NotesLabel.Name = "Label1"
        '
        'SubTab
        '
        resources.ApplyResources(Me.SubTab, "TabPageSub")
        Me.SubTab.Controls.Add(Me.AttributeGrid)
        Me.SubTab.Name = "TabPageSub"
        Me.SubTab.UseVisualStyleBackColor = True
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
        'ElementDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.MainTabs)
        Me.Controls.Add(Me.TableLayout)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ElementDialog"
        Me.ShowInTaskbar = False
        Me.TableLayout.ResumeLayout(False)
        Me.MainTabs.ResumeLayout(False)
        Me.MainTab.ResumeLayout(False)
        Me.MainTab.PerformLayout()
        Me.SubTab.ResumeLayout(False)
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents MainTab As System.Windows.Forms.TabPage
    Friend WithEvents IdBox As System.Windows.Forms.TextBox
    Friend WithEvents IdLabel As System.Windows.Forms.Label
    Friend WithEvents NotesBox As System.Windows.Forms.TextBox
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents NameBox As System.Windows.Forms.TextBox
    Friend WithEvents NotesLabel As System.Windows.Forms.Label
    Friend WithEvents SubTab As System.Windows.Forms.TabPage
    Friend WithEvents AttributeGrid As PropertyGridView
    Friend WithEvents NameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AliasBox As TextBox
    Friend WithEvents AliasLabel As Label
End Class
End Namespace
