''' <summary>
''' Checks the owner-drawn Belrinex_ImageMenu by calling its protected OnMeasureItem and OnDrawItem
''' directly through Raise. Drawing goes onto a 120 by 18 bitmap, and SquareImage puts a black 8 by
''' 8 square on a transparent 16 by 16 image, so single pixels show where the image and the
''' highlight land. The tests cover the measured size with and without a shortcut, the highlight
''' leaving the image column in the default style but not in Normal style, and the embossed image of
''' a disabled item.
''' </summary>
Public Class ImageMenuTests

    Private Shared Function Draw(ByVal pobjItem As Belrinex_ImageMenu, ByVal penmState As DrawItemState) As Bitmap
        Dim bmp As New Bitmap(120, 18)
        Using g As Graphics = Graphics.FromImage(bmp)
            Raise(pobjItem, "OnDrawItem", New DrawItemEventArgs(g, SystemInformation.MenuFont, New Rectangle(0, 0, 120, 18), 0, penmState))
        End Using
        Return bmp
    End Function

    ''' <summary>16x16 の透明な画像の (4,4)-(11,11) に黒い四角</summary>
    Private Shared Function SquareImage() As Bitmap
        Dim bmp As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.FillRectangle(Brushes.Black, 4, 4, 8, 8)
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub MeasuresImageTextAndShortcut()
        Dim item As New Belrinex_ImageMenu("&Open") With {.ImageFile = SquareImage()}
        Assert.True(item.OwnerDraw)
        Dim e As MeasureItemEventArgs
        Dim intText, intShortcut As Integer
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            e = New MeasureItemEventArgs(g, 0)
            Raise(item, "OnMeasureItem", e)
            Dim fmt As New StringFormat With {.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show}
            intText = CInt(g.MeasureString("&Open", SystemInformation.MenuFont, Integer.MaxValue, fmt).Width)
            intShortcut = CInt(g.MeasureString("&OpenCtrl+O", SystemInformation.MenuFont, Integer.MaxValue, fmt).Width)
            ' The width is the measured text plus 42. With a shortcut, the text and shortcut
            ' string are measured together, plus the same 42.
            Assert.Equal(intText + 42, e.ItemWidth)
            ' The height is the larger of the menu font height and the 16-pixel image, plus 2.
            Assert.Equal(Math.Max(SystemInformation.MenuFont.Height, 16) + 2, e.ItemHeight)
            item.Shortcut = Shortcut.CtrlO
            Raise(item, "OnMeasureItem", e)
            Assert.Equal(intShortcut + 42, e.ItemWidth)
        End Using
    End Sub

    <Fact>
    Public Sub HighlightLeavesTheImageColumnInPicStyle()
        Dim item As New Belrinex_ImageMenu("Open") With {.ImageFile = SquareImage()}
        Dim intHighlight As Integer = SystemColors.Highlight.ToArgb()
        Dim bmp As Bitmap = Draw(item, DrawItemState.Selected)
        ' The image is drawn from (2, 1), so (8, 7) lies in the black square even when the item is
        ' selected.
        Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(2 + 6, 1 + 6).ToArgb())
        ' In the default style the highlight leaves the image column: x 19 on the bottom row keeps
        ' another colour, while x 110 is highlighted.
        Assert.NotEqual(intHighlight, bmp.GetPixel(19, 17).ToArgb())
        Assert.Equal(intHighlight, bmp.GetPixel(110, 17).ToArgb())
        item.Style = Belrinex_ImageMenu.MenuStyle.Normal
        ' In Normal style the highlight also covers the image column.
        Assert.Equal(intHighlight, Draw(item, DrawItemState.Selected).GetPixel(19, 17).ToArgb())
    End Sub

    <Fact>
    Public Sub DisabledItemDrawsEmbossedImage()
        Dim item As New Belrinex_ImageMenu("Open") With {.ImageFile = SquareImage(), .Enabled = False}
        Dim bmp As Bitmap = Draw(item, DrawItemState.Disabled)
        ' 画像は (2, 1) から描かれ、暗い点の右下に明るい点
        Assert.Equal(SystemColors.ControlDark.ToArgb(), bmp.GetPixel(2 + 4, 1 + 4).ToArgb())
        Assert.Equal(SystemColors.ControlLightLight.ToArgb(), bmp.GetPixel(2 + 12, 1 + 12).ToArgb())
        ' (3, 2) is outside the square, so the transparent area shows the menu colour.
        Assert.Equal(SystemColors.Menu.ToArgb(), bmp.GetPixel(2 + 1, 1 + 1).ToArgb())
    End Sub

End Class
