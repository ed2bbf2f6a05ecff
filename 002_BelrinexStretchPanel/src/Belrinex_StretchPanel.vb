''' <summary>
''' A panel that records its first non-zero runtime size together with each child control's bounds
''' and font, then rescales every child whenever it is resized. OnResize records that baseline
''' through subSetInitSize on the first usable size and calls subResize afterwards. OnPaint calls
''' subSetControl, which records the baseline again when the number of children no longer matches
''' the saved arrays. All three share sizLoadSize, rctCtlRect and fntCtlFont, whose entries are
''' matched to Controls by index. Errors in each step are shown in a critical message box instead of
''' being raised.
''' </summary>
Public Class Belrinex_StretchPanel

    ''' <summary>
    ''' A zero width and height here means no baseline has been recorded yet.
    ''' </summary>
    Private sizLoadSize As Size
    Private rctCtlRect() As Rectangle
    Private fntCtlFont() As Font
    ''' <summary>
    ''' Protected so derived panels can switch font scaling without going through the property.
    ''' </summary>
    Protected pFontSizeStretch As Boolean = False

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        sizLoadSize = Nothing
        Erase rctCtlRect
        rctCtlRect = Nothing
        Erase fntCtlFont
        fntCtlFont = Nothing

    End Sub


    '追加していきます。
    'フォントサイズに対応するための、継承ファイルです。
    '継承して下さい。

#Region "プロパティ"
    ''' <summary>
    ''' Keep the False initializer in step with DefaultValue.
    ''' </summary>
    <System.ComponentModel.Description("フォントのサイズを自動的に調整するかの設定")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property FontSizeStretch() As Boolean
        Get
            Return pFontSizeStretch
        End Get
        Set(ByVal value As Boolean)
            pFontSizeStretch = value
        End Set
    End Property

#End Region
#Region "イベント関連"
    ''' <summary>
    ''' Clears the recorded baseline after disposal; any error is shown in a message box.
    ''' </summary>
    Private Sub Belrinex_StretchPanel_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try

            '変数の初期化
            sizLoadSize = Nothing
            Erase rctCtlRect
            rctCtlRect = Nothing
            Erase fntCtlFont
            fntCtlFont = Nothing

        Catch ex As Exception
            MsgBox("[Belrinex_StretchPanel_Disposed]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_StretchPanel")
        Finally
        End Try
    End Sub
#End Region

#Region "オーナー描画"
    ''' <summary>
    ''' Skipped in design mode so designer sizes never become the baseline, and zero sizes, such as
    ''' a minimized form, are ignored so the later ratios never divide by zero.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)
        If Not Me.DesignMode Then
            If Me.Size.Width > 0 And Me.Size.Height > 0 Then
                '初期サイズが、Nothingの場合
                If sizLoadSize.Width = Nothing And sizLoadSize.Height = Nothing Then
                    '初期サイズの設定を行います。
                    subSetInitSize()
                Else
                    '初期サイズ設定後の、サイズ変更時の処理を行います。
                    subResize()
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If Not Me.DesignMode Then
            '各コントロールのサイズの計算を行います。
            subSetControl()
        End If
    End Sub

    ''' <summary>
    ''' Font is a class, so the array holds the controls' own Font objects; with no children the
    ''' arrays are empty and the loop does not run.
    ''' </summary>
    Private Sub subSetInitSize()
        '初期サイズと、各コントロールの位置・サイズ・フォントを記録します。
        Try
            sizLoadSize = Me.Size
            ReDim rctCtlRect(Me.Controls.Count - 1)
            ReDim fntCtlFont(Me.Controls.Count - 1)
            For intLoop As Integer = 0 To Me.Controls.Count - 1
                rctCtlRect(intLoop) = Me.Controls.Item(intLoop).Bounds
                fntCtlFont(intLoop) = Me.Controls.Item(intLoop).Font
            Next intLoop
        Catch ex As Exception
            MsgBox("[subSetInitSize]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_StretchPanel")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A re-record uses the current size as the new baseline, so later ratios are measured from it
    ''' rather than from the first size.
    ''' </summary>
    Private Sub subSetControl()
        '初期サイズ設定後に、コントロール数が記録と異なる場合は記録し直します。
        Try
            If sizLoadSize.Width = Nothing And sizLoadSize.Height = Nothing Then Exit Sub
            If rctCtlRect Is Nothing OrElse rctCtlRect.Length <> Me.Controls.Count Then
                subSetInitSize()
            End If
        Catch ex As Exception
            MsgBox("[subSetControl]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_StretchPanel")
        Finally
        End Try
    End Sub

    Private Sub subResize()
        'サイズ変更時の処理を行います。
        Dim dbHei As Double
        Dim dbWid As Double

        Try
            If rctCtlRect Is Nothing Then Exit Sub
            If sizLoadSize.Width = Nothing Or sizLoadSize.Height = Nothing Then Exit Sub

            ' Each ratio is current size over initial size. For example, a width of 200 growing to
            ' 300 gives 1.5, which moves X 40 to 60.
            dbWid = (Me.Width) / sizLoadSize.Width
            dbHei = Me.Height / sizLoadSize.Height

            For intLoop As Integer = LBound(rctCtlRect) To UBound(rctCtlRect)
                ' Saved rectangles are matched to Controls by index, so child order must not
                ' change after they are recorded. Each resize starts from the saved originals, so
                ' rounding does not add up over repeated resizes.
                Me.Controls.Item(intLoop).Location = New Point(rctCtlRect(intLoop).X * dbWid, rctCtlRect(intLoop).Y * dbHei)
                ' For example, a width of 100 at ratio 1.5 becomes 150; the Double products are
                ' converted implicitly to the Integer fields.
                Me.Controls.Item(intLoop).Size = New Size(rctCtlRect(intLoop).Width * dbWid, rctCtlRect(intLoop).Height * dbHei)

                ' Fonts follow the height ratio only, so a 9pt font at ratio 1.5 becomes 13.5pt.
                If pFontSizeStretch Then
                    '自動フォントサイズの場合
                    Dim fntOld As Font = Me.Controls.Item(intLoop).Font
                    Me.Controls.Item(intLoop).Font = New Font(fntCtlFont(intLoop).Name, fntCtlFont(intLoop).Size * CSng(dbHei), fntCtlFont(intLoop).Style)
                    ' 前回のサイズ変更で作ったフォントを解放します(記録したフォントと、パネルから継承したフォントは残します)。
                    If Not fntOld Is fntCtlFont(intLoop) AndAlso Not fntOld Is Me.Font _
                            AndAlso Not fntOld Is Me.Controls.Item(intLoop).Font Then
                        ' The recorded fonts are the source for every later recalculation, so only
                        ' fonts built by earlier resizes are released.
                        fntOld.Dispose()
                    End If
                End If
            Next intLoop
        Catch ex As Exception
            ' An exception stops the loop, so the remaining children keep their previous bounds
            ' until the next resize.
            MsgBox("[subResize]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_StretchPanel")
        Finally
        End Try
    End Sub

#End Region

End Class
