''' <summary>
''' Checks StretchPanel, which moves, resizes and optionally re-fonts its children by the ratio of
''' the current size to an earlier size. NewPanel adds a child and then sets the panel to 200 by
''' 100, and each test changes the size and reads the child's bounds and font.
''' </summary>
Public Class StretchPanelTests

    Private Function NewPanel(ByVal pobjChild As Control) As StretchPanel
        Dim pnl As New StretchPanel
        pnl.Controls.Add(pobjChild)
        pnl.Size = New Size(200, 100)
        Return pnl
    End Function

    Private Function NewLabel() As Label
        Return New Label With {.Bounds = New Rectangle(20, 10, 40, 20), .Font = New Font("DejaVu Sans", 9)}
    End Function

    <Fact>
    Public Sub ResizeScalesChildrenAndFonts()
        Dim lbl As Label = NewLabel()
        Dim pnl As StretchPanel = NewPanel(lbl)
        pnl.FontSizeStretch = True
        pnl.Size = New Size(300, 150)
        ' 300 by 150 is 1.5 times 200 by 100 on both axes. (20, 10, 40, 20) becomes (30, 15, 60,
        ' 30), and font 9 becomes 13.5.
        Assert.Equal(New Rectangle(30, 15, 60, 30), lbl.Bounds)
        Assert.Equal(13.5F, lbl.Font.Size)
    End Sub

    <Fact>
    Public Sub RatiosAreFromTheFirstSizeAndFontsStayWithoutStretch()
        Dim lbl As Label = NewLabel()
        Dim pnl As StretchPanel = NewPanel(lbl)
        pnl.Size = New Size(300, 50)
        ' The axes scale on their own: width by 1.5 and height by 0.5. Without FontSizeStretch the
        ' font stays at 9.
        Assert.Equal(New Rectangle(30, 5, 60, 10), lbl.Bounds)
        Assert.Equal(9.0F, lbl.Font.Size)
        pnl.Size = New Size(333, 77)
        pnl.Size = New Size(200, 100)
        ' Going back to 200 by 100 gives the exact starting bounds, so the ratios are not
        ' compounded through the 333 by 77 step.
        Assert.Equal(New Rectangle(20, 10, 40, 20), lbl.Bounds)
    End Sub

    <Fact>
    Public Sub ResizeAndPaintEventsStillReachHandlers()
        Dim pnl As StretchPanel = NewPanel(NewLabel())
        Dim intResized As Integer = 0
        Dim intPainted As Integer = 0
        AddHandler pnl.Resize, Sub() intResized += 1
        AddHandler pnl.Paint, Sub() intPainted += 1
        pnl.Size = New Size(300, 150)
        Painted(pnl).Dispose()
        ' Resize and Paint handlers each run once, so the panel's own handling still passes these
        ' events on.
        Assert.Equal(1, intResized)
        Assert.Equal(1, intPainted)
    End Sub

    <Fact>
    Public Sub ChildAddedAfterSizingIsScaled()
        Dim pnl As StretchPanel = NewPanel(NewLabel())
        Using frm As Form = Host(pnl, 200, 100)
            Dim btn As New Button With {.Bounds = New Rectangle(100, 50, 50, 25)}
            pnl.Controls.Add(btn)
            pnl.Refresh()
            pnl.Size = New Size(400, 200)
            ' A button added while the panel is 200 by 100 is scaled by 2 from its own bounds:
            ' (100, 50, 50, 25) becomes (200, 100, 100, 50).
            Assert.Equal(New Rectangle(200, 100, 100, 50), btn.Bounds)
        End Using
    End Sub

End Class
