<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WarehouseForm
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
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.Wh1ComboBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Wh2ComboBox = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Wh3ComboBox = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Wh4ComboBox = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.WHFolderfTextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(173, 151)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(86, 23)
        Me.OKButton.TabIndex = 16
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(265, 151)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 15
        Me.CloseButton.Text = "キャンセル"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'Wh1ComboBox
        '
        Me.Wh1ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Wh1ComboBox.FormattingEnabled = True
        Me.Wh1ComboBox.Location = New System.Drawing.Point(62, 31)
        Me.Wh1ComboBox.Name = "Wh1ComboBox"
        Me.Wh1ComboBox.Size = New System.Drawing.Size(223, 20)
        Me.Wh1ComboBox.TabIndex = 18
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 12)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "倉庫1"
        '
        'Wh2ComboBox
        '
        Me.Wh2ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Wh2ComboBox.FormattingEnabled = True
        Me.Wh2ComboBox.Location = New System.Drawing.Point(62, 57)
        Me.Wh2ComboBox.Name = "Wh2ComboBox"
        Me.Wh2ComboBox.Size = New System.Drawing.Size(223, 20)
        Me.Wh2ComboBox.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 12)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "倉庫2"
        '
        'Wh3ComboBox
        '
        Me.Wh3ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Wh3ComboBox.FormattingEnabled = True
        Me.Wh3ComboBox.Location = New System.Drawing.Point(62, 83)
        Me.Wh3ComboBox.Name = "Wh3ComboBox"
        Me.Wh3ComboBox.Size = New System.Drawing.Size(223, 20)
        Me.Wh3ComboBox.TabIndex = 22
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 12)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "倉庫3"
        '
        'Wh4ComboBox
        '
        Me.Wh4ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Wh4ComboBox.FormattingEnabled = True
        Me.Wh4ComboBox.Location = New System.Drawing.Point(62, 109)
        Me.Wh4ComboBox.Name = "Wh4ComboBox"
        Me.Wh4ComboBox.Size = New System.Drawing.Size(223, 20)
        Me.Wh4ComboBox.TabIndex = 24
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 12)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "倉庫4"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 12)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "パス："
        '
        'WHFolderfTextBox
        '
        Me.WHFolderfTextBox.Location = New System.Drawing.Point(62, 6)
        Me.WHFolderfTextBox.Name = "WHFolderfTextBox"
        Me.WHFolderfTextBox.ReadOnly = True
        Me.WHFolderfTextBox.Size = New System.Drawing.Size(289, 19)
        Me.WHFolderfTextBox.TabIndex = 26
        '
        'WarehouseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(377, 195)
        Me.Controls.Add(Me.WHFolderfTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Wh4ComboBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Wh3ComboBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Wh2ComboBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Wh1ComboBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "WarehouseForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "倉庫"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents Wh1ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Wh2ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Wh3ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Wh4ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents WHFolderfTextBox As System.Windows.Forms.TextBox
End Class
