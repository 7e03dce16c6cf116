<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InventoryForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ItemCountLabel = New System.Windows.Forms.Label()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.FilenameComboBox = New System.Windows.Forms.ComboBox()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.Cat1ComboBox = New System.Windows.Forms.ComboBox()
        Me.Cat2ComboBox = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ItemListBox = New System.Windows.Forms.ListBox()
        Me.KeywordComboBox = New System.Windows.Forms.ComboBox()
        Me.FilterButton = New System.Windows.Forms.Button()
        Me.FindButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CountTextBox = New System.Windows.Forms.TextBox()
        Me.Add1Button = New System.Windows.Forms.Button()
        Me.FolderTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ItemCountLabel
        '
        Me.ItemCountLabel.AutoSize = True
        Me.ItemCountLabel.Location = New System.Drawing.Point(14, 490)
        Me.ItemCountLabel.Name = "ItemCountLabel"
        Me.ItemCountLabel.Size = New System.Drawing.Size(11, 12)
        Me.ItemCountLabel.TabIndex = 0
        Me.ItemCountLabel.Text = "#"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(85, 69)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(70, 23)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "保存"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'FilenameComboBox
        '
        Me.FilenameComboBox.FormattingEnabled = True
        Me.FilenameComboBox.Location = New System.Drawing.Point(9, 43)
        Me.FilenameComboBox.Name = "FilenameComboBox"
        Me.FilenameComboBox.Size = New System.Drawing.Size(255, 20)
        Me.FilenameComboBox.TabIndex = 2
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(161, 69)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(70, 23)
        Me.ClearButton.TabIndex = 3
        Me.ClearButton.Text = "クリア"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'LoadButton
        '
        Me.LoadButton.Location = New System.Drawing.Point(9, 69)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(70, 23)
        Me.LoadButton.TabIndex = 4
        Me.LoadButton.Text = "読み込み"
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(173, 506)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(99, 23)
        Me.CloseButton.TabIndex = 5
        Me.CloseButton.Text = "閉じる"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'Cat1ComboBox
        '
        Me.Cat1ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cat1ComboBox.FormattingEnabled = True
        Me.Cat1ComboBox.Location = New System.Drawing.Point(47, 115)
        Me.Cat1ComboBox.Name = "Cat1ComboBox"
        Me.Cat1ComboBox.Size = New System.Drawing.Size(225, 20)
        Me.Cat1ComboBox.TabIndex = 6
        '
        'Cat2ComboBox
        '
        Me.Cat2ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cat2ComboBox.FormattingEnabled = True
        Me.Cat2ComboBox.Location = New System.Drawing.Point(47, 140)
        Me.Cat2ComboBox.Name = "Cat2ComboBox"
        Me.Cat2ComboBox.Size = New System.Drawing.Size(225, 20)
        Me.Cat2ComboBox.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 118)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "種別"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 143)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "分類"
        '
        'ItemListBox
        '
        Me.ItemListBox.FormattingEnabled = True
        Me.ItemListBox.ItemHeight = 12
        Me.ItemListBox.Location = New System.Drawing.Point(14, 196)
        Me.ItemListBox.Name = "ItemListBox"
        Me.ItemListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ItemListBox.Size = New System.Drawing.Size(258, 244)
        Me.ItemListBox.TabIndex = 10
        '
        'KeywordComboBox
        '
        Me.KeywordComboBox.FormattingEnabled = True
        Me.KeywordComboBox.Location = New System.Drawing.Point(73, 169)
        Me.KeywordComboBox.Name = "KeywordComboBox"
        Me.KeywordComboBox.Size = New System.Drawing.Size(161, 20)
        Me.KeywordComboBox.TabIndex = 30
        '
        'FilterButton
        '
        Me.FilterButton.Location = New System.Drawing.Point(12, 167)
        Me.FilterButton.Name = "FilterButton"
        Me.FilterButton.Size = New System.Drawing.Size(55, 23)
        Me.FilterButton.TabIndex = 29
        Me.FilterButton.Text = "ﾌｨﾙﾀ"
        Me.FilterButton.UseVisualStyleBackColor = True
        '
        'FindButton
        '
        Me.FindButton.Location = New System.Drawing.Point(240, 167)
        Me.FindButton.Name = "FindButton"
        Me.FindButton.Size = New System.Drawing.Size(32, 23)
        Me.FindButton.TabIndex = 28
        Me.FindButton.Text = "▼"
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(104, 455)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(70, 23)
        Me.AddButton.TabIndex = 31
        Me.AddButton.Text = "追加"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.FolderTextBox)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.FilenameComboBox)
        Me.GroupBox1.Controls.Add(Me.SaveButton)
        Me.GroupBox1.Controls.Add(Me.LoadButton)
        Me.GroupBox1.Controls.Add(Me.ClearButton)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(270, 101)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "インベントリー"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 460)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "数量"
        '
        'CountTextBox
        '
        Me.CountTextBox.Location = New System.Drawing.Point(49, 457)
        Me.CountTextBox.MaxLength = 3
        Me.CountTextBox.Name = "CountTextBox"
        Me.CountTextBox.Size = New System.Drawing.Size(49, 19)
        Me.CountTextBox.TabIndex = 34
        '
        'Add1Button
        '
        Me.Add1Button.Location = New System.Drawing.Point(193, 455)
        Me.Add1Button.Name = "Add1Button"
        Me.Add1Button.Size = New System.Drawing.Size(79, 23)
        Me.Add1Button.TabIndex = 35
        Me.Add1Button.Text = "１つ追加"
        Me.Add1Button.UseVisualStyleBackColor = True
        '
        'FolderTextBox
        '
        Me.FolderTextBox.Location = New System.Drawing.Point(45, 17)
        Me.FolderTextBox.Name = "FolderTextBox"
        Me.FolderTextBox.ReadOnly = True
        Me.FolderTextBox.Size = New System.Drawing.Size(219, 19)
        Me.FolderTextBox.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 12)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "パス："
        '
        'InventoryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 541)
        Me.Controls.Add(Me.Add1Button)
        Me.Controls.Add(Me.CountTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.KeywordComboBox)
        Me.Controls.Add(Me.FilterButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.ItemListBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cat2ComboBox)
        Me.Controls.Add(Me.Cat1ComboBox)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ItemCountLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InventoryForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "インベントリー"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ItemCountLabel As System.Windows.Forms.Label
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents FilenameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents Cat1ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Cat2ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ItemListBox As System.Windows.Forms.ListBox
    Friend WithEvents KeywordComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FilterButton As System.Windows.Forms.Button
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CountTextBox As TextBox
    Friend WithEvents Add1Button As Button
    Friend WithEvents FolderTextBox As TextBox
    Friend WithEvents Label5 As Label
End Class
