Namespace DiagramTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RequirementDialog
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RequirementDialog))
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ReferenceButton = New System.Windows.Forms.Button()
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        Me.TabPageMain = New System.Windows.Forms.TabPage()
        Me.AliasTextBox = New System.Windows.Forms.TextBox()
        Me.AliasLabel = New System.Windows.Forms.Label()
        Me.TypeComboBox = New System.Windows.Forms.ComboBox()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.IdTextBox = New System.Windows.Forms.TextBox()
        Me.IdLabel = New System.Windows.Forms.Label()
        Me.NotesTextBox = New System.Windows.Forms.TextBox()
        Me.NotesLabel = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.TabPageSub = New System.Windows.Forms.TabPage()
        Me.AttributeGrid = New PropertyGridView()
        Me.DataNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataTypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TableLayoutPanelMain.SuspendLayout()
        Me.TabControlMain.SuspendLayout()
        Me.TabPageMain.SuspendLayout()
        Me.TabPageSub.SuspendLayout()
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanelMain, "TableLayoutPanel1")
        Me.TableLayoutPanelMain.Controls.Add(Me.OkButton, 0, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.CancelButton, 1, 0)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanel1"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OkButton, "OK_Button")
        Me.OkButton.Name = "OK_Button"
        '
        'Cancel_Button
        '
        resources.ApplyResources(Me.CancelButton, "Cancel_Button")
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Name = "Cancel_Button"
        '
        'ButtonReference
        '
        resources.ApplyResources(Me.ReferenceButton, "ButtonReference")
        Me.ReferenceButton.Name = "ButtonReference"
        Me.ReferenceButton.UseVisualStyleBackColor = True
        '
        'TabControlMain
        '
        resources.ApplyResources(Me.TabControlMain, "TabControlMain")
        Me.TabControlMain.Controls.Add(Me.TabPageMain)
        Me.TabControlMain.Controls.Add(Me.TabPageSub)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.SelectedIndex = 0
        '
        'TabPageMain
        '
        Me.TabPageMain.Controls.Add(Me.AliasTextBox)
        Me.TabPageMain.Controls.Add(Me.AliasLabel)
        Me.TabPageMain.Controls.Add(Me.TypeComboBox)
        Me.TabPageMain.Controls.Add(Me.TypeLabel)
        Me.TabPageMain.Controls.Add(Me.IdTextBox)
        Me.TabPageMain.Controls.Add(Me.IdLabel)
        Me.TabPageMain.Controls.Add(Me.NotesTextBox)
        Me.TabPageMain.Controls.Add(Me.NotesLabel)
        Me.TabPageMain.Controls.Add(Me.NameTextBox)
        Me.TabPageMain.Controls.Add(Me.NameLabel)
        resources.ApplyResources(Me.TabPageMain, "TabPageMain")
        Me.TabPageMain.Name = "TabPageMain"
        Me.TabPageMain.UseVisualStyleBackColor = True
        '
        'TextBoxAlias
        '
        resources.ApplyResources(Me.AliasTextBox, "TextBoxAlias")
        Me.AliasTextBox.Name = "TextBoxAlias"
        '
        'Label4
        '
        resources.ApplyResources(Me.AliasLabel, "Label4")
        Me.AliasLabel.Name = "Label4"
        '
        'ComboBoxType
        '
        resources.ApplyResources(Me.TypeComboBox, "ComboBoxType")
        Me.TypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox.FormattingEnabled = True
        Me.TypeComboBox.Name = "ComboBoxType"
        '
        'Label5
        '
        resources.ApplyResources(Me.TypeLabel, "Label5")
        Me.TypeLabel.Name = "Label5"
        '
        'TextBoxID
        '
        resources.ApplyResources(Me.IdTextBox, "TextBoxID")
        Me.IdTextBox.Name = "TextBoxID"
        '
        'Label3
        '
        resources.ApplyResources(Me.IdLabel, "Label3")
        Me.IdLabel.Name = "Label3"
        '
        'TextBoxNotes
        '
        Me.NotesTextBox.AcceptsReturn = True
        resources.ApplyResources(Me.NotesTextBox, "TextBoxNotes")
        Me.NotesTextBox.Name = "TextBoxNotes"
        '
        'Label2
        '
        resources.ApplyResources(Me.NotesLabel, "Label2")
        Me.NotesLabel.Name = "Label2"
        '
        'TextBoxName
        '
        resources.ApplyResources(Me.NameTextBox, "TextBoxName")
        Me.NameTextBox.Name = "TextBoxName"
        '
        'Label1
        '
        resources.ApplyResources(Me.NameLabel, "Label1")
        Me.NameLabel.Name = "Label1"
        '
        'TabPageSub
        '
        Me.TabPageSub.Controls.Add(Me.AttributeGrid)
        resources.ApplyResources(Me.TabPageSub, "TabPageSub")
        Me.TabPageSub.Name = "TabPageSub"
        Me.TabPageSub.UseVisualStyleBackColor = True
        '
        'DataGridViewAttribute
        '
        Me.AttributeGrid.AllowUserToAddRows = False
        Me.AttributeGrid.AllowUserToDeleteRows = False
        Me.AttributeGrid.AllowUserToResizeRows = False
        Me.AttributeGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AttributeGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AttributeGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataNameColumn, Me.DataValueColumn, Me.DataTypeColumn})
        resources.ApplyResources(Me.AttributeGrid, "DataGridViewAttribute")
        Me.AttributeGrid.Name = "DataGridViewAttribute"
        Me.AttributeGrid.RowHeadersVisible = False
        Me.AttributeGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.AttributeGrid.RowTemplate.Height = 21
        '
        'DataName
        '
        Me.DataNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataNameColumn.FillWeight = 20.0!
        Me.DataNameColumn.Frozen = True
        resources.ApplyResources(Me.DataNameColumn, "DataName")
        Me.DataNameColumn.Name = "DataName"
        Me.DataNameColumn.ReadOnly = True
        Me.DataNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataValue
        '
        Me.DataValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataValueColumn.FillWeight = 195.4397!
        resources.ApplyResources(Me.DataValueColumn, "DataValue")
        Me.DataValueColumn.Name = "DataValue"
        Me.DataValueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataType
        '
        Me.DataTypeColumn.FillWeight = 104.5603!
        resources.ApplyResources(Me.DataTypeColumn, "DataType")
        Me.DataTypeColumn.Name = "DataType"
        '
        'RequirementDialog
        '
        Me.AcceptButton = Me.OkButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.TabControlMain)
        Me.Controls.Add(Me.ReferenceButton)
        Me.Controls.Add(Me.TableLayoutPanelMain)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RequirementDialog"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.TabControlMain.ResumeLayout(False)
        Me.TabPageMain.ResumeLayout(False)
        Me.TabPageMain.PerformLayout()
        Me.TabPageSub.ResumeLayout(False)
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanelMain As TableLayoutPanel
    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents ReferenceButton As Button
    Friend WithEvents TabControlMain As TabControl
    Friend WithEvents TabPageMain As TabPage
    Friend WithEvents TabPageSub As TabPage
    Friend WithEvents AttributeGrid As PropertyGridView
    Friend WithEvents TypeComboBox As ComboBox
    Friend WithEvents TypeLabel As Label
    Friend WithEvents IdTextBox As TextBox
    Friend WithEvents IdLabel As Label
    Friend WithEvents NotesTextBox As TextBox
    Friend WithEvents NotesLabel As Label
    Friend WithEvents NameTextBox As TextBox
    Friend WithEvents NameLabel As Label
    Friend WithEvents DataNameColumn As DataGridViewTextBoxColumn
    Friend WithEvents DataValueColumn As DataGridViewTextBoxColumn
    Friend WithEvents DataTypeColumn As DataGridViewTextBoxColumn
    Friend WithEvents AliasTextBox As TextBox
    Friend WithEvents AliasLabel As Label
End Class
End Namespace
