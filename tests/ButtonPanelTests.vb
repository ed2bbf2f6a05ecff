''' <summary>
''' Exercises the button panel inside a shown 300 by 100 host form. It covers column layout and
''' width limits, caption fitting and tooltips, clicks, file drops, drag reordering, context-menu
''' events, clearing, resetting and removing, background painting and disposal. Each event handler
''' appends one line to Log, so each test compares the exact order and arguments of the events
''' raised. xUnit builds a new instance per test, and Dispose closes that test's form.
''' </summary>
Public Class ButtonPanelTests
    Implements IDisposable

    Private WithEvents Panel As New ButtonPanel
    ''' <summary>
    ''' Host sets the panel to 300 by 100 and shows a form 100 larger in each direction.
    ''' </summary>
    Private ReadOnly Frm As Form = Host(Panel, 300, 100)
    Private ReadOnly Log As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
    End Sub

    Private Sub AddButtons(ByVal pintCount As Integer)
        For i As Integer = 0 To pintCount - 1
            Panel.AddButton("B" & i, Icon(Color.Blue))
        Next
        ' AddButtons ends with BtnReSize, so tests can read bounds straight after it.
        Panel.BtnReSize()
    End Sub

    Private Sub Panel_ButtonClick(ByVal p As ButtonPanel, ByRef Index As Integer) Handles Panel.ButtonClick
        Log.Add("ButtonClick " & Index)
    End Sub
    Private Sub Panel_ButtonDragDrop(ByVal p As ButtonPanel, ByVal FileName() As String, ByVal FilePath() As String) Handles Panel.ButtonDragDrop
        Log.Add("ButtonDragDrop " & String.Join("|", FileName) & " " & String.Join("|", FilePath))
    End Sub
    Private Sub Panel_ButtonMove(ByVal p As ButtonPanel, ByVal FromIndex As Integer, ByVal ToIndex As Integer) Handles Panel.ButtonMove
        Log.Add("ButtonMove " & FromIndex & " " & ToIndex)
    End Sub
    Private Sub Panel_MenuPropertyClick(ByVal p As ButtonPanel, ByVal Index As Integer) Handles Panel.MenuPropertyClick
        Log.Add("MenuPropertyClick " & Index)
    End Sub
    Private Sub Panel_MenuRemoveClick(ByVal p As ButtonPanel, ByVal Index As Integer) Handles Panel.MenuRemoveClick
        Log.Add("MenuRemoveClick " & Index)
    End Sub
    Private Sub Panel_MenuGroupClick(ByVal p As ButtonPanel, ByVal ButtonIndex As Integer, ByVal GroupIndex As Integer) Handles Panel.MenuGroupClick
        Log.Add("MenuGroupClick " & ButtonIndex & " " & GroupIndex)
    End Sub

    <Fact>
    Public Sub LaysOutColumnByColumnWithWidthClamped()
        ' 高さ 100 / 32 = 3 行、7 個で 3 列、幅 300 \ 3 = 100
        AddButtons(7)
        ' Seven buttons in 3 rows of 32 fill column by column. Index 2 is the third row of the
        ' first column (y 64), index 3 starts column two at x 100, and index 6 starts column three
        ' at x 200.
        Assert.Equal(New Rectangle(0, 64, 100, 32), Panel.Controls(2).Bounds)
        Assert.Equal(New Point(100, 0), Panel.Controls(3).Location)
        Assert.Equal(New Point(200, 0), Panel.Controls(6).Location)

        Panel.ButtonMaxWidth = 80
        Panel.BtnReSize()
        ' With the width capped at 80, column two starts at x 80 instead of 100.
        Assert.Equal(New Rectangle(80, 0, 80, 32), Panel.Controls(3).Bounds)

        ' Space 4 adds to both pitches: rows step 32 + 4 = 36 and columns step 110 + 4 = 114.
        ' Index 3, in the second row of the second column, therefore lands at (114, 36).
        Panel.ButtonMinWidth = 110
        Panel.ButtonMaxWidth = 200
        Panel.ButtonSpace = 4
        Panel.BtnReSize()
        ' 100 \ 36 = 2 行、4 列、300 \ 4 - 4 = 71 は最小幅 110 に
        Assert.Equal(New Rectangle(114, 36, 110, 32), Panel.Controls(3).Bounds)

        Panel.ButtonMinWidth = 300
        Panel.BtnReSize()
        ' The minimum of 300 is above the maximum of 200, and the width ends at 200, so the
        ' maximum wins.
        Assert.Equal(200, Panel.Controls(0).Width)
    End Sub

    <Fact>
    Public Sub CaptionFlagStripsTextAndTooltipShowsCaption()
        Panel.AddButton("a_b", Nothing)
        ' With the extra "1" and "_" arguments, the underscore is dropped from the shown text and
        ' from the tooltip. A plain add keeps "a_b".
        Panel.AddButton("c_d", Nothing, "1", "_")
        Panel.BtnReSize()
        Assert.Equal("a_b", Panel.Controls(0).Text)
        Assert.Equal("cd", Panel.Controls(1).Text)
        Assert.Equal("cd", TipOf(Panel, Panel.Controls(1)))
    End Sub

    <Fact>
    Public Sub IconOnlyShowsIconAtMinWidth()
        Dim img As Image = Icon(Color.Red)
        Panel.ButtonIconOnly = True
        Panel.AddButton("Caption", img)
        Panel.BtnReSize()
        Dim btn As Button = CType(Panel.Controls(0), Button)
        Assert.Equal("", btn.Text)
        Assert.Same(img, btn.Image)
        ' The icon-only button shows the image with empty text at width 32, and the caption moves
        ' to the tooltip.
        Assert.Equal(32, btn.Width)
        Assert.Equal("Caption", TipOf(Panel, btn))
    End Sub

    <Fact>
    Public Sub CaptionIsFittedToButtonWidth()
        Const strCaption As String = "Report 2026"
        Panel.AddButton(strCaption, Nothing)
        ' No BtnReSize here: changing the panel width alone is enough to shorten the shown
        ' caption, which must still not be empty.
        Panel.Width = 50
        Dim strShort As String = Panel.Controls(0).Text
        Assert.True(strShort.Length > 0 And strShort.Length < strCaption.Length, strShort)
        Panel.Width = 300
        Assert.Equal(strCaption, Panel.Controls(0).Text)
        ' The tooltip always carries the full caption, even while the text was cut.
        Assert.Equal(strCaption, TipOf(Panel, Panel.Controls(0)))
    End Sub

    <Fact>
    Public Sub ClickRaisesButtonClick()
        AddButtons(3)
        ' The logged index is the button's position among the panel's controls.
        CType(Panel.Controls(1), Button).PerformClick()
        Assert.Equal({"ButtonClick 1"}, Log)
    End Sub

    <Fact>
    Public Sub DropRaisesNamesAndPaths()
        Dim strDir As String = DropFolder()
        ' DragEnter offers Copy for a file drop and None for plain text.
        Assert.Equal({DragDropEffects.Copy, DragDropEffects.None}, DragEnterEffects(Panel))
        Raise(Panel, "OnDragDrop", FileDrop(strDir & "\file.txt", strDir & "\folder\"))
        ' FileName gets the last path part, with the folder's trailing backslash left out.
        ' FilePath keeps each path as dropped, in drop order.
        Assert.Equal({"ButtonDragDrop file.txt|folder " & strDir & "\file.txt|" & strDir & "\folder\"}, Log)
    End Sub

    <Fact>
    Public Sub DragToAnotherSlotMovesButton()
        AddButtons(7)
        Dim btn As Control = Panel.Controls(0)
        ' (150, 40) は 2 列目 2 行目 = 4 番目
        Release(btn, 150, 40)
        ' Moving index 0 to 4 shifts the buttons in between down by one.
        Assert.Same(btn, Panel.Controls(4))
        ' 自分の位置では移動なし、空きの位置では最後へ
        Release(btn, 105, 37)
        Release(btn, 290, 90)
        Assert.Same(btn, Panel.Controls(6))
        ' Only two moves are logged: releasing over its own slot at (105, 37) raises nothing, and
        ' an empty slot sends the button to the end.
        Assert.Equal({"ButtonMove 0 4", "ButtonMove 4 6"}, Log)
    End Sub

    <Fact>
    Public Sub MenuItemsRaiseTheirEvents()
        AddButtons(3)
        Panel.ShowMenuGroup({"G0", "G1"})
        Dim btn As Control = Panel.Controls(2)
        ' Menu item 0 is property, 1 is remove, and 2 is the group submenu, whose entries follow
        ' the array given to ShowMenuGroup. Each event carries the clicked button's index.
        ClickMenu(btn, btn.ContextMenu.MenuItems(0))
        ClickMenu(btn, btn.ContextMenu.MenuItems(1))
        Assert.Equal("グループ間移動", btn.ContextMenu.MenuItems(2).Text)
        ClickMenu(btn, btn.ContextMenu.MenuItems(2).MenuItems(1))
        Assert.Equal({"MenuPropertyClick 2", "MenuRemoveClick 2", "MenuGroupClick 2 1"}, Log)
    End Sub

    <Fact>
    Public Sub ClearResetAndRemoveButtons()
        AddButtons(3)
        ' ClearButton blanks the text and image but keeps the button in place.
        Panel.ClearButton(0)
        Assert.Equal("", Panel.Controls(0).Text)
        Assert.Null(CType(Panel.Controls(0), Button).Image)
        Dim img As Image = Icon(Color.Green)
        Panel.ResetButton(1, "New", img)
        Assert.Equal("New", Panel.Controls(1).Text)
        Assert.Equal("New", TipOf(Panel, Panel.Controls(1)))
        Assert.Same(img, CType(Panel.Controls(1), Button).Image)
        Dim btn As Control = Panel.Controls(2)
        Panel.RemoveButton(1)
        Assert.Equal(2, Panel.Controls.Count)
        ' Removing index 1 moves the later button up to index 1.
        Assert.Same(btn, Panel.Controls(1))
    End Sub

    <Fact>
    Public Sub BackImageIsPaintedOverThePanel()
        Panel.BackImage = Icon(Color.Red)
        ' No buttons are added, so the pixel at (250, 80) comes from BackImage alone.
        Assert.Equal(Color.Red.ToArgb(), Painted(Panel).GetPixel(250, 80).ToArgb())
    End Sub

    <Fact>
    Public Sub DisposingThePanelEnds()
        AddButtons(3)
        Frm.Dispose()
        ' Disposing the host form disposes the panel with it.
        Assert.True(Panel.IsDisposed)
    End Sub

End Class
