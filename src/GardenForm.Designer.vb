<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GardenForm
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FilenameComboBox = New System.Windows.Forms.ComboBox
        Me.LoadButton = New System.Windows.Forms.Button
        Me.SaveButton = New System.Windows.Forms.Button
        Me.HistoryListBox = New System.Windows.Forms.ListBox
        Me.UndoButton = New System.Windows.Forms.Button
        Me.RedoButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.FolderTextBox = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'FilenameComboBox
        '
        Me.FilenameComboBox.FormattingEnabled = True
        Me.FilenameComboBox.Location = New System.Drawing.Point(12, 43)
        Me.FilenameComboBox.Name = "FilenameComboBox"
        Me.FilenameComboBox.Size = New System.Drawing.Size(211, 20)
        Me.FilenameComboBox.TabIndex = 0
        '
        'LoadButton
        '
        Me.LoadButton.Location = New System.Drawing.Point(227, 41)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(75, 23)
        Me.LoadButton.TabIndex = 1
        Me.LoadButton.Text = "読み込み"
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(308, 41)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "保存"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'HistoryListBox
        '
        Me.HistoryListBox.FormattingEnabled = True
        Me.HistoryListBox.ItemHeight = 12
        Me.HistoryListBox.Location = New System.Drawing.Point(12, 241)
        Me.HistoryListBox.Name = "HistoryListBox"
        Me.HistoryListBox.Size = New System.Drawing.Size(290, 124)
        Me.HistoryListBox.TabIndex = 6
        Me.HistoryListBox.Visible = False
        '
        'UndoButton
        '
        Me.UndoButton.Location = New System.Drawing.Point(308, 256)
        Me.UndoButton.Name = "UndoButton"
        Me.UndoButton.Size = New System.Drawing.Size(75, 23)
        Me.UndoButton.TabIndex = 7
        Me.UndoButton.Text = "元に戻す"
        Me.UndoButton.UseVisualStyleBackColor = True
        Me.UndoButton.Visible = False
        '
        'RedoButton
        '
        Me.RedoButton.Location = New System.Drawing.Point(308, 299)
        Me.RedoButton.Name = "RedoButton"
        Me.RedoButton.Size = New System.Drawing.Size(75, 23)
        Me.RedoButton.TabIndex = 8
        Me.RedoButton.Text = "再実行"
        Me.RedoButton.UseVisualStyleBackColor = True
        Me.RedoButton.Visible = False
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(297, 79)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 3
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 225)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 12)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "履歴"
        Me.Label4.Visible = False
        '
        'FolderTextBox
        '
        Me.FolderTextBox.Location = New System.Drawing.Point(62, 6)
        Me.FolderTextBox.Name = "FolderTextBox"
        Me.FolderTextBox.ReadOnly = True
        Me.FolderTextBox.Size = New System.Drawing.Size(321, 19)
        Me.FolderTextBox.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 12)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "パス："
        '
        'GardenForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 120)
        Me.Controls.Add(Me.HistoryListBox)
        Me.Controls.Add(Me.FolderTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.RedoButton)
        Me.Controls.Add(Me.UndoButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.LoadButton)
        Me.Controls.Add(Me.FilenameComboBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GardenForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "飛空庭"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilenameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents HistoryListBox As System.Windows.Forms.ListBox
    Friend WithEvents UndoButton As System.Windows.Forms.Button
    Friend WithEvents RedoButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents FolderTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
