''' <summary>
''' 5 つの部品を 1 つのフォームで動かす例です。各イベントを 1 行ずつ標準出力に書きます。
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to the panels' events.
    ''' </summary>
    Private WithEvents gButtonPanel As New ButtonPanel
    Private WithEvents gIconPanel As New IconPanel
    Private ReadOnly gStretchPanel As New StretchPanel
    Private ReadOnly glblFont As New Label With {.Text = "フォント未選択", .Bounds = New Rectangle(8, 8, 240, 24)}
    Private ReadOnly gFontDlg As New clsBelrinexFontDlg
    ''' <summary>
    ''' Both panels get these names for their group submenu, and the MenuGroupClick handlers index
    ''' this array with GroupIndex, so the logged name follows the order here.
    ''' </summary>
    Private ReadOnly gstrGroups() As String = {"グループ1", "グループ2"}

    Public Shared Sub Main()
        Application.Run(New MainForm)
    End Sub

    Public Sub New()
        Me.Text = "Belrinex 部品の例"
        Me.ClientSize = New Size(520, 340)

        'ボタンパネル
        gButtonPanel.SetBounds(8, 8, 300, 100)
        ' Buttons 1 to 4 take MakeIcon colours 1 to 4: IndianRed, SeaGreen, Goldenrod,
        ' MediumPurple.
        For i As Integer = 1 To 4
            gButtonPanel.AddButton("ボタン" & i, MakeIcon(i))
        Next
        gButtonPanel.ShowMenuGroup(gstrGroups)
        ' BtnReSize runs once after all buttons and groups are added, so the panel is laid out
        ' once.
        gButtonPanel.BtnReSize()

        'アイコンパネル
        gIconPanel.SetBounds(316, 8, 196, 100)
        For i As Integer = 1 To 5
            gIconPanel.AddIcon("アイコン" & i, MakeIcon(i))
        Next
        gIconPanel.ShowMenuGroup(gstrGroups)
        gIconPanel.BtnResize()

        'ストレッチパネル(フォームに合わせて伸縮)
        gStretchPanel.FontSizeStretch = True
        ' The label sits inside the stretch panel, so its bounds scale with the panel; ShowFont
        ' later writes the chosen font into it.
        gStretchPanel.Controls.Add(glblFont)
        gStretchPanel.Controls.Add(New TextBox With {.Text = "テキスト", .Bounds = New Rectangle(8, 40, 240, 24)})
        gStretchPanel.Controls.Add(New Button With {.Text = "ボタン", .Bounds = New Rectangle(8, 72, 120, 32)})
        gStretchPanel.BorderStyle = BorderStyle.FixedSingle
        gStretchPanel.SetBounds(8, 116, 504, 216)
        ' Anchored on all four sides, the panel grows and shrinks with the form. FontSizeStretch,
        ' set above, makes child fonts scale as well.
        gStretchPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Controls.AddRange(New Control() {gButtonPanel, gIconPanel, gStretchPanel})

        'メニュー
        Dim mnuFont As New Belrinex_ImageMenu("フォント(&F)...") With {.ImageFile = MakeIcon(1), .Shortcut = Shortcut.CtrlF}
        AddHandler mnuFont.Click, AddressOf mnuFont_Click
        Dim mnuFontOnly As New Belrinex_ImageMenu("フォントのみ(&O)...") With {.ImageFile = MakeIcon(2)}
        AddHandler mnuFontOnly.Click, AddressOf mnuFontOnly_Click
        ' Disabled, so this item shows how an image is drawn when the item cannot be chosen.
        Dim mnuDisabled As New Belrinex_ImageMenu("無効な項目") With {.ImageFile = MakeIcon(3), .Enabled = False}
        Dim mnuExit As New Belrinex_ImageMenu("終了(&X)")
        ' Closing the form ends Application.Run in Main.
        AddHandler mnuExit.Click, Sub() Me.Close()
        Dim mnuFile As New MenuItem("ファイル(&F)", New MenuItem() {mnuFont, mnuFontOnly, mnuDisabled, mnuExit})
        Me.Menu = New MainMenu(New MenuItem() {mnuFile})
    End Sub

    ''' <summary>
    ''' 番号ごとに色の違う 16x16 の画像
    ''' </summary>
    Private Shared Function MakeIcon(ByVal pintNo As Integer) As Image
        ' There are five colours, and pintNo Mod 5 picks one. For example, 1 gives IndianRed, and
        ' both 0 and 5 give SteelBlue.
        Dim colColors() As Color = {Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple}
        ' The bitmap is returned to the caller and not disposed here.
        Dim bmp As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.FillEllipse(New SolidBrush(colColors(pintNo Mod colColors.Length)), 1, 1, 14, 14)
        End Using
        Return bmp
    End Function

#Region "ボタンパネル"
    Private Sub gButtonPanel_ButtonClick(ByVal p As ButtonPanel, ByRef Index As Integer) Handles gButtonPanel.ButtonClick
        Console.WriteLine("ButtonClick " & Index)
    End Sub

    Private Sub gButtonPanel_ButtonDragDrop(ByVal p As ButtonPanel, ByVal FileName() As String, ByVal FilePath() As String) Handles gButtonPanel.ButtonDragDrop
        ' Each dropped name becomes a new button. Its colour follows its position in the drop, so
        ' the first dropped item is SteelBlue.
        For i As Integer = 0 To FileName.Length - 1
            gButtonPanel.AddButton(FileName(i), MakeIcon(i))
        Next
        ' As in the constructor, BtnReSize follows the adds so the new buttons are laid out.
        gButtonPanel.BtnReSize()
        Console.WriteLine("ButtonDragDrop " & String.Join(" ", FilePath))
    End Sub

    Private Sub gButtonPanel_ButtonMove(ByVal p As ButtonPanel, ByVal FromIndex As Integer, ByVal ToIndex As Integer) Handles gButtonPanel.ButtonMove
        ' The layout is redone after a move, so the reordered button is drawn in its new slot.
        gButtonPanel.BtnReSize()
        Console.WriteLine("ButtonMove " & FromIndex & " " & ToIndex)
    End Sub

    Private Sub gButtonPanel_MenuPropertyClick(ByVal p As ButtonPanel, ByVal Index As Integer) Handles gButtonPanel.MenuPropertyClick
        ' Replaces the caption and icon at Index. The colour comes from MakeIcon(Index), so index
        ' 2 turns Goldenrod.
        gButtonPanel.ResetButton(Index, "リセット" & Index, MakeIcon(Index))
        Console.WriteLine("MenuPropertyClick " & Index)
    End Sub

    ''' <summary>
    ''' Mono では右クリックの MouseUp がメニューの後に届くため、削除はその後に行います。
    ''' </summary>
    Private Sub gButtonPanel_MenuRemoveClick(ByVal p As ButtonPanel, ByVal Index As Integer) Handles gButtonPanel.MenuRemoveClick
        ' BeginInvoke queues the removal on the form's message loop. It therefore runs after this
        ' handler returns, and the log line below is written first.
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             gButtonPanel.RemoveButton(Index)
                                             gButtonPanel.BtnReSize()
                                         End Sub))
        Console.WriteLine("MenuRemoveClick " & Index)
    End Sub

    Private Sub gButtonPanel_MenuGroupClick(ByVal p As ButtonPanel, ByVal ButtonIndex As Integer, ByVal GroupIndex As Integer) Handles gButtonPanel.MenuGroupClick
        ' GroupIndex indexes gstrGroups, the same array given to ShowMenuGroup, so it names the
        ' chosen group.
        Console.WriteLine("MenuGroupClick " & ButtonIndex & " " & gstrGroups(GroupIndex))
    End Sub
#End Region

#Region "アイコンパネル"
    Private Sub gIconPanel_IconClick(ByVal p As IconPanel, ByRef Index As Integer) Handles gIconPanel.IconClick
        Console.WriteLine("IconClick " & Index)
    End Sub

    Private Sub gIconPanel_IconDragDrop(ByVal p As IconPanel, ByVal FileName() As String, ByVal FilePath() As String) Handles gIconPanel.IconDragDrop
        For i As Integer = 0 To FileName.Length - 1
            ' Same as the button panel: one icon per dropped name, coloured by its position in the
            ' drop.
            gIconPanel.AddIcon(FileName(i), MakeIcon(i))
        Next
        gIconPanel.BtnResize()
        Console.WriteLine("IconDragDrop " & String.Join(" ", FilePath))
    End Sub

    Private Sub gIconPanel_IconMove(ByVal p As IconPanel, ByVal FromIndex As Integer, ByVal ToIndex As Integer) Handles gIconPanel.IconMove
        gIconPanel.BtnResize()
        Console.WriteLine("IconMove " & FromIndex & " " & ToIndex)
    End Sub

    Private Sub gIconPanel_MenuPropertyClick(ByVal p As IconPanel, ByVal Index As Integer) Handles gIconPanel.MenuPropertyClick
        ' ResetIcon takes the image before the text, the reverse of ResetButton. The icon here is
        ' MakeIcon(Index + 1).
        gIconPanel.ResetIcon(Index, MakeIcon(Index + 1), "リセット" & Index)
        Console.WriteLine("IconMenuPropertyClick " & Index)
    End Sub

    Private Sub gIconPanel_MenuRemoveClick(ByVal p As IconPanel, ByVal Index As Integer) Handles gIconPanel.MenuRemoveClick
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             gIconPanel.RemoveIcon(Index)
                                             gIconPanel.BtnResize()
                                         End Sub))
        Console.WriteLine("IconMenuRemoveClick " & Index)
    End Sub

    Private Sub gIconPanel_MenuGroupClick(ByVal p As IconPanel, ByVal IconIndex As Integer, ByVal GroupIndex As Integer) Handles gIconPanel.MenuGroupClick
        Console.WriteLine("IconMenuGroupClick " & IconIndex & " " & gstrGroups(GroupIndex))
    End Sub
#End Region

#Region "フォントダイアログ"
    Private Sub mnuFont_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' ShowFontDlg returns whether OK was chosen, and ShowFont acts only on True.
        ShowFont(gFontDlg.ShowFontDlg(Me))
    End Sub

    Private Sub mnuFontOnly_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The font-only dialog follows the same path. FontDialogTests show that it always sets
        ' FontSize to "9".
        ShowFont(gFontDlg.ShowFontOnlyDlg(Me))
    End Sub

    Private Sub ShowFont(ByVal pblOK As Boolean)
        ' On cancel the label keeps its earlier text.
        If Not pblOK Then
            Console.WriteLine("Font Cancel")
            Exit Sub
        End If
        ' FontData and FontSize are read from the dialog object after OK; FontSize is a string
        ' such as "14".
        glblFont.Text = gFontDlg.FontData & " " & gFontDlg.FontSize
        Console.WriteLine("Font " & glblFont.Text)
    End Sub
#End Region

End Class
