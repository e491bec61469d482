<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm集計明細
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl集計中 = New System.Windows.Forms.Label
        Me.btn中止 = New System.Windows.Forms.Button
        Me.bgw集計 = New System.ComponentModel.BackgroundWorker
        Me.SuspendLayout()
        '
        'lbl集計中
        '
        Me.lbl集計中.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold)
        Me.lbl集計中.Location = New System.Drawing.Point(12, 14)
        Me.lbl集計中.Name = "lbl集計中"
        Me.lbl集計中.Size = New System.Drawing.Size(236, 30)
        Me.lbl集計中.Text = "集計中"
        Me.lbl集計中.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn中止
        '
        Me.btn中止.Location = New System.Drawing.Point(80, 56)
        Me.btn中止.Name = "btn中止"
        Me.btn中止.Size = New System.Drawing.Size(100, 30)
        Me.btn中止.TabIndex = 0
        Me.btn中止.Text = "F3 中止"
        Me.btn中止.UseVisualStyleBackColor = True
        '
        'Frm集計明細
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl集計中)
        Me.Controls.Add(Me.btn中止)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm集計明細"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "集計明細"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl集計中 As System.Windows.Forms.Label
    Friend WithEvents btn中止 As System.Windows.Forms.Button
    Friend WithEvents bgw集計 As System.ComponentModel.BackgroundWorker

End Class
