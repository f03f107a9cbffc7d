<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmIPSelect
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LB1 = New System.Windows.Forms.ListBox()
        Me.dOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(209, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "探索に使うIPアドレスを選択してください"
        '
        'LB1
        '
        Me.LB1.FormattingEnabled = True
        Me.LB1.ItemHeight = 12
        Me.LB1.Location = New System.Drawing.Point(12, 30)
        Me.LB1.Name = "LB1"
        Me.LB1.Size = New System.Drawing.Size(260, 88)
        Me.LB1.TabIndex = 1
        '
        'dOK
        '
        Me.dOK.Location = New System.Drawing.Point(197, 126)
        Me.dOK.Name = "dOK"
        Me.dOK.Size = New System.Drawing.Size(75, 23)
        Me.dOK.TabIndex = 2
        Me.dOK.Text = "決定"
        Me.dOK.UseVisualStyleBackColor = True
        '
        'frmIPSelect
        '
        Me.AcceptButton = Me.dOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 161)
        Me.Controls.Add(Me.dOK)
        Me.Controls.Add(Me.LB1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIPSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IPアドレス選択"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents LB1 As ListBox
    Friend WithEvents dOK As Button
End Class
