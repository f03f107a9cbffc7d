<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.LV1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.dEnd = New System.Windows.Forms.ToolStripButton()
        Me.dScan = New System.Windows.Forms.ToolStripButton()
        Me.dOpen = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.SBP1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PB1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.dJournal = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.dSetting = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LV1
        '
        Me.LV1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.LV1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LV1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LV1.FullRowSelect = True
        Me.LV1.GridLines = True
        Me.LV1.HideSelection = False
        Me.LV1.Location = New System.Drawing.Point(0, 25)
        Me.LV1.Name = "LV1"
        Me.LV1.Size = New System.Drawing.Size(465, 108)
        Me.LV1.TabIndex = 3
        Me.LV1.UseCompatibleStateImageBehavior = False
        Me.LV1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "IPアドレス"
        Me.ColumnHeader1.Width = 120
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "機種"
        Me.ColumnHeader2.Width = 317
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.dEnd, Me.dScan, Me.dJournal, Me.ToolStripSeparator2, Me.ToolStripSeparator1, Me.dOpen, Me.dSetting})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(465, 25)
        Me.ToolStrip1.TabIndex = 4
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'dEnd
        '
        Me.dEnd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.dEnd.Image = CType(resources.GetObject("dEnd.Image"), System.Drawing.Image)
        Me.dEnd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dEnd.Name = "dEnd"
        Me.dEnd.Size = New System.Drawing.Size(23, 22)
        Me.dEnd.Text = "閉じる"
        '
        'dScan
        '
        Me.dScan.Image = CType(resources.GetObject("dScan.Image"), System.Drawing.Image)
        Me.dScan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dScan.Name = "dScan"
        Me.dScan.Size = New System.Drawing.Size(183, 22)
        Me.dScan.Text = "ネットワーク内のATEM Mini探索"
        '
        'dOpen
        '
        Me.dOpen.Image = CType(resources.GetObject("dOpen.Image"), System.Drawing.Image)
        Me.dOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dOpen.Name = "dOpen"
        Me.dOpen.Size = New System.Drawing.Size(136, 22)
        Me.dOpen.Text = "マクロ実行パネルを開く"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBP1, Me.PB1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 133)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(465, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'SBP1
        '
        Me.SBP1.Name = "SBP1"
        Me.SBP1.Size = New System.Drawing.Size(363, 17)
        Me.SBP1.Spring = True
        '
        'PB1
        '
        Me.PB1.Maximum = 256
        Me.PB1.Name = "PB1"
        Me.PB1.Size = New System.Drawing.Size(200, 16)
        Me.PB1.Step = 1
        '
        'dJournal
        '
        Me.dJournal.Image = CType(resources.GetObject("dJournal.Image"), System.Drawing.Image)
        Me.dJournal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dJournal.Name = "dJournal"
        Me.dJournal.Size = New System.Drawing.Size(75, 22)
        Me.dJournal.Text = "前回結果"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'dSetting
        '
        Me.dSetting.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.dSetting.Image = CType(resources.GetObject("dSetting.Image"), System.Drawing.Image)
        Me.dSetting.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.dSetting.Name = "dSetting"
        Me.dSetting.Size = New System.Drawing.Size(23, 22)
        Me.dSetting.Text = "設定"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 155)
        Me.Controls.Add(Me.LV1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ATEM Miniマクロ実行(ATEMMctrl)"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LV1 As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents dEnd As ToolStripButton
    Friend WithEvents dScan As ToolStripButton
    Friend WithEvents dOpen As ToolStripButton
    Friend WithEvents SBP1 As ToolStripStatusLabel
    Friend WithEvents Timer1 As Timer
    Friend WithEvents PB1 As ToolStripProgressBar
    Friend WithEvents dJournal As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents dSetting As ToolStripButton
End Class
