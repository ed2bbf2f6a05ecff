Partial Class frmBelrinexFontOnlyDlg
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents lstFont As System.Windows.Forms.ListBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstSize As System.Windows.Forms.ListBox
    Friend WithEvents lblPreview As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstFont = New System.Windows.Forms.ListBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstSize = New System.Windows.Forms.ListBox
        Me.lblPreview = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lstFont
        '
        Me.lstFont.ItemHeight = 15
        Me.lstFont.Location = New System.Drawing.Point(8, 8)
        Me.lstFont.Name = "lstFont"
        Me.lstFont.ScrollAlwaysVisible = True
        Me.lstFont.Size = New System.Drawing.Size(328, 184)
        Me.lstFont.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOK.Location = New System.Drawing.Point(144, 232)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(248, 232)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        '
        'lstSize
        '
        Me.lstSize.ItemHeight = 15
        Me.lstSize.Location = New System.Drawing.Point(152, 200)
        Me.lstSize.Name = "lstSize"
        Me.lstSize.ScrollAlwaysVisible = True
        Me.lstSize.Size = New System.Drawing.Size(32, 19)
        Me.lstSize.TabIndex = 3
        Me.lstSize.Visible = False
        '
        'lblPreview
        '
        Me.lblPreview.BackColor = System.Drawing.Color.White
        Me.lblPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPreview.Location = New System.Drawing.Point(8, 200)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(128, 56)
        Me.lblPreview.TabIndex = 4
        Me.lblPreview.Text = "Aあ1１8８亜"
        Me.lblPreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmBelrinexFontOnlyDlg
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 15)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(346, 263)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblPreview)
        Me.Controls.Add(Me.lstSize)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lstFont)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBelrinexFontOnlyDlg"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "フォント設定"
        Me.ResumeLayout(False)

    End Sub

End Class
