<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MortionForm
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
        Me.CloseButton = New System.Windows.Forms.Button
        Me.MortionListBox = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LoopCheckBox = New System.Windows.Forms.CheckBox
        Me.FilterCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(104, 397)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 17
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'MortionListBox
        '
        Me.MortionListBox.FormattingEnabled = True
        Me.MortionListBox.ItemHeight = 12
        Me.MortionListBox.Location = New System.Drawing.Point(12, 26)
        Me.MortionListBox.Name = "MortionListBox"
        Me.MortionListBox.Size = New System.Drawing.Size(178, 352)
        Me.MortionListBox.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 12)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "モーション"
        '
        'LoopCheckBox
        '
        Me.LoopCheckBox.AutoSize = True
        Me.LoopCheckBox.Location = New System.Drawing.Point(12, 406)
        Me.LoopCheckBox.Name = "LoopCheckBox"
        Me.LoopCheckBox.Size = New System.Drawing.Size(74, 16)
        Me.LoopCheckBox.TabIndex = 21
        Me.LoopCheckBox.Text = "常にループ"
        Me.LoopCheckBox.UseVisualStyleBackColor = True
        '
        'FilterCheckBox
        '
        Me.FilterCheckBox.AutoSize = True
        Me.FilterCheckBox.Checked = True
        Me.FilterCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FilterCheckBox.Location = New System.Drawing.Point(12, 384)
        Me.FilterCheckBox.Name = "FilterCheckBox"
        Me.FilterCheckBox.Size = New System.Drawing.Size(87, 16)
        Me.FilterCheckBox.TabIndex = 22
        Me.FilterCheckBox.Text = "名前ありのみ"
        Me.FilterCheckBox.UseVisualStyleBackColor = True
        '
        'MortionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(203, 432)
        Me.Controls.Add(Me.FilterCheckBox)
        Me.Controls.Add(Me.LoopCheckBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MortionListBox)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SendMortionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "モーション送信"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents MortionListBox As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LoopCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FilterCheckBox As System.Windows.Forms.CheckBox
End Class
