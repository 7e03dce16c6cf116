<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CharaEditForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SelChara1Label = New System.Windows.Forms.Label()
        Me.SelChara2Label = New System.Windows.Forms.Label()
        Me.SelChara3Label = New System.Windows.Forms.Label()
        Me.SelChara4Label = New System.Windows.Forms.Label()
        Me.ImpButton = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SexTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.RaceTextBox = New System.Windows.Forms.TextBox()
        Me.FaceTextBox = New System.Windows.Forms.TextBox()
        Me.EyeColorTextBox = New System.Windows.Forms.TextBox()
        Me.HairTextBox = New System.Windows.Forms.TextBox()
        Me.HairColorTextBox = New System.Windows.Forms.TextBox()
        Me.WigTextBox = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ex1TextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Ex3TextBox = New System.Windows.Forms.TextBox()
        Me.Ex2TextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.NameCheckBox = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "名前"
        '
        'NameTextBox
        '
        Me.NameTextBox.Location = New System.Drawing.Point(57, 44)
        Me.NameTextBox.Name = "NameTextBox"
        Me.NameTextBox.Size = New System.Drawing.Size(165, 19)
        Me.NameTextBox.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 122)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "顔"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 222)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "目の色"
        Me.Label3.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 172)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 12)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "髪の色"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 147)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(17, 12)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "髪"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 197)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 12)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "付髪"
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(156, 275)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 13
        Me.CloseButton.Text = "キャンセル"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(61, 275)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(86, 23)
        Me.OKButton.TabIndex = 14
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'SelChara1Label
        '
        Me.SelChara1Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelChara1Label.Location = New System.Drawing.Point(12, 9)
        Me.SelChara1Label.Name = "SelChara1Label"
        Me.SelChara1Label.Size = New System.Drawing.Size(43, 21)
        Me.SelChara1Label.TabIndex = 15
        Me.SelChara1Label.Text = "1"
        Me.SelChara1Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SelChara2Label
        '
        Me.SelChara2Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelChara2Label.Location = New System.Drawing.Point(61, 9)
        Me.SelChara2Label.Name = "SelChara2Label"
        Me.SelChara2Label.Size = New System.Drawing.Size(43, 21)
        Me.SelChara2Label.TabIndex = 16
        Me.SelChara2Label.Text = "2"
        Me.SelChara2Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SelChara3Label
        '
        Me.SelChara3Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelChara3Label.Location = New System.Drawing.Point(110, 9)
        Me.SelChara3Label.Name = "SelChara3Label"
        Me.SelChara3Label.Size = New System.Drawing.Size(43, 21)
        Me.SelChara3Label.TabIndex = 17
        Me.SelChara3Label.Text = "3"
        Me.SelChara3Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SelChara4Label
        '
        Me.SelChara4Label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelChara4Label.Location = New System.Drawing.Point(159, 9)
        Me.SelChara4Label.Name = "SelChara4Label"
        Me.SelChara4Label.Size = New System.Drawing.Size(43, 21)
        Me.SelChara4Label.TabIndex = 18
        Me.SelChara4Label.Text = "4"
        Me.SelChara4Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ImpButton
        '
        Me.ImpButton.Location = New System.Drawing.Point(133, 197)
        Me.ImpButton.Name = "ImpButton"
        Me.ImpButton.Size = New System.Drawing.Size(96, 24)
        Me.ImpButton.TabIndex = 19
        Me.ImpButton.Text = "インポート"
        Me.ImpButton.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 12)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "性別"
        '
        'SexTextBox
        '
        Me.SexTextBox.Location = New System.Drawing.Point(57, 69)
        Me.SexTextBox.Name = "SexTextBox"
        Me.SexTextBox.Size = New System.Drawing.Size(51, 19)
        Me.SexTextBox.TabIndex = 22
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 97)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 12)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "種族"
        '
        'RaceTextBox
        '
        Me.RaceTextBox.Location = New System.Drawing.Point(57, 94)
        Me.RaceTextBox.Name = "RaceTextBox"
        Me.RaceTextBox.Size = New System.Drawing.Size(51, 19)
        Me.RaceTextBox.TabIndex = 24
        '
        'FaceTextBox
        '
        Me.FaceTextBox.Location = New System.Drawing.Point(57, 119)
        Me.FaceTextBox.Name = "FaceTextBox"
        Me.FaceTextBox.Size = New System.Drawing.Size(51, 19)
        Me.FaceTextBox.TabIndex = 25
        '
        'EyeColorTextBox
        '
        Me.EyeColorTextBox.Location = New System.Drawing.Point(57, 219)
        Me.EyeColorTextBox.Name = "EyeColorTextBox"
        Me.EyeColorTextBox.Size = New System.Drawing.Size(51, 19)
        Me.EyeColorTextBox.TabIndex = 26
        Me.EyeColorTextBox.Visible = False
        '
        'HairTextBox
        '
        Me.HairTextBox.Location = New System.Drawing.Point(57, 144)
        Me.HairTextBox.Name = "HairTextBox"
        Me.HairTextBox.Size = New System.Drawing.Size(51, 19)
        Me.HairTextBox.TabIndex = 27
        '
        'HairColorTextBox
        '
        Me.HairColorTextBox.Location = New System.Drawing.Point(57, 169)
        Me.HairColorTextBox.Name = "HairColorTextBox"
        Me.HairColorTextBox.Size = New System.Drawing.Size(51, 19)
        Me.HairColorTextBox.TabIndex = 28
        '
        'WigTextBox
        '
        Me.WigTextBox.Location = New System.Drawing.Point(57, 194)
        Me.WigTextBox.Name = "WigTextBox"
        Me.WigTextBox.Size = New System.Drawing.Size(51, 19)
        Me.WigTextBox.TabIndex = 29
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ex1TextBox)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Ex3TextBox)
        Me.GroupBox1.Controls.Add(Me.Ex2TextBox)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(126, 71)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(113, 103)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "転生特典"
        '
        'Ex1TextBox
        '
        Me.Ex1TextBox.Location = New System.Drawing.Point(50, 23)
        Me.Ex1TextBox.Name = "Ex1TextBox"
        Me.Ex1TextBox.Size = New System.Drawing.Size(51, 19)
        Me.Ex1TextBox.TabIndex = 36
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(5, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(29, 12)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "特典"
        '
        'Ex3TextBox
        '
        Me.Ex3TextBox.Location = New System.Drawing.Point(50, 73)
        Me.Ex3TextBox.Name = "Ex3TextBox"
        Me.Ex3TextBox.Size = New System.Drawing.Size(51, 19)
        Me.Ex3TextBox.TabIndex = 34
        '
        'Ex2TextBox
        '
        Me.Ex2TextBox.Location = New System.Drawing.Point(50, 48)
        Me.Ex2TextBox.Name = "Ex2TextBox"
        Me.Ex2TextBox.Size = New System.Drawing.Size(51, 19)
        Me.Ex2TextBox.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(5, 76)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(39, 12)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "翼の色"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(5, 51)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(17, 12)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "翼"
        '
        'NameCheckBox
        '
        Me.NameCheckBox.AutoSize = True
        Me.NameCheckBox.Checked = True
        Me.NameCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NameCheckBox.Location = New System.Drawing.Point(133, 227)
        Me.NameCheckBox.Name = "NameCheckBox"
        Me.NameCheckBox.Size = New System.Drawing.Size(118, 16)
        Me.NameCheckBox.TabIndex = 31
        Me.NameCheckBox.Text = "名前を取り込まない"
        Me.NameCheckBox.UseVisualStyleBackColor = True
        '
        'CharaEditForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(254, 310)
        Me.Controls.Add(Me.NameCheckBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.WigTextBox)
        Me.Controls.Add(Me.HairColorTextBox)
        Me.Controls.Add(Me.HairTextBox)
        Me.Controls.Add(Me.EyeColorTextBox)
        Me.Controls.Add(Me.FaceTextBox)
        Me.Controls.Add(Me.RaceTextBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.SexTextBox)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ImpButton)
        Me.Controls.Add(Me.SelChara4Label)
        Me.Controls.Add(Me.SelChara3Label)
        Me.Controls.Add(Me.SelChara2Label)
        Me.Controls.Add(Me.SelChara1Label)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CharaEditForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "キャラクター編集"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents SelChara1Label As System.Windows.Forms.Label
    Friend WithEvents SelChara2Label As System.Windows.Forms.Label
    Friend WithEvents SelChara3Label As System.Windows.Forms.Label
    Friend WithEvents SelChara4Label As System.Windows.Forms.Label
    Friend WithEvents ImpButton As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents SexTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents RaceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FaceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EyeColorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HairTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HairColorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents WigTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Ex1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Ex3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Ex2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents NameCheckBox As System.Windows.Forms.CheckBox
End Class
