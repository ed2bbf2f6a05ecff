''' <summary>
''' Exercises IconPanel inside a shown 100 by 100 host. It covers the row and column layout of
''' 24-pixel icons at a 25-pixel pitch, clicks, file drops, drag reordering in both view modes,
''' context-menu events, clearing, resetting and removing, GetFixSize, background painting and
''' disposal. Handlers log each event as one line, so each test compares the exact order and
''' arguments. xUnit builds a new instance per test, and Dispose closes its form.
''' </summary>
Public Class RalviViaTests
    Implements IDisposable

    Private WithEvents Panel As New IconPanel
    Private ReadOnly Frm As Form = Host(Panel, 100, 100)
    Private ReadOnly Log As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
    End Sub

    Private Sub AddIcons(ByVal pintCount As Integer)
        For i As Integer = 0 To pintCount - 1
            Panel.AddIcon("I" & i, Icon(Color.Blue))
        Next
        Panel.BtnResize()
    End Sub

    Private Sub Panel_IconClick(ByVal p As IconPanel, ByRef Index As Integer) Handles Panel.IconClick
        Log.Add("IconClick " & Index)
    End Sub
    Private Sub Panel_IconDragDrop(ByVal p As IconPanel, ByVal FileName() As String, ByVal FilePath() As String) Handles Panel.IconDragDrop
        Log.Add("IconDragDrop " & String.Join("|", FileName) & " " & String.Join("|", FilePath))
    End Sub
    Private Sub Panel_IconMove(ByVal p As IconPanel, ByVal FromIndex As Integer, ByVal ToIndex As Integer) Handles Panel.IconMove
        Log.Add("IconMove " & FromIndex & " " & ToIndex)
    End Sub
    Private Sub Panel_MenuPropertyClick(ByVal p As IconPanel, ByVal Index As Integer) Handles Panel.MenuPropertyClick
        Log.Add("MenuPropertyClick " & Index)
    End Sub
    Private Sub Panel_MenuRemoveClick(ByVal p As IconPanel, ByVal Index As Integer) Handles Panel.MenuRemoveClick
        Log.Add("MenuRemoveClick " & Index)
    End Sub
    Private Sub Panel_MenuGroupClick(ByVal p As IconPanel, ByVal IconIndex As Integer, ByVal GroupIndex As Integer) Handles Panel.MenuGroupClick
        Log.Add("MenuGroupClick " & IconIndex & " " & GroupIndex)
    End Sub

    <Fact>
    Public Sub LaysOutInRowsOrColumns()
        ' 幅 100 = 4 列
        AddIcons(6)
        ' Width 100 divided by the 25 pitch gives 4 icons per row. Index 3 is at x 75 with size
        ' 24, and index 4 wraps to (0, 25).
        Assert.Equal(New Rectangle(75, 0, 24, 24), Panel.Controls(3).Bounds)
        Assert.Equal(New Point(0, 25), Panel.Controls(4).Location)
        Panel.ViewMode = IconPanel.enmViewMode.Vertical
        Panel.Height = 50
        ' In vertical mode icons fill columns. Height 50 gives 2 rows, so index 1 is at (0, 25)
        ' and index 2 starts column two at (25, 0); setting Height alone redoes the layout.
        Assert.Equal(New Point(0, 25), Panel.Controls(1).Location)
        Assert.Equal(New Point(25, 0), Panel.Controls(2).Location)
    End Sub

    <Fact>
    Public Sub ClickRaisesIconClick()
        AddIcons(3)
        CType(Panel.Controls(2), Button).PerformClick()
        Assert.Equal({"IconClick 2"}, Log)
    End Sub

    <Fact>
    Public Sub DropRaisesNamesAndPaths()
        Dim strDir As String = DropFolder()
        Assert.Equal({DragDropEffects.Copy, DragDropEffects.None}, DragEnterEffects(Panel))
        Raise(Panel, "OnDragDrop", FileDrop(strDir & "\folder\", strDir & "\file.txt"))
        ' Names and paths keep the drop order, folder first here.
        Assert.Equal({"IconDragDrop folder|file.txt " & strDir & "\folder\|" & strDir & "\file.txt"}, Log)
    End Sub

    <Fact>
    Public Sub DragToAnotherSlotMovesIcon()
        AddIcons(8)
        Dim btn As Control = Panel.Controls(0)
        ' (60, 30) は 2 行目 3 列目 = 6 番目
        Release(btn, 60, 30)
        Assert.Same(btn, Panel.Controls(6))
        ' 自分の位置では移動なし、空きの位置では最後へ
        Release(btn, 55, 30)
        ' Eight icons fill only rows 0 and 1, so (30, 80) is an empty slot and the icon moves to
        ' the end, index 7.
        Release(btn, 30, 80)
        Assert.Same(btn, Panel.Controls(7))

        Panel.ViewMode = IconPanel.enmViewMode.Vertical
        ' After changing the view mode, BtnResize lays the icons out in columns before the next
        ' drag aims at a vertical slot.
        Panel.BtnResize()
        btn = Panel.Controls(0)
        ' 縦: (30, 60) は 2 列目 3 行目 = 6 番目
        Release(btn, 30, 60)
        Assert.Same(btn, Panel.Controls(6))
        Assert.Equal({"IconMove 0 6", "IconMove 6 7", "IconMove 0 6"}, Log)
    End Sub

    <Fact>
    Public Sub MenuItemsRaiseTheirEvents()
        AddIcons(3)
        Panel.ShowMenuGroup({"G0", "G1"})
        Dim btn As Control = Panel.Controls(1)
        ClickMenu(btn, btn.ContextMenu.MenuItems(0))
        ClickMenu(btn, btn.ContextMenu.MenuItems(1))
        ClickMenu(btn, btn.ContextMenu.MenuItems(2).MenuItems(0))
        Assert.Equal({"MenuPropertyClick 1", "MenuRemoveClick 1", "MenuGroupClick 1 0"}, Log)
    End Sub

    <Fact>
    Public Sub ClearResetAndRemoveIcons()
        AddIcons(3)
        Panel.ClearIcon(0)
        Assert.Null(CType(Panel.Controls(0), Button).Image)
        Dim img As Image = Icon(Color.Green)
        Panel.ResetIcon(1, img, "New")
        Assert.Equal("New", TipOf(Panel, Panel.Controls(1)))
        Assert.Same(img, CType(Panel.Controls(1), Button).Image)
        Dim btn As Control = Panel.Controls(2)
        Panel.RemoveIcon(1)
        Assert.Equal(2, Panel.Controls.Count)
        Assert.Same(btn, Panel.Controls(1))
    End Sub

    <Fact>
    Public Sub FixSizeAddsARowOrColumnOnlyWhenPartial()
        Dim intW, intH As Integer
        AddIcons(8)
        Panel.GetFixSize(intW, intH)
        ' Each row or column adds 27 plus a single 1. Eight icons make 4 columns by 2 rows, giving
        ' 4 × 27 + 1 = 109 and 2 × 27 + 1 = 55.
        Assert.Equal({109, 55}, {intW, intH})
        Panel.ViewMode = IconPanel.enmViewMode.Vertical
        Panel.GetFixSize(intW, intH)
        Assert.Equal({55, 109}, {intW, intH})
        Panel.AddIcon("I8", Nothing)
        Panel.GetFixSize(intW, intH)
        ' A ninth icon leaves a partial third column, which still counts: 3 × 27 + 1 = 82.
        Assert.Equal({82, 109}, {intW, intH})
        Panel.ViewMode = IconPanel.enmViewMode.Horizontal
        Panel.GetFixSize(intW, intH)
        Assert.Equal({109, 82}, {intW, intH})
    End Sub

    <Fact>
    Public Sub BackImageIsPaintedOverThePanel()
        Panel.BackImage = Icon(Color.Red)
        ' No icons are added, so (90, 90) shows BackImage alone.
        Assert.Equal(Color.Red.ToArgb(), Painted(Panel).GetPixel(90, 90).ToArgb())
    End Sub

    <Fact>
    Public Sub DisposingThePanelEnds()
        AddIcons(3)
        Frm.Dispose()
        Assert.True(Panel.IsDisposed)
    End Sub

End Class
