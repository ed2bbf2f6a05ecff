Partial Class Belrinex_ButtonPanel

    ''' <summary>
    ''' パネル上のボタン
    ''' setText で受け取った全テキストのうち、ボタン幅に表示可能な部分を表示します。
    ''' </summary>
    Public Class ErryButton
        Inherits System.Windows.Forms.Button

        ''' <summary>
        ''' Holds the whole text given to setText, while Text shows only the part subShowText
        ''' settles on; a later widening can therefore show more again.
        ''' </summary>
        Private pstrFullText As String = ""

        ''' <summary>
        ''' テキスト設定
        ''' </summary>
        ''' <param name="pstrText">全テキスト</param>
        ''' <remarks></remarks>
        Public Sub setText(ByVal pstrText As String)
            pstrFullText = pstrText
            subShowText()
        End Sub

        ''' <summary>
        ''' サイズ変更時(BtnReSize)に表示テキストを再設定
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
            ' Runs after the base resize, so the new width is already in place when the visible
            ' part is worked out again.
            subShowText()
        End Sub

        ''' <summary>
        ''' 表示テキストの設定(パネル追加前は全テキスト)
        ''' </summary>
        Private Sub subShowText()
            Dim vstrText As String = pstrFullText
            Dim vobjPanel As Belrinex_ButtonPanel = TryCast(Me.Parent, Belrinex_ButtonPanel)
            ' Until the button sits directly in a Belrinex_ButtonPanel, Parent is not one and the
            ' whole text is shown unchanged.
            If Not vobjPanel Is Nothing Then
                ' vstrText starts as the full text and is what Text receives after this call.
                vobjPanel.subGetShowText(Me, pstrFullText, vstrText)
            End If
            Me.Text = vstrText
        End Sub
    End Class

End Class
