<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MapForm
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

    'メモ: 以降のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.MapListBox = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LocationListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.MapSizeLabel = New System.Windows.Forms.Label()
        Me.FindButton = New System.Windows.Forms.Button()
        Me.FilterButton = New System.Windows.Forms.Button()
        Me.KeywordComboBox = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(141, 433)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(86, 23)
        Me.OKButton.TabIndex = 18
        Me.OKButton.Text = "適用(&A)"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Location = New System.Drawing.Point(233, 433)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(86, 23)
        Me.CloseButton.TabIndex = 17
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'MapListBox
        '
        Me.MapListBox.FormattingEnabled = True
        Me.MapListBox.ItemHeight = 12
        Me.MapListBox.Location = New System.Drawing.Point(12, 62)
        Me.MapListBox.Name = "MapListBox"
        Me.MapListBox.Size = New System.Drawing.Size(307, 148)
        Me.MapListBox.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 12)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "マップ"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 223)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "座標"
        '
        'LocationListView
        '
        Me.LocationListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.LocationListView.FullRowSelect = True
        Me.LocationListView.HideSelection = False
        Me.LocationListView.Location = New System.Drawing.Point(12, 240)
        Me.LocationListView.MultiSelect = False
        Me.LocationListView.Name = "LocationListView"
        Me.LocationListView.Size = New System.Drawing.Size(307, 181)
        Me.LocationListView.TabIndex = 22
        Me.LocationListView.UseCompatibleStateImageBehavior = False
        Me.LocationListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "No."
        Me.ColumnHeader1.Width = 40
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "ID"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Name"
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "X"
        Me.ColumnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader4.Width = 40
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Y"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader5.Width = 40
        '
        'MapSizeLabel
        '
        Me.MapSizeLabel.AutoSize = True
        Me.MapSizeLabel.Location = New System.Drawing.Point(104, 223)
        Me.MapSizeLabel.Name = "MapSizeLabel"
        Me.MapSizeLabel.Size = New System.Drawing.Size(40, 12)
        Me.MapSizeLabel.TabIndex = 23
        Me.MapSizeLabel.Text = "サイズ："
        Me.MapSizeLabel.Visible = False
        '
        'FindButton
        '
        Me.FindButton.Location = New System.Drawing.Point(262, 28)
        Me.FindButton.Name = "FindButton"
        Me.FindButton.Size = New System.Drawing.Size(32, 23)
        Me.FindButton.TabIndex = 25
        Me.FindButton.Text = "▼"
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'FilterButton
        '
        Me.FilterButton.Location = New System.Drawing.Point(12, 28)
        Me.FilterButton.Name = "FilterButton"
        Me.FilterButton.Size = New System.Drawing.Size(55, 23)
        Me.FilterButton.TabIndex = 26
        Me.FilterButton.Text = "ﾌｨﾙﾀ"
        Me.FilterButton.UseVisualStyleBackColor = True
        '
        'KeywordComboBox
        '
        Me.KeywordComboBox.FormattingEnabled = True
        Me.KeywordComboBox.Location = New System.Drawing.Point(73, 30)
        Me.KeywordComboBox.Name = "KeywordComboBox"
        Me.KeywordComboBox.Size = New System.Drawing.Size(183, 20)
        Me.KeywordComboBox.TabIndex = 27
        '
        'MapForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 468)
        Me.Controls.Add(Me.KeywordComboBox)
        Me.Controls.Add(Me.FilterButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.MapSizeLabel)
        Me.Controls.Add(Me.LocationListView)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MapListBox)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MapForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "マップ移動"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents MapListBox As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LocationListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MapSizeLabel As System.Windows.Forms.Label
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents FilterButton As System.Windows.Forms.Button
    Friend WithEvents KeywordComboBox As System.Windows.Forms.ComboBox
End Class
