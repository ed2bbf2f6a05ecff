Partial Class Belrinex_StretchPanel
    Inherits System.Windows.Forms.Panel

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Name = "Belrinex_StretchPanel"
        Me.Size = New System.Drawing.Size(0, 0)
    End Sub

End Class
