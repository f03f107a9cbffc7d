<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
    Me.WV1 = New Microsoft.Web.WebView2.WinForms.WebView2()
    CType(Me.WV1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'WV1
    '
    Me.WV1.AllowExternalDrop = True
    Me.WV1.CreationProperties = Nothing
    Me.WV1.DefaultBackgroundColor = System.Drawing.Color.White
    Me.WV1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.WV1.Location = New System.Drawing.Point(0, 0)
    Me.WV1.Name = "WV1"
    Me.WV1.Size = New System.Drawing.Size(534, 985)
    Me.WV1.TabIndex = 2
    Me.WV1.ZoomFactor = 1.0R
    '
    'Form2
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(534, 985)
    Me.Controls.Add(Me.WV1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.Name = "Form2"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "ATEMMctrl"
    CType(Me.WV1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents WV1 As Microsoft.Web.WebView2.WinForms.WebView2
End Class
