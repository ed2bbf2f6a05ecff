Partial Class Belrinex_ButtonPanel
    Inherits System.Windows.Forms.UserControl

#Region " コンポーネント デザイナーによって生成されたコード "

    'コンポーネント デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'メモ: 以下のプロシージャはコンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Belrinex_ButtonPanel
        '
        Me.AllowDrop = True
        Me.Name = "Belrinex_ButtonPanel"

    End Sub

#End Region

End Class
