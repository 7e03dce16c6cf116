<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MetamorForm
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
        Me.OKButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ParnerListBox = New System.Windows.Forms.ListBox
        Me.GroupComboBox = New System.Windows.Forms.ComboBox
        Me.MortionListBox = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(178, 300)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(86, 23)
        Me.OKButton.TabIndex = 3
        Me.OKButton.Text = "適用(&A)"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(270, 300)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ParnerListBox
        '
        Me.ParnerListBox.FormattingEnabled = True
        Me.ParnerListBox.ItemHeight = 12
        Me.ParnerListBox.Location = New System.Drawing.Point(12, 38)
        Me.ParnerListBox.Name = "ParnerListBox"
        Me.ParnerListBox.Size = New System.Drawing.Size(252, 244)
        Me.ParnerListBox.TabIndex = 1
        '
        'GroupComboBox
        '
        Me.GroupComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupComboBox.FormattingEnabled = True
        Me.GroupComboBox.Location = New System.Drawing.Point(12, 12)
        Me.GroupComboBox.Name = "GroupComboBox"
        Me.GroupComboBox.Size = New System.Drawing.Size(252, 20)
        Me.GroupComboBox.TabIndex = 0
        '
        'MortionListBox
        '
        Me.MortionListBox.FormattingEnabled = True
        Me.MortionListBox.ItemHeight = 12
        Me.MortionListBox.Location = New System.Drawing.Point(282, 38)
        Me.MortionListBox.Name = "MortionListBox"
        Me.MortionListBox.Size = New System.Drawing.Size(74, 244)
        Me.MortionListBox.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(280, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 12)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "モーション"
        '
        'MetamorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 335)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MortionListBox)
        Me.Controls.Add(Me.GroupComboBox)
        Me.Controls.Add(Me.ParnerListBox)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MetamorForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "メタモルフォーゼ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ParnerListBox As System.Windows.Forms.ListBox
    Friend WithEvents GroupComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents MortionListBox As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
