' Implements a panel control that lays out small icon buttons in a grid and reports user actions
' on them as events. Each event carries the icon's position in the Controls collection. The host
' adds icons with AddIcon, sizes the panel with GetFixSize and calls BtnResize, which, like the
' Resize handler, places each button by its child index: row by row in Horizontal mode, column by
' column in Vertical mode. Releasing a left-dragged icon hit-tests the release point against the
' same grid, moves the button to the found child index and raises IconMove. Dropped files and
' folders, and commands from one shared context menu, are reported through the other events.
Option Strict Off
Option Explicit On

Public Class RalviVia

    ''' <summary>
    ''' Every Index in these events is a child index in Me.Controls, which is also the order
    ''' BtnResize lays icons out in. The value a handler writes back to the ByRef Index of IconClick
    ''' is not read afterwards.
    ''' </summary>
    Public Event IconClick(ByVal IconPanel As RalviVia, ByRef Index As Integer)
    Public Event IconDragDrop(ByVal IconPanel As RalviVia, ByVal FileName() As String, ByVal FilePath() As String)
    ''' <summary>
    ''' FromIndex and ToIndex are the dragged button's child index before and after SetChildIndex in
    ''' myIcon_MouseUp.
    ''' </summary>
    Public Event IconMove(ByVal IconPanel As RalviVia, ByVal FromIndex As Integer, ByVal ToIndex As Integer)
    Public Event MenuPropertyClick(ByVal IconPanel As RalviVia, ByVal Index As Integer)
    Public Event MenuRemoveClick(ByVal IconPanel As RalviVia, ByVal Index As Integer)
    Public Event MenuGroupClick(ByVal IconPanel As RalviVia, ByVal IconIndex As Integer, ByVal GroupIndex As Integer)

    Public Enum enmViewMode
        Horizontal = 1
        Vertical = 2
    End Enum

    ''' <summary>
    ''' Drawn stretched over the whole control in OnPaint; while it is Nothing, OnPaint draws
    ''' nothing.
    ''' </summary>
    Public BackImage As Image = Nothing

    Const gconIconWidth As Integer = 24 'アイコンの幅
    Const gconIconHeight As Integer = 24 'アイコンの高さ
    ''' <summary>
    ''' The step of 25 pixels, icon size plus one gap, is the cell pitch shared by BtnResize,
    ''' GetFixSize, subGetIconCnt and the drop hit test, so changing one constant moves all of them
    ''' together.
    ''' </summary>
    Const gconIconSpace As Integer = 1 'アイコンの隙間
    '1アイコンの必要な大きさ＝アイコンサイズ(24*24)+隙間(1*2)=25*25

    Dim gmenuIcon As ContextMenu
    ''' <summary>
    ''' A single context menu and tooltip are shared by every icon button, so the menu handlers find
    ''' the clicked icon through SourceControl.
    ''' </summary>
    Dim gToolTip As ToolTip

    ''' <summary>
    ''' Set by a left mouse-button press on an icon and cleared on mouse-up; while it is set,
    ''' MouseMove shows the move cursor.
    ''' </summary>
    Dim gMflg As Boolean 'クリックフラグ

    <System.ComponentModel.DefaultValue(enmViewMode.Horizontal), System.ComponentModel.Description("アイコンを表示する方向")> _
    Public Property ViewMode() As enmViewMode
        Get
            Return pintViewMode
        End Get
        Set(ByVal Value As enmViewMode)
            ' The setter only stores the mode; existing icons keep their places until BtnResize
            ' runs again.
            pintViewMode = Value
        End Set
    End Property
    Protected pintViewMode As enmViewMode = enmViewMode.Horizontal 'アイコン表示方向

    Public Sub New()
        MyBase.New()

        'また、InitializeComponent() 呼び出しの後で初期化を追加します。
        InitializeComponent()

        '　ダブルバッファリングを有効にする
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        '　独自に描画する
        Me.SetStyle(ControlStyles.UserPaint, True)
        ' With UserPaint and AllPaintingInWmPaint, all painting, background included, goes through
        ' OnPaint, and DoubleBuffer keeps the stretched back image from flickering.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        'menu
        Dim mitem As MenuItem
        ' Property and Delete are the first two items; ShowMenuGroup later appends the group
        ' submenu after them.
        gmenuIcon = New ContextMenu
        mitem = New MenuItem("プロパティ")
        gmenuIcon.MenuItems.Add(mitem)
        AddHandler mitem.Click, AddressOf menuProperty_Click

        mitem = New MenuItem("削除")
        gmenuIcon.MenuItems.Add(mitem)
        AddHandler mitem.Click, AddressOf menuRemove_Click

        gToolTip = New ToolTip

    End Sub

    ''' <summary>
    ''' Each size change re-lays out the icons, because the row or column count depends on the
    ''' panel's width or height.
    ''' </summary>
    Private Sub RalviVia_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        BtnResize()
    End Sub

    Private Sub RalviVia_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        Try
            'ドラッグされているデータがファイルならば、ドロップ効果をコピーにする

            If e.Data.GetDataPresent(DataFormats.FileDrop) = True Then

                ' Only file-drop data is accepted; any other format gets no drop effect, so no
                ' DragDrop follows for it.
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            MsgBox("[RalviVia_DragEnter]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds parallel arrays of display names and full paths, one entry per dropped item, and
    ''' raises IconDragDrop once for the whole drop.
    ''' </summary>
    Private Sub RalviVia_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        'ドロップされたすべてのファイル名を取得する
        Dim fileName() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

        Dim ii, jj As Integer
        Dim oAttr As FileAttribute

        Try
            Dim strDirList() As String
            Dim strFilePath() As String
            Dim strFileName() As String
            Dim strSpr() As Char

            ReDim strFilePath(UBound(fileName))
            ReDim strFileName(UBound(fileName))

            For ii = 0 To UBound(fileName)
                ' If GetAttr fails, for example for a path that no longer exists, the catch below
                ' shows the message and no event is raised for any of the dropped items.
                oAttr = GetAttr(fileName(ii))
                If (oAttr And FileAttribute.Directory) = FileAttribute.Directory Then
                    '-------------------
                    '選択がフォルダだった場合
                    '-------------------
                    strSpr = "\"
                    ' A folder path may end with a backslash, so the loop scans segments from the
                    ' end and stops at the last non-blank one: "C:\Tools\" gives "Tools". If every
                    ' segment after the first is blank, the loop leaves jj at 0, so "C:\" yields
                    ' "C:".
                    strDirList = fileName(ii).Split(strSpr)
                    For jj = UBound(strDirList) To 1 Step -1
                        If strDirList(jj).Trim <> "" Then
                            Exit For
                        End If
                    Next
                    strFilePath(ii) = fileName(ii)
                    strFileName(ii) = strDirList(jj)
                    '-------------------
                Else
                    strFilePath(ii) = fileName(ii)
                    ' Plain files use the last path component, so "C:\a\b.txt" becomes "b.txt".
                    strFileName(ii) = System.IO.Path.GetFileName(strFilePath(ii))
                End If
            Next

            ' The handler is attached with Handles MyBase.DragDrop, so sender is this panel
            ' itself.
            RaiseEvent IconDragDrop(sender, strFileName, strFilePath)

        Catch ex As Exception
            MsgBox("[RalviVia_DragDrop]:" & ex.Message & vbCrLf & _
                   "不正なファイルをドラッグしました" _
                   , MsgBoxStyle.Critical, "RalviVia")
        Finally
            oAttr = Nothing
            fileName = Nothing
        End Try

    End Sub

    Private Sub RalviVia_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            gmenuIcon.Dispose()
            gToolTip.Dispose()
        Catch ex As Exception
            MsgBox("[RalviVia_Disposed]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try
    End Sub

    Private Sub myIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intIdx As Integer
        Try
            ' The index comes from the clicked button's current position in Controls, so it
            ' follows any earlier moves and removals.
            intIdx = Me.Controls.GetChildIndex(sender)

            RaiseEvent IconClick(Me, intIdx)
        Catch ex As Exception
            MsgBox("[myIcon_Click]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Only the left button starts a drag; right-button presses leave the flag alone so the context
    ''' menu can open.
    ''' </summary>
    Private Sub myIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                gMflg = True
            End If
        Catch ex As Exception
            MsgBox("[myIcon_MouseDown]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_ButtonPanel")
        End Try
    End Sub

    Private Sub myIcon_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If gMflg = True Then
                'カーソルを十字に変える
                Me.Cursor = Cursors.SizeAll
            Else
                '通常のカーソル形用に戻す
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            MsgBox("[myIcon_MouseMove]:" & ex.Message, MsgBoxStyle.Critical, "Belrinex_ButtonPanel")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the grid slot under the release point and moves the pressed button there. A release in
    ''' place usually hits the button's own slot and ends without a move.
    ''' </summary>
    Private Sub myIcon_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim intRow As Integer, intCol As Integer
        Dim ii As Integer, jj As Integer
        Dim intSlot As Integer
        Dim intToIdx As Integer, intFmIdx As Integer
        Dim intX As Integer, intY As Integer
        Dim objbtn As System.Windows.Forms.Button

        Try
            gMflg = False
            Me.Cursor = Cursors.Default

            objbtn = sender
            ' Each icon must be a Button in Me.Controls; its current child index is the FromIndex
            ' reported by IconMove.
            intFmIdx = Me.Controls.GetChildIndex(objbtn)

            ' The row and column counts come from the panel's current height and width, not from
            ' the number of icons.
            Call subGetIconCnt(intRow, intCol)
            '-------------------------------------
            '移動先を求める
            '-------------------------------------
            intSlot = 0

            Select Case pintViewMode
                Case Is = enmViewMode.Horizontal
                    For ii = 1 To intRow
                        If intSlot > 0 Then
                            Exit For
                        End If
                        For jj = 1 To intCol
                            ' e is relative to the pressed button, so adding its Location turns
                            ' the point into panel coordinates.
                            intX = objbtn.Location.X + e.X
                            intY = objbtn.Location.Y + e.Y

                            ' Horizontal slots are numbered row-major from 1. Releasing inside a
                            ' cell's 24-pixel body picks that cell; releasing on its trailing
                            ' 1-pixel gap picks the next one. With 4 columns, a release at (60,30)
                            ' falls in row 2 (25..50) and column 3 (50..74), giving slot 4*1+3 =
                            ' 7.
                            If intY >= (gconIconHeight + gconIconSpace) * (ii - 1) And intY <= (gconIconHeight + gconIconSpace) * ii Then
                                If intX >= (gconIconWidth + gconIconSpace) * (jj - 1) And intX <= (gconIconWidth + gconIconSpace) * jj - gconIconSpace Then
                                    intSlot = (intCol * (ii - 1)) + jj
                                    ' Only the inner loop ends here; the outer loop stops on its
                                    ' next pass because intSlot is then above 0.
                                    Exit For 'FOR ROOP :　内側だけを抜ける
                                ElseIf intX >= (gconIconWidth + gconIconSpace) * jj - gconIconSpace And intX <= (gconIconWidth + gconIconSpace) * jj Then
                                    intSlot = (intCol * (ii - 1)) + jj + 1
                                    Exit For 'FOR ROOP :　内側だけを抜ける
                                End If
                            End If

                        Next
                    Next
                Case Is = enmViewMode.Vertical
                    For jj = 1 To intCol
                        If intSlot > 0 Then
                            Exit For
                        End If
                        For ii = 1 To intRow
                            intX = objbtn.Location.X + e.X
                            intY = objbtn.Location.Y + e.Y

                            ' Vertical slots are numbered column-major from 1, with rows and
                            ' columns swapped. With 2 rows, a release at (30,10) lies in column 2
                            ' and row 1, giving slot 2*1+1 = 3.
                            If intX >= (gconIconWidth + gconIconSpace) * (jj - 1) And intX <= (gconIconWidth + gconIconSpace) * jj Then
                                If intY >= (gconIconHeight + gconIconSpace) * (ii - 1) And intY <= (gconIconHeight + gconIconSpace) * ii - gconIconSpace Then
                                    intSlot = (intRow * (jj - 1)) + ii
                                    Exit For 'FOR ROOP :　内側だけを抜ける
                                ElseIf intY >= (gconIconHeight + gconIconSpace) * ii - gconIconSpace And intY <= (gconIconHeight + gconIconSpace) * ii Then
                                    intSlot = (intRow * (jj - 1)) + ii + 1
                                    Exit For 'FOR ROOP :　内側だけを抜ける
                                End If
                            End If

                        Next
                    Next
            End Select

            ' A point outside every cell leaves slot 0, and slots past the last icon do not exist;
            ' both send the icon to the end. Otherwise the 1-based slot becomes a 0-based child
            ' index, so slot 7 becomes index 6.
            If intSlot = 0 Or intSlot > Me.Controls.Count Then
                intSlot = Me.Controls.Count - 1
            Else
                intSlot = intSlot - 1
            End If
            intToIdx = intSlot

            If intFmIdx = intToIdx Then
                Exit Sub
            End If

            ' Changing the child index reorders Controls, which is the order BtnResize uses to
            ' place icons.
            Me.Controls.SetChildIndex(sender, intToIdx)
            Me.Refresh()

            RaiseEvent IconMove(Me, intFmIdx, intToIdx)

        Catch ex As Exception
            MsgBox("[myIcon_MouseUp]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objbtn = Nothing
        End Try

    End Sub

    Private Sub menuProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objmenu As System.Windows.Forms.ContextMenu
        Dim objbtn As System.Windows.Forms.Button
        Dim intIdx As Integer
        Try
            ' The menu item's Parent is the shared ContextMenu. This is reached late-bound under
            ' Option Strict Off, and the menu's SourceControl is the icon button the menu was
            ' opened on.
            objmenu = sender.Parent
            objbtn = CType(objmenu.SourceControl, System.Windows.Forms.Button)
            intIdx = Me.Controls.GetChildIndex(objbtn)
            RaiseEvent MenuPropertyClick(Me, intIdx)

        Catch ex As Exception
            MsgBox("[menuProperty_Click]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objbtn = Nothing
            objmenu = Nothing
        End Try

    End Sub

    Private Sub menuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objmenu As System.Windows.Forms.ContextMenu
        Dim objbtn As System.Windows.Forms.Button
        Dim intIdx As Integer
        Try
            ' Same lookup as the property command; the handler of MenuRemoveClick decides whether
            ' to call RemoveIcon.
            objmenu = sender.Parent
            objbtn = CType(objmenu.SourceControl, System.Windows.Forms.Button)
            intIdx = Me.Controls.GetChildIndex(objbtn)
            RaiseEvent MenuRemoveClick(Me, intIdx)

        Catch ex As Exception
            MsgBox("[menuRemove_Click]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objbtn = Nothing
            objmenu = Nothing
        End Try

    End Sub

    Private Sub menuGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objmenu As System.Windows.Forms.ContextMenu
        Dim objbtn As System.Windows.Forms.Button
        Dim objGmenu As System.Windows.Forms.MenuItem, objmItem As System.Windows.Forms.MenuItem
        Dim intIdx As Integer, intGIdx As Integer
        Try
            ' The clicked item sits two levels down: group item, then the group submenu, then the
            ' context menu. Its Index within the submenu is the position of that name in the array
            ' given to ShowMenuGroup.
            objGmenu = CType(sender, System.Windows.Forms.MenuItem)
            objmItem = CType(objGmenu.Parent, System.Windows.Forms.MenuItem)
            objmenu = CType(objmItem.Parent, System.Windows.Forms.ContextMenu)

            objbtn = CType(objmenu.SourceControl, System.Windows.Forms.Button)
            intIdx = Me.Controls.GetChildIndex(objbtn)
            intGIdx = objGmenu.Index

            RaiseEvent MenuGroupClick(Me, intIdx, intGIdx)
        Catch ex As Exception
            MsgBox("[menuGroup_Click]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objmItem = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing or empty array leaves the menu unchanged. Otherwise each call appends one more
    ''' group submenu, with one item per array element in array order.
    ''' </summary>
    Public Sub ShowMenuGroup(ByVal pstrGroup() As String)
        Dim ii As Integer
        Dim objmenu As MenuItem
        Dim objBaseMenu As MenuItem
        Try
            If pstrGroup Is Nothing Then
                Exit Sub
            End If
            If Not (pstrGroup.Length > 0) Then
                Exit Sub
            End If

            objBaseMenu = New MenuItem("グループ間移動")
            For ii = LBound(pstrGroup) To UBound(pstrGroup)
                objmenu = New MenuItem(pstrGroup(ii))
                objBaseMenu.MenuItems.Add(objmenu)
                AddHandler objmenu.Click, AddressOf menuGroup_Click
            Next

            gmenuIcon.MenuItems.Add(objBaseMenu)
        Catch ex As Exception
            MsgBox("[ShowMenuGroup]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' With pstrFlg "0" the name is used as given; any other flag removes every occurrence of
    ''' pstrReplace from it before use. The new button is appended, so its child index equals the
    ''' icon count before the call.
    ''' </summary>
    Public Sub AddIcon(ByVal pstrFileName As String, ByVal pimgIcon As Image, _
                       Optional ByVal pstrFlg As String = "0", Optional ByVal pstrReplace As String = "")
        Dim strName As String
        Dim objBtn As System.Windows.Forms.Button
        Try
            If pstrFlg = "0" Then
                strName = pstrFileName
            Else
                strName = Replace(pstrFileName, pstrReplace, "")
            End If


            objBtn = New System.Windows.Forms.Button
            With objBtn
                .Anchor = (AnchorStyles.Top Or AnchorStyles.Left)
                ' The stored Name gets five leading spaces; the tooltip set below shows the name
                ' without them.
                .Name = Space(5) & strName
                .FlatStyle = System.Windows.Forms.FlatStyle.Popup
                ' AddIcon does not set a Location; BtnResize places the button according to its
                ' child index.
                .ContextMenu = gmenuIcon
                .Image = pimgIcon
                .ImageAlign = ContentAlignment.MiddleCenter
                ' The layout and hit test assume a 25-pixel pitch.
                .Size = New System.Drawing.Size(gconIconWidth, gconIconHeight)
                .TabStop = False
            End With
            Me.Controls.Add(objBtn)
            gToolTip.SetToolTip(objBtn, strName)

            ' The same four handlers serve every icon, so each one identifies its button through
            ' sender.
            AddHandler objBtn.Click, AddressOf myIcon_Click
            AddHandler objBtn.MouseUp, AddressOf myIcon_MouseUp
            AddHandler objBtn.MouseDown, AddressOf myIcon_MouseDown
            AddHandler objBtn.MouseMove, AddressOf myIcon_MouseMove

            Me.Refresh()
        Catch ex As Exception
            MsgBox("[AddIcon]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Disposes and detaches the icon image but keeps the button, so child indices and the tooltip
    ''' stay unchanged.
    ''' </summary>
    Public Sub ClearIcon(ByVal pintIndex As Integer)
        Dim objBtn As System.Windows.Forms.Button
        Try
            objBtn = CType(Me.Controls.Item(pintIndex), System.Windows.Forms.Button)
            If objBtn.Image Is Nothing Then
            Else
                objBtn.Image.Dispose()
            End If
            objBtn.Image = Nothing
            ' Passing the Image property ByRef means the helper's final assignment of Nothing is
            ' written back to the property.
            Me.subMRComObject(objBtn.Image)
            GC.Collect()
        Catch ex As Exception
            MsgBox("[ClearIcon]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objBtn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces only the image and tooltip; the button's Name and position are unchanged.
    ''' </summary>
    Public Sub ResetIcon(ByVal pintIndex As Integer, ByVal pimgIcon As Image, ByVal pstrFileName As String)
        Dim objBtn As System.Windows.Forms.Button
        Try
            objBtn = CType(Me.Controls.Item(pintIndex), System.Windows.Forms.Button)

            gToolTip.SetToolTip(objBtn, pstrFileName)

            objBtn.Image = pimgIcon
        Catch ex As Exception
            MsgBox("[ResetIcon]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objBtn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Removing a button shifts every later icon's child index down by one, so indices held by the
    ''' host must be adjusted.
    ''' </summary>
    Public Sub RemoveIcon(ByVal pintIndex As Integer)
        Dim objBtn As System.Windows.Forms.Button
        Try
            objBtn = CType(Me.Controls.Item(pintIndex), System.Windows.Forms.Button)
            If objBtn.Image Is Nothing Then
            Else
                objBtn.Image.Dispose()
            End If
            objBtn.Image = Nothing
            Me.subMRComObject(objBtn.Image)
            GC.Collect()

            Me.Controls.Remove(objBtn)
            ' The tooltip entry is cleared before the button is disposed, so the shared ToolTip no
            ' longer holds the button.
            gToolTip.SetToolTip(objBtn, Nothing)
            objBtn.Dispose()
        Catch ex As Exception
            MsgBox("[RemoveIcon]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally
            objBtn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' In Horizontal mode the width is kept fixed and rows are added until every icon fits;
    ''' Vertical mode does the same with height and columns. Each count then becomes pixels as 25
    ''' per cell plus 2 per cell plus 1. Four columns give 25*4 + 9 = 109 wide, and three rows give
    ''' 75 + 7 = 82 high.
    ''' </summary>
    Public Sub GetFixSize(ByRef pintWidth As Integer, ByRef pintHeight As Integer)
        '=============================================
        '使用するPanel幅＆高さを求める
        Dim intMaxRow As Integer
        Dim intMaxCol As Integer
        Try
            Select Case pintViewMode
                Case Is = enmViewMode.Horizontal
                    intMaxCol = Me.Width \ (gconIconWidth + gconIconSpace)
                    ' A panel narrower than one cell still counts one column, which also keeps the
                    ' integer division below from dividing by zero.
                    If intMaxCol = 0 Then
                        intMaxCol = 1
                    End If
                    intMaxRow = Me.Controls.Count \ intMaxCol

                    ' A row is added only for a partial last row: 8 icons in 4 columns give 2
                    ' rows, and 9 give 3.
                    If (Me.Controls.Count Mod intMaxCol) > 0 Then
                        intMaxRow = intMaxRow + 1
                    End If
                Case Is = enmViewMode.Vertical
                    intMaxRow = Me.Height \ (gconIconHeight + gconIconSpace)
                    If intMaxRow = 0 Then
                        intMaxRow = 1
                    End If
                    intMaxCol = Me.Controls.Count \ intMaxRow

                    ' With no icons the count here is 0, so the returned height in Horizontal
                    ' mode, or width in Vertical mode, is just 1.
                    If (Me.Controls.Count Mod intMaxRow) > 0 Then
                        intMaxCol = intMaxCol + 1
                    End If
            End Select
            pintWidth = ((gconIconWidth + gconIconSpace) * intMaxCol) + ((intMaxCol * 2) + 1)
            pintHeight = ((gconIconHeight + gconIconSpace) * intMaxRow) + ((intMaxRow * 2) + 1)

        Catch ex As Exception
            MsgBox("[GetFixSize]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns how many whole 25-pixel cells fit the panel, at least 1 each. A 110 by 60 panel
    ''' gives 4 columns and 2 rows; an empty panel always reports 1 by 1.
    ''' </summary>
    Private Sub subGetIconCnt(ByRef pintMaxRow As Integer, ByRef pintMaxCol As Integer)
        '=============================================
        '　(panel)の大きさから行、列数を返す
        '=============================================
        Try
            If (Me.Controls.Count = 0) Then
                pintMaxRow = 1
                pintMaxCol = 1
                Exit Sub
            End If
            pintMaxRow = Me.Height \ (gconIconHeight + gconIconSpace)
            If pintMaxRow = 0 Then
                pintMaxRow = 1
            End If
            pintMaxCol = Me.Width \ (gconIconWidth + gconIconSpace)
            If pintMaxCol = 0 Then
                pintMaxCol = 1
            End If

        Catch ex As Exception
            MsgBox("[subGetIconCnt]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Any exception from ReleaseComObject is ignored, and the ByRef argument is always left as
    ''' Nothing.
    ''' </summary>
    Private Sub subMRComObject(ByRef objCom As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
        Catch
        Finally
            objCom = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Horizontal mode fills rows left to right and wraps when the column counter passes the column
    ''' count. Rows are not limited by height, so extra icons continue below the visible area. With
    ''' 4 columns, index 5 lands at cell (2,2), which is location (25,25).
    ''' </summary>
    Public Sub BtnResize()
        Dim ii As Integer
        Dim intX As Integer, intY As Integer
        Dim intCntX As Integer, intCntY As Integer
        Dim objCont As System.Windows.Forms.Control

        '=============================================
        '横−上から下へ
        '縦−左から右へ
        '（アイコン数には影響しない）
        '=============================================
        Try
            ' subGetIconCnt returns rows then columns, so the Y counter receives the row count and
            ' the X counter the column count.
            Call subGetIconCnt(intCntY, intCntX)

            If Me.Controls.Count > 0 Then
                intY = 1
                intX = 1

                Select Case pintViewMode
                    Case Is = enmViewMode.Horizontal
                        For ii = 0 To Me.Controls.Count - 1
                            objCont = Me.Controls.Item(ii)
                            If intX > intCntX Then
                                intX = 1
                                intY = intY + 1
                            End If
                            objCont.Location = New Point(((gconIconWidth + gconIconSpace) * (intX - 1)), ((gconIconHeight + gconIconSpace) * (intY - 1)))
                            objCont = Nothing
                            intX = intX + 1
                        Next

                    Case Is = enmViewMode.Vertical
                        For ii = 0 To Me.Controls.Count - 1
                            objCont = Me.Controls.Item(ii)
                            ' Vertical mode fills columns top to bottom and starts a new column
                            ' once the row counter passes the panel's row count; columns are not
                            ' limited by width.
                            If intY > intCntY Then
                                intY = 1
                                intX = intX + 1
                            End If
                            objCont.Location = New Point(((gconIconWidth + gconIconSpace) * (intX - 1)), ((gconIconHeight + gconIconSpace) * (intY - 1)))
                            objCont = Nothing
                            intY = intY + 1
                        Next
                End Select

            End If


        Catch ex As Exception
            MsgBox("[RalviVia_Resize]:" & ex.Message, MsgBoxStyle.Critical, "RalviVia")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Draws only the back image, stretched to the control's current size.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not IsNothing(BackImage) Then
            e.Graphics.DrawImage(BackImage, 0, 0, Me.Width, Me.Height)
        End If
    End Sub

End Class
