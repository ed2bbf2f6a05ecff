Option Strict Off
Option Explicit On

Partial Class RalviVia
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタは使わない内容です。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'RalviVia
        '
        Me.AllowDrop = True
        Me.Name = "RalviVia"

    End Sub

End Class
