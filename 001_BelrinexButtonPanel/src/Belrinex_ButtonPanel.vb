' A Windows Forms user control that arranges its child buttons in a grid filled column by column
' and raises events for clicks, file drops, drag reordering and context-menu commands. A button's
' position in Me.Controls is its identity everywhere: BtnReSize places buttons in that order,
' every event reports it, and ClearButton, ResetButton and RemoveButton take it as their index.
' BtnReSize and the drop handler in myButton_MouseUp share the same geometry, taken from
' subGetButtonCnt and subGetButtonSize, so a drop point maps back to a child index. Layout is
' recomputed only on Resize or an explicit BtnReSize call; AddButton appends a button without
' placing it. One context menu is built in the constructor and shared by every button, and its
' handlers recover the clicked button through the menu's SourceControl.
Option Explicit On

Imports System.IO
Imports System.ComponentModel

Public Class Belrinex_ButtonPanel

#Region "イベント定義"
    ''' <summary>
    ''' Drawn stretched over the whole control by OnPaint; assigning it does not trigger a repaint
    ''' by itself.
    ''' </summary>
    Public BackImage As Image = Nothing

    ''' <summary>
    ''' ButtonPanel ボタンクリック時イベント
    ''' </summary>
    ''' <param name="ButtonPanel">このコントロール)</param>
    ''' <param name="Index">クリックされたボタンのインデックス</param>
    ''' <remarks></remarks>
    Public Event ButtonClick(ByVal ButtonPanel As Belrinex_ButtonPanel, ByRef Index As Integer)

    ''' <summary>
    ''' ButtonPanel ボタンのドラック・ドロップ時イベント
    ''' </summary>
    ''' <param name="ButtonPanel">このコントロール</param>
    ''' <param name="FileName">ドロップされたファイルの名前</param>
    ''' <param name="FilePath">ドロップされたファイルのパス</param>
    ''' <remarks></remarks>
    Public Event ButtonDragDrop(ByVal ButtonPanel As Belrinex_ButtonPanel, ByVal FileName() As String, ByVal FilePath() As String)

    ''' <summary>
    ''' ボタン位置変更時イベント
    ''' </summary>
    ''' <param name="ButtonPanel"></param>
    ''' <param name="FromIndex">移動元インデックス</param>
    ''' <param name="ToIndex">移動先インデックス</param>
    ''' <remarks></remarks>
    Public Event ButtonMove(ByVal ButtonPanel As Belrinex_ButtonPanel, ByVal FromIndex As Integer, ByVal ToIndex As Integer)

    ''' <summary>
    ''' メニュー「プロパティ」クリック時イベント
    ''' </summary>
    ''' <param name="ButtonPanel">このコントロール</param>
    ''' <param name="Index">選択されたボタンのインデックス</param>
    ''' <remarks></remarks>
    Public Event MenuPropertyClick(ByVal ButtonPanel As Belrinex_ButtonPanel, ByVal Index As Integer)

    ''' <summary>
    ''' メニュー「削除」クリック時イベント
    ''' </summary>
    ''' <param name="ButtonPanel">このコントロール</param>
    ''' <param name="Index">選択されたボタンのインデックス</param>
    ''' <remarks></remarks>
    Public Event MenuRemoveClick(ByVal ButtonPanel As Belrinex_ButtonPanel, ByVal Index As Integer)

    ''' <summary>
    ''' メニュー「グループ間移動」クリック時イベント
    ''' </summary>
    ''' <param name="ButtonPanel">このコントロール</param>
    ''' <param name="ButtonIndex">選択されたボタンのインデックス</param>
    ''' <param name="GroupIndex">選択されたグループのインデックス</param>
    ''' <remarks></remarks>
    Public Event MenuGroupClick(ByVal ButtonPanel As Belrinex_ButtonPanel, ByVal ButtonIndex As Integer, ByVal GroupIndex As Integer)
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' Read only by AddButton when a button is created, so changing it later does not restyle
    ''' buttons that already exist.
    ''' </summary>
    <Description("ボタンの表示の設定")> _
    <ComponentModel.DefaultValue(FlatStyle.Standard)> _
    Public Property ButtonFlatStyle() As FlatStyle
        Get
            Return pButtonFlatStyle
        End Get
        Set(ByVal value As FlatStyle)
            pButtonFlatStyle = value
        End Set
    End Property
    Protected pButtonFlatStyle As FlatStyle = FlatStyle.Standard

    ''' <summary>
    ''' Row height in BtnReSize and the divisor base in subGetButtonCnt; if ButtonHeight plus
    ''' ButtonSpace is zero, that integer division throws, and the exception is shown in a message
    ''' box.
    ''' </summary>
    <ComponentModel.DefaultValue(32)> _
    <Description("ボタンの高さ")> _
    Public Property ButtonHeight() As Integer
        Get
            Return pButtonHeight
        End Get
        Set(ByVal value As Integer)
            pButtonHeight = value
        End Set
    End Property
    Protected pButtonHeight As Integer = 32

    ''' <summary>
    ''' Lower bound for the computed button width, and the fixed width of every button when
    ''' ButtonIconOnly is set.
    ''' </summary>
    <ComponentModel.DefaultValue(32)> _
    <Description("ボタンの最小幅")> _
    Public Property ButtonMinWidth() As Integer
        Get
            Return pButtonMinWidth
        End Get
        Set(ByVal value As Integer)
            pButtonMinWidth = value
        End Set
    End Property
    Protected pButtonMinWidth As Integer = 32

    ''' <summary>
    ''' Upper bound for the computed width; it is applied after the minimum, so if it is smaller
    ''' than ButtonMinWidth it wins.
    ''' </summary>
    <Description("ボタンの最大幅")> _
    <ComponentModel.DefaultValue(120)> _
    Public Property ButtonMaxWidth() As Integer
        Get
            Return pButtonMaxWidth
        End Get
        Set(ByVal value As Integer)
            pButtonMaxWidth = value
        End Set
    End Property
    Protected pButtonMaxWidth As Integer = 120

    ''' <summary>
    ''' Gap added after each row and each column, both in BtnReSize placement and in the drop hit
    ''' test in myButton_MouseUp.
    ''' </summary>
    <ComponentModel.DefaultValue(0)> _
    <Description("ボタンの間隔")> _
    Public Property ButtonSpace() As Integer
        Get
            Return pButtonSpace
        End Get
        Set(ByVal value As Integer)
            pButtonSpace = value
        End Set
    End Property
    Protected pButtonSpace As Integer = 0

    ''' <summary>
    ''' Read when buttons are added or reset and when widths are computed; existing buttons keep
    ''' whatever text they were given.
    ''' </summary>
    <ComponentModel.DefaultValue(False)> _
    <Description("ボタンにアイコンのみを表示するかの設定")> _
    Public Property ButtonIconOnly() As Boolean
        Get
            Return pButtonIconOnly
        End Get
        Set(ByVal value As Boolean)
            pButtonIconOnly = value
        End Set
    End Property
    Protected pButtonIconOnly As Boolean = False

#End Region

    ''' <summary>
    ''' Sets up painting, builds the shared context menu with "Property" and "Delete" at positions 0
    ''' and 1, and creates the tooltip that AddButton, ResetButton and RemoveButton use.
    ''' </summary>
    Public Sub New()
        'この呼び出しはデザイナーで必要です。
        InitializeComponent()

        'コントロールのスタイルを設定します (2.0 限定)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' With UserPaint and AllPaintingInWmPaint, OnPaint below is responsible for drawing the
        ' panel background.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' This single menu is assigned to every button by AddButton; ShowMenuGroup later appends
        ' the group submenu after the two fixed items.
        gmenuButton = New ContextMenu
        Dim itemProperty As New MenuItem("プロパティ")
        With gmenuButton
            .MenuItems.Add(itemProperty)
        End With
        AddHandler itemProperty.Click, AddressOf menuProperty_Click
        Dim itemDelete As New MenuItem("削除")
        With gmenuButton
            .MenuItems.Add(itemDelete)
        End With
        AddHandler itemDelete.Click, AddressOf menuRemove_Click

        gToolTip = New ToolTip
    End Sub

    ''' <summary>
    ''' Disposed together with gToolTip in the Disposed handler.
    ''' </summary>
    Private gmenuButton As ContextMenu
    Private gToolTip As ToolTip
    ''' <summary>
    ''' True from a left-button press on a button until any mouse release on a button; while it is
    ''' set, MouseMove shows the move cursor.
    ''' </summary>
    Private gMflg As Boolean

    ''' <summary>
    ''' コントロールサイズ変更時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Belrinex_ButtonPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Resize
        ' Re-lays out every button whenever the panel size changes, since the row count depends on
        ' the panel height.
        BtnReSize()
    End Sub

    ''' <summary>
    ''' ドラック開始時
    ''' 有効なドロップデータ存在時にコピーマウスポイタに変更
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Belrinex_ButtonPanel_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles MyBase.DragEnter
        Try
            ' Only file-list data gets the Copy effect, so the DragDrop handler below is reached
            ' only for file or folder drops.
            If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            MsgBox("[Belrinex_ButtonPanel_DragEnter]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ドロップ時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Belrinex_ButtonPanel_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
            Handles MyBase.DragDrop

        Dim vstrFilePath() As String
        Dim vstrFileName() As String
        Dim vintAttr As FileAttribute
        ' Yields one full path per dropped item; the two arrays filled below are kept parallel to
        ' it by index.
        Dim vstrGetFiles() As String = e.Data.GetData(DataFormats.FileDrop, False)
        Try
            Dim i As Integer, j As Integer
            '
            ReDim vstrFilePath(UBound(vstrGetFiles, 1))
            ReDim vstrFileName(UBound(vstrGetFiles, 1))
            '
            Dim vstrItems() As String
            For i = 0 To UBound(vstrGetFiles, 1)
                ' GetAttr throws for a path it cannot read; that aborts the whole drop in the
                ' Catch, so no ButtonDragDrop is raised for any of the items.
                vintAttr = GetAttr(vstrGetFiles(i))
                If (vintAttr And (FileAttribute.Directory)) = FileAttribute.Directory Then  'ディレクトの場合
                    ' Folders are named by their last non-blank path segment. For "D:\Tools\" the
                    ' segments are "D:", "Tools", "" and the loop stops at "Tools".
                    vstrItems = vstrGetFiles(i).Split("\")
                    ' If no segment after the first is non-blank, the loop runs out with j = 0.
                    ' For "C:\" the segments are "C:", "", so the name becomes "C:".
                    For j = UBound(vstrItems, 1) To 1 Step -1
                        If vstrItems(j).Trim <> "" Then
                            Exit For
                        End If
                    Next
                    vstrFilePath(i) = vstrGetFiles(i)
                    vstrFileName(i) = vstrItems(j)
                Else
                    vstrFilePath(i) = vstrGetFiles(i)
                    vstrFileName(i) = Path.GetFileName(vstrFilePath(i))
                End If
            Next
            ' The handler is attached through Handles MyBase, so sender is this panel itself.
            RaiseEvent ButtonDragDrop(CType(sender, Belrinex_ButtonPanel), vstrFileName, vstrFilePath)
        Catch ex As Exception
            MsgBox("[Belrinex_ButtonPanel_DragDrop]:" & ex.Message & vbCrLf & "不正なファイルをドラッグしました", _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vintAttr = Nothing
            vstrGetFiles = Nothing
        End Try
    End Sub

    Private Sub Belrinex_ButtonPanel_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Disposed
        Try
            ' Only the menu and tooltip created in the constructor are disposed here; errors are
            ' ignored.
            gmenuButton.Dispose()
            gToolTip.Dispose()
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ボタンクリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub myButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The child index equals the button's slot in the grid order used by BtnReSize. A
            ' handler may change the ByRef Index, but the new value is not read back.
            Dim vintIndex As Integer = Me.Controls.GetChildIndex(CType(sender, Control))
            RaiseEvent ButtonClick(Me, vintIndex)
        Catch ex As Exception
            MsgBox("[myButton_Click]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' マウスエンター時(Enabled=True, Visible=Trueのとき)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub myButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Late-bound call on the Object sender: hovering moves focus to the button under the
            ' mouse.
            sender.Focus()
        Catch ex As Exception
            MsgBox("[myButton_MouseEnter]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    Private Sub myButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Only the left button starts the drag state; myButton_MouseUp clears it for any
            ' button.
            If e.Button = MouseButtons.Left Then
                gMflg = True
            End If
        Catch ex As Exception
            MsgBox("[myButton_MouseDown]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        End Try
    End Sub

    Private Sub myButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Gives visual feedback only; the actual reordering is decided entirely in
            ' myButton_MouseUp.
            If gMflg = True Then
                Me.Cursor = Cursors.SizeAll
            Else
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            MsgBox("[myButton_MouseMove]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        End Try
    End Sub

    Private Sub myButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim vintX As Integer
        Dim vintY As Integer
        Dim j As Integer
        Dim k As Integer
        Dim vintTo As Integer
        Dim vintMaxRow As Integer
        Dim vintMaxCol As Integer
        Dim vintBtnH As Integer
        Dim vintBtnW As Integer
        Dim vintIndex As Integer
        Dim vtipButton As ErryButton
        Try
            ' This handler runs on every release over a button, including a plain click. A click
            ' released inside the button normally maps back to its own index, so no move is
            ' raised.
            gMflg = False
            Me.Cursor = Cursors.Default

            vtipButton = CType(sender, ErryButton)
            vintIndex = Me.Controls.GetChildIndex(vtipButton)

            ' Uses the same row and column counts and button size as BtnReSize, so the cells
            ' tested below line up with the drawn buttons.
            Call subGetButtonCnt(vintMaxRow, vintMaxCol)

            Call subGetButtonSize(vintMaxRow, vintMaxCol, vintBtnH, vintBtnW)

            ' Holds a 1-based slot number, with 0 meaning the drop point matched no cell. The
            ' outer check leaves the column loop once the inner loop has found a slot. Ranges
            ' include both ends, so a point exactly on a boundary goes to the earlier column or
            ' row.
            vintTo = 0
            For j = 1 To vintMaxCol
                If vintTo > 0 Then
                    Exit For
                End If
                For k = 1 To vintMaxRow
                    vintX = vtipButton.Location.X + e.X
                    vintY = vtipButton.Location.Y + e.Y
                    ' Columns are tested in the outer loop and rows in the inner one. The drop
                    ' point is the button's location plus the mouse offset, giving panel
                    ' coordinates.
                    If (vintX >= (vintBtnW + pButtonSpace) * (j - 1) And _
                            vintX <= (vintBtnW + pButtonSpace) * j) Then
                        ' Row k's button band runs from (H+S)(k-1) to (H+S)k-S and maps to slot k.
                        ' The spacing gap below it maps to slot k+1, so a drop between two buttons
                        ' inserts before the lower one. Example: H=32, S=4, 3 rows, column 2: y=40
                        ' lies in 36..68, giving slot 3*1+2=5; y=70 lies in 68..72, giving slot 6.
                        If (vintY >= (vintBtnH + pButtonSpace) * (k - 1) And _
                                vintY <= (vintBtnH + pButtonSpace) * k - pButtonSpace) Then
                            '上半分
                            vintTo = vintMaxRow * (j - 1) + k
                            Exit For
                        ElseIf (vintY >= (vintBtnH + pButtonSpace) * k - pButtonSpace And _
                                vintY <= (vintBtnH + pButtonSpace) * k) Then
                            '下半分
                            vintTo = vintMaxRow * (j - 1) + k + 1
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Slots are 1-based, so a hit is turned into a child index by subtracting one (slot 5
            ' becomes index 4). No hit, or a slot beyond the button count, sends the button to the
            ' last index.
            If vintTo = 0 Or vintTo > Me.Controls.Count Then
                vintTo = Me.Controls.Count - 1
            Else
                vintTo = vintTo - 1
            End If
            ' ButtonMove carries the old and new child indices so that a handler can reorder its
            ' own data the same way SetChildIndex reordered the controls.
            If vintIndex <> vintTo Then
                'マウス位置を基準に移動
                Me.Controls.SetChildIndex(CType(sender, Control), vintTo)
                Me.Refresh()
                RaiseEvent ButtonMove(Me, vintIndex, vintTo)
            End If
        Catch ex As Exception
            MsgBox("[myButton_MouseUp]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' メニュー「プロパティ」クリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim vintIndex As Integer
        Dim vtipButton As ErryButton
        Dim vmenu As ContextMenu
        Try
            ' The sender is a menu item of the shared menu; its parent's SourceControl is the
            ' button that was right-clicked.
            vmenu = sender.Parent
            vtipButton = CType(vmenu.SourceControl, ErryButton)
            vintIndex = Me.Controls.GetChildIndex(vtipButton)
            RaiseEvent MenuPropertyClick(Me, vintIndex)
        Catch ex As Exception
            MsgBox("[menuProperty_Click]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
            vmenu = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' メニュー「削除」クリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim vintIndex As Integer
        Dim vtipButton As ErryButton
        Dim vmenu As ContextMenu
        Try
            vmenu = CType(sender.Parent, ContextMenu)
            vtipButton = CType(vmenu.SourceControl, ErryButton)
            vintIndex = Me.Controls.GetChildIndex(vtipButton)
            RaiseEvent MenuRemoveClick(Me, vintIndex)
        Catch ex As Exception
            MsgBox("[menuRemove_Click]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
            vmenu = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' メニュー「グループ間移動」クリック時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim vintIndex As Integer
        Dim vintGroupIndex As Integer
        Dim vtipButton As ErryButton
        Dim vmenuGroup As MenuItem
        Dim vmenuGroups As MenuItem
        Dim vmenu As ContextMenu
        Try
            ' Group items sit one level deeper than Property and Delete (item, then submenu, then
            ' context menu), so the walk to SourceControl needs two Parent steps.
            vmenuGroup = sender
            vmenuGroups = CType(vmenuGroup.Parent, MenuItem)
            vmenu = CType(vmenuGroups.Parent, ContextMenu)
            vtipButton = CType(vmenu.SourceControl, ErryButton)
            vintIndex = Me.Controls.GetChildIndex(vtipButton)
            ' The item's position inside the submenu, which equals the index of its name in the
            ' array given to ShowMenuGroup.
            vintGroupIndex = vmenuGroup.Index
            RaiseEvent MenuGroupClick(Me, vintIndex, vintGroupIndex)
        Catch ex As Exception
            MsgBox("[menuGroup_Click]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vmenuGroups = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' メニュー「グループ転送」アイテムを作成
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowMenuGroup(ByVal pstrGroup() As String)
        Dim i As Integer
        Dim vmenuGroup As MenuItem
        Dim vmenuGroups As MenuItem
        Try
            ' A null or empty array leaves the menu unchanged. Each other call appends a further
            ' group submenu; nothing here removes an earlier one.
            If pstrGroup Is Nothing Then Exit Sub
            If pstrGroup.Length = 0 Then Exit Sub

            vmenuGroups = New MenuItem("グループ間移動")
            For i = LBound(pstrGroup, 1) To UBound(pstrGroup, 1)
                vmenuGroup = New MenuItem(pstrGroup(i))
                With vmenuGroups
                    .MenuItems.Add(vmenuGroup)
                End With
                AddHandler vmenuGroup.Click, AddressOf menuGroup_Click
            Next
            With gmenuButton
                ' Added to the menu shared by all buttons, so every button gets the same group
                ' list.
                .MenuItems.Add(vmenuGroups)
            End With
        Catch ex As Exception
            MsgBox("[ShowMenuGroup]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ボタン作成
    ''' </summary>
    ''' <param name="pstrFileName">パラメータファイルの項目名</param>
    ''' <param name="pimgIcon">アイコンイメージ</param>
    ''' <param name="pstrFlg">空白スペースを取り除く場合は"1"</param>
    ''' <param name="pstrReplace">空白スペースを取り除く場合は""</param>
    ''' <remarks></remarks>
    Public Sub AddButton(ByVal pstrFileName As String, ByVal pimgIcon As System.Drawing.Image, _
            Optional ByVal pstrFlg As String = "0", Optional ByVal pstrReplace As String = "")
        Dim vstrCaption As String
        Dim vobjButton As ErryButton
        Try
            ' With the default flag "0" the file name is used unchanged as the caption. Any other
            ' flag removes every occurrence of pstrReplace; for example "My App" with flag "1" and
            ' replace " " gives "MyApp".
            If pstrFlg = "0" Then
                vstrCaption = pstrFileName
            Else
                vstrCaption = Replace(pstrFileName, pstrReplace, "")
            End If
            vobjButton = New ErryButton
            With vobjButton
                ' The control name is the caption prefixed by five spaces.
                .Name = Space(5) & vstrCaption
                .FlatStyle = pButtonFlatStyle
                .ContextMenu = gmenuButton
                ' In icon-only mode no text is set and the image is centred; otherwise text and
                ' image are both left-aligned. In both modes the tooltip below shows the caption.
                If pButtonIconOnly Then
                    'アイコン表示
                    .Image = pimgIcon
                    .ImageAlign = ContentAlignment.MiddleCenter
                Else
                    'テキスト表示
                    .setText(vstrCaption)
                    .TextAlign = ContentAlignment.MiddleLeft
                    .Image = pimgIcon
                    .ImageAlign = ContentAlignment.MiddleLeft
                End If
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            End With
            ' Appending puts the new button at the last child index, which is the index later
            ' events report for it. No position or size is assigned here, so the button is placed
            ' only by the next BtnReSize or Resize.
            Me.Controls.Add(vobjButton)

            'ツールチップの設定
            gToolTip.SetToolTip(vobjButton, vstrCaption)

            ' Handlers are attached per button; all of them find their button again through sender
            ' and GetChildIndex.
            AddHandler vobjButton.Click, AddressOf myButton_Click
            AddHandler vobjButton.MouseEnter, AddressOf myButton_MouseEnter
            AddHandler vobjButton.MouseDown, AddressOf myButton_MouseDown
            AddHandler vobjButton.MouseUp, AddressOf myButton_MouseUp
            AddHandler vobjButton.MouseMove, AddressOf myButton_MouseMove
            Me.Refresh()
        Catch ex As Exception
            MsgBox("[AddButton]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ボタンのリセット
    ''' </summary>
    ''' <param name="pintIndex">リセットボタンのインデックス</param>
    ''' <remarks></remarks>
    Public Sub ClearButton(ByVal pintIndex As Integer)
        Dim vtipButton As ErryButton
        Try
            ' Clears text and image but keeps the button in place, so no indices shift and the
            ' tooltip keeps its old text.
            vtipButton = CType(Me.Controls.Item(pintIndex), ErryButton)
            vtipButton.setText("")
            If vtipButton.Image Is Nothing Then
            Else
                vtipButton.Image.Dispose()
            End If
            vtipButton.Image = Nothing
            subMRComObject(vtipButton.Image)
            System.GC.Collect()
        Catch ex As Exception
            MsgBox("[ClearButton]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' ボタン再設定
    ''' </summary>
    ''' <param name="pintIndex">リセットボタンのインデックス</param>
    ''' <param name="pstrBtnName">再設定ボタン名</param>
    ''' <param name="pimgIcon">再設定ボタン画像</param>
    ''' <remarks></remarks>
    Public Sub ResetButton(ByVal pintIndex As Integer, ByVal pstrBtnName As String, ByVal pimgIcon As System.Drawing.Image)
        Dim vtipButton As ErryButton
        Try
            ' Throws into the Catch if the index is out of range or the child is not an
            ' ErryButton.
            vtipButton = CType(Me.Controls.Item(pintIndex), ErryButton)
            ' In icon-only mode only the tooltip and image change, matching how AddButton builds
            ' such buttons.
            If Not pButtonIconOnly Then
                vtipButton.setText(pstrBtnName)
            End If
            gToolTip.SetToolTip(vtipButton, pstrBtnName)
            vtipButton.Image = pimgIcon
        Catch ex As Exception
            MsgBox("[ResetButton]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' ボタン削除
    ''' </summary>
    ''' <param name="pintIndex"></param>
    ''' <remarks></remarks>
    Public Sub RemoveButton(ByVal pintIndex As Integer)
        Dim vtipButton As ErryButton
        Try
            ' Removing the control shifts every later button down by one index, so callers holding
            ' indices must adjust them.
            vtipButton = CType(Me.Controls.Item(pintIndex), ErryButton)
            If vtipButton.Image Is Nothing Then
            Else
                vtipButton.Image.Dispose()
            End If
            vtipButton.Image = Nothing
            subMRComObject(vtipButton.Image)
            System.GC.Collect()
            Me.Controls.Remove(vtipButton)
            ' The tooltip entry is cleared before the button is disposed.
            gToolTip.SetToolTip(vtipButton, Nothing)
            vtipButton.Dispose()
        Catch ex As Exception
            MsgBox("[RemoveButton]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vtipButton = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' パネル内にあるボタンの高さ，幅を取得
    ''' </summary>
    ''' <param name="pintMaxRow">行数</param>
    ''' <param name="pintMaxCol">列数</param>
    ''' <remarks></remarks>
    Private Sub subGetButtonCnt(ByRef pintMaxRow As Integer, ByRef pintMaxCol As Integer)
        Try
            ' With no children it reports a 1x1 grid, which keeps the divisions in callers valid.
            If Me.Controls.Count = 0 Then
                pintMaxRow = 1
                pintMaxCol = 1
                Exit Sub
            End If
            ' Rows are as many whole button heights plus spacing as fit in the panel height, at
            ' least one. Example: height 100, ButtonHeight 32, ButtonSpace 0 gives 3 rows.
            pintMaxRow = Me.Height \ (pButtonHeight + pButtonSpace)
            If pintMaxRow = 0 Then pintMaxRow = 1
            ' Columns are the count divided by rows, rounded up: 7 buttons in 3 rows give 7\3=2
            ' plus one for the remainder, so 3 columns. Every child control counts, not only
            ' buttons.
            pintMaxCol = Me.Controls.Count \ pintMaxRow
            If Me.Controls.Count Mod pintMaxRow > 0 Then
                pintMaxCol = pintMaxCol + 1
            End If
        Catch ex As Exception
            MsgBox("[subGetButtonCnt]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' パネル内にあるボタンの最大高さ，幅を取得
    ''' </summary>
    ''' <param name="pintMaxRow">行数</param>
    ''' <param name="pintMaxCol">列数</param>
    ''' <param name="pintHeight">パネルの高さ</param>
    ''' <param name="pintWidth">パネルの幅</param>
    ''' <remarks></remarks>
    Private Sub subGetFormSize(ByVal pintMaxRow As Integer, ByVal pintMaxCol As Integer, ByRef pintHeight As Integer, ByRef pintWidth As Integer)
        Try
            'パネルの最大高さ
            If (pButtonHeight + pButtonSpace) * pintMaxRow < Me.Height Then
                pintHeight = Me.Height
            Else
                pintHeight = (pButtonHeight + pButtonSpace) * pintMaxRow
            End If
            If (pButtonMinWidth + pButtonSpace) * pintMaxCol < Me.Width Then
                pintWidth = Me.Width
            Else
                pintWidth = (pButtonMinWidth + pButtonSpace) * pintMaxCol
            End If
        Catch ex As Exception
            MsgBox("[subGetFormSize]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ボタン高さ，幅を取得
    ''' </summary>
    ''' <param name="pintMaxRow">行数</param>
    ''' <param name="pintMaxCol">列数</param>
    ''' <param name="pintHeight">ボタン高さ</param>
    ''' <param name="pintWidth">ボタン幅</param>
    ''' <remarks></remarks>
    Private Sub subGetButtonSize(ByVal pintMaxRow As Integer, ByVal pintMaxCol As Integer, ByRef pintHeight As Integer, ByRef pintWidth As Integer)
        Try
            '各ボタンの大きさ
            pintHeight = pButtonHeight
            ' Icon-only buttons ignore the panel width and are exactly ButtonMinWidth wide.
            If pButtonIconOnly Then
                pintWidth = pButtonMinWidth
                Exit Sub
            End If
            ' Otherwise the panel width is shared equally among columns, less the spacing.
            ' Example: width 300, 3 columns, spacing 0 gives 100; width 500 with 2 columns gives
            ' 250, which the maximum below cuts to 120.
            pintWidth = Me.Width \ pintMaxCol - pButtonSpace
            If pintWidth < pButtonMinWidth Then
                pintWidth = pButtonMinWidth
            End If
            If pintWidth > pButtonMaxWidth Then
                pintWidth = pButtonMaxWidth
            End If
        Catch ex As Exception
            MsgBox("[subGetButtonSize]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 表示可能なテキストを得る
    ''' </summary>
    ''' <param name="pobjControl">該当コントロール</param>
    ''' <param name="pstrFullText">タイトル</param>
    ''' <param name="pstrText">表示テキスト</param>
    ''' <remarks></remarks>
    Private Sub subGetShowText(ByVal pobjControl As Control, ByVal pstrFullText As String, ByRef pstrText As String)
        Dim i As Integer
        Dim vStrCell As String
        Dim vObjPic As New PictureBox   'ダミー宣言
        Dim vObjGra As Graphics
        Dim vSize As New SizeF
        Try
            ' A throwaway PictureBox supplies a Graphics object just for measuring text in the
            ' target control's font.
            vObjGra = vObjPic.CreateGraphics()

            vStrCell = ""
            ' Each character is tried in turn and kept only if the text so far plus a 10-pixel
            ' margin fits the control's width. A character that does not fit is dropped, and the
            ' following ones are still tried.
            For i = 1 To Len(pstrFullText)
                vStrCell = vStrCell & Mid(pstrFullText, i, 1)

                '文字列の幅を測定する
                vSize = vObjGra.MeasureString(vStrCell, pobjControl.Font)
                If vSize.Width + 10 > pobjControl.Width Then
                    vStrCell = Mid(vStrCell, 1, Len(vStrCell) - 1)
                End If
            Next
            pstrText = vStrCell
        Catch ex As Exception
            MsgBox("[subGetShowText]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally
            vSize = Nothing
            vObjGra = Nothing
            vObjPic = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' COMオブジェクト開放
    ''' </summary>
    ''' <param name="objCom">開放するオブジェクト</param>
    ''' <remarks></remarks>
    Private Sub subMRComObject(ByRef objCom As Object)
        Try
            ' Any exception from the release is swallowed.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
        Catch
        Finally
            ' The caller's variable is set to Nothing whether or not the release succeeded.
            objCom = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' パネルサイズ変更時
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub BtnReSize()
        Dim vintX As Integer
        Dim vintButtonHeight As Integer
        Dim vintButtonWidth As Integer
        Dim vintY As Integer
        Dim vintCol As Integer
        Dim vintMaxRow As Integer
        Dim vintMaxCol As Integer
        Try
            ' Rows are computed even with no children, but placement runs only when there is at
            ' least one child.
            Call subGetButtonCnt(vintMaxRow, vintMaxCol)

            If Me.Controls.Count > 0 Then

                Call subGetButtonSize(vintMaxRow, vintMaxCol, vintButtonHeight, vintButtonWidth)

                'この順に設定しないと不具合発生
                vintY = 1
                vintCol = 1
                ' Buttons fill each column top to bottom in child-index order before the next
                ' column starts. This is the same order the drop hit test in myButton_MouseUp
                ' assumes.
                For vintX = 0 To Me.Controls.Count - 1
                    With Me.Controls(vintX)
                        ' Example: with 3 rows, index 4 is the fifth button; vintY wraps after
                        ' index 2, so it lands in column 2, row 2.
                        If vintY > vintMaxRow Then
                            vintY = 1
                            vintCol = vintCol + 1
                        End If
                        ' Cells are a full button plus spacing apart. With 100x32 buttons and no
                        ' spacing, column 2, row 2 is placed at (100, 32).
                        .Location = New Point((vintButtonWidth + pButtonSpace) * (vintCol - 1), (vintButtonHeight + pButtonSpace) * (vintY - 1))
                        .Size = New Size(vintButtonWidth, vintButtonHeight)
                    End With
                    vintY = vintY + 1
                Next
            End If
        Catch ex As Exception
            MsgBox("[Belrinex_ButtonPanel_Resize]:" & ex.Message, _
                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, _
                    "Belrinex_ButtonPanel")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 背景に画像を設定
    ''' デザインモードでプロパティから設定しても表示されない
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Nothing is drawn when no image is set; otherwise the image is stretched to the control's
        ' current size, ignoring its aspect ratio.
        If Not IsNothing(BackImage) Then
            e.Graphics.DrawImage(BackImage, 0, 0, Me.Width, Me.Height)
        End If
    End Sub
End Class
