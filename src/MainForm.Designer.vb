<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StartButton = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.EcoDresserMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.編集EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.キャラクターCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrefToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.セッションToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendMortionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WarehouseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MetamorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InventoryMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ヘルプHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionInfoMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MapTextBox = New System.Windows.Forms.TextBox()
        Me.GLocTextBox = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.AccNameComboBox = New System.Windows.Forms.ComboBox()
        Me.FlyGardenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Location = New System.Drawing.Point(189, 139)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(115, 23)
        Me.StartButton.TabIndex = 1
        Me.StartButton.Text = "ECO起動"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.編集EToolStripMenuItem, Me.セッションToolStripMenuItem, Me.ヘルプHToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(316, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.toolStripSeparator2, Me.EcoDresserMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(70, 20)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.NewToolStripMenuItem.Text = "新規作成(&N)"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(188, 6)
        '
        'EcoDresserMenuItem
        '
        Me.EcoDresserMenuItem.Name = "EcoDresserMenuItem"
        Me.EcoDresserMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.EcoDresserMenuItem.Text = "EcoDresserを起動(&D)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(188, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ExitToolStripMenuItem.Text = "終了(&X)"
        '
        '編集EToolStripMenuItem
        '
        Me.編集EToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.キャラクターCToolStripMenuItem, Me.ToolStripMenuItem1, Me.PrefToolStripMenuItem})
        Me.編集EToolStripMenuItem.Name = "編集EToolStripMenuItem"
        Me.編集EToolStripMenuItem.Size = New System.Drawing.Size(60, 20)
        Me.編集EToolStripMenuItem.Text = "編集(&E)"
        '
        'キャラクターCToolStripMenuItem
        '
        Me.キャラクターCToolStripMenuItem.Name = "キャラクターCToolStripMenuItem"
        Me.キャラクターCToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.キャラクターCToolStripMenuItem.Text = "キャラクター(&C)"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(141, 6)
        '
        'PrefToolStripMenuItem
        '
        Me.PrefToolStripMenuItem.Name = "PrefToolStripMenuItem"
        Me.PrefToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PrefToolStripMenuItem.Text = "設定(&P)"
        '
        'セッションToolStripMenuItem
        '
        Me.セッションToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SendMortionToolStripMenuItem, Me.WarehouseToolStripMenuItem, Me.MoveMapToolStripMenuItem, Me.MetamorToolStripMenuItem, Me.InventoryMenuItem, Me.FlyGardenMenuItem})
        Me.セッションToolStripMenuItem.Name = "セッションToolStripMenuItem"
        Me.セッションToolStripMenuItem.Size = New System.Drawing.Size(79, 20)
        Me.セッションToolStripMenuItem.Text = "セッション(&S)"
        '
        'SendMortionToolStripMenuItem
        '
        Me.SendMortionToolStripMenuItem.Name = "SendMortionToolStripMenuItem"
        Me.SendMortionToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.SendMortionToolStripMenuItem.Text = "モーション送信(&S)"
        '
        'WarehouseToolStripMenuItem
        '
        Me.WarehouseToolStripMenuItem.Name = "WarehouseToolStripMenuItem"
        Me.WarehouseToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.WarehouseToolStripMenuItem.Text = "倉庫(&W)"
        '
        'MoveMapToolStripMenuItem
        '
        Me.MoveMapToolStripMenuItem.Name = "MoveMapToolStripMenuItem"
        Me.MoveMapToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.MoveMapToolStripMenuItem.Text = "マップ移動(&M)"
        '
        'MetamorToolStripMenuItem
        '
        Me.MetamorToolStripMenuItem.Name = "MetamorToolStripMenuItem"
        Me.MetamorToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.MetamorToolStripMenuItem.Text = "メタモルフォーゼ(&P)"
        '
        'InventoryMenuItem
        '
        Me.InventoryMenuItem.Name = "InventoryMenuItem"
        Me.InventoryMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.InventoryMenuItem.Text = "インベントリー(&I)"
        '
        'ヘルプHToolStripMenuItem
        '
        Me.ヘルプHToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionInfoMenuItem})
        Me.ヘルプHToolStripMenuItem.Name = "ヘルプHToolStripMenuItem"
        Me.ヘルプHToolStripMenuItem.Size = New System.Drawing.Size(67, 20)
        Me.ヘルプHToolStripMenuItem.Text = "ヘルプ(&H)"
        '
        'VersionInfoMenuItem
        '
        Me.VersionInfoMenuItem.Name = "VersionInfoMenuItem"
        Me.VersionInfoMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.VersionInfoMenuItem.Text = "バージョン情報(&A)..."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "アカウント"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "位置"
        '
        'MapTextBox
        '
        Me.MapTextBox.Location = New System.Drawing.Point(67, 66)
        Me.MapTextBox.Name = "MapTextBox"
        Me.MapTextBox.ReadOnly = True
        Me.MapTextBox.Size = New System.Drawing.Size(213, 19)
        Me.MapTextBox.TabIndex = 6
        '
        'GLocTextBox
        '
        Me.GLocTextBox.Location = New System.Drawing.Point(67, 91)
        Me.GLocTextBox.Name = "GLocTextBox"
        Me.GLocTextBox.ReadOnly = True
        Me.GLocTextBox.Size = New System.Drawing.Size(213, 19)
        Me.GLocTextBox.TabIndex = 7
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'AccNameComboBox
        '
        Me.AccNameComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AccNameComboBox.FormattingEnabled = True
        Me.AccNameComboBox.Location = New System.Drawing.Point(67, 34)
        Me.AccNameComboBox.Name = "AccNameComboBox"
        Me.AccNameComboBox.Size = New System.Drawing.Size(213, 20)
        Me.AccNameComboBox.TabIndex = 8
        '
        'FlyGardenMenuItem
        '
        Me.FlyGardenMenuItem.Name = "FlyGardenMenuItem"
        Me.FlyGardenMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.FlyGardenMenuItem.Text = "飛空庭(&F)"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(316, 174)
        Me.Controls.Add(Me.AccNameComboBox)
        Me.Controls.Add(Me.GLocTextBox)
        Me.Controls.Add(Me.MapTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "EcoDresserver"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ファイルFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 編集EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ヘルプHToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VersionInfoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrefToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents キャラクターCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MapTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GLocTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents セッションToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendMortionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WarehouseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MetamorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EcoDresserMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AccNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents InventoryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FlyGardenMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
