''' <summary>
''' Tests clsBelrinexFontDlg by driving its dialogs through OnDialog: a timer finds the shown dialog
''' form, sets its list boxes and presses AcceptButton, and the dialog is cancelled if it is still
''' open. Dlg starts with "DejaVu Sans" at size "12", which the dialog preselects; sizes are handled
''' as strings throughout. The owner form is shown in the constructor and disposed after each test.
''' </summary>
Public Class FontDialogTests
    Implements IDisposable

    Private ReadOnly Owner As New Form
    Private ReadOnly Dlg As New clsBelrinexFontDlg With {.FontData = "DejaVu Sans", .FontSize = "12"}

    Public Sub New()
        Owner.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Owner.Dispose()
    End Sub

    Private Shared Function List(ByVal pfrm As Form, ByVal pstrName As String) As ListBox
        Return CType(pfrm.Controls(pstrName), ListBox)
    End Function

    <Fact>
    Public Sub OkReturnsTheChosenFontAndSize()
        Dim strSeen As String = ""
        Dlg.SetMinFontSize = "8"
        Dlg.SetMaxFontSize = "20"
        Dim blOK As Boolean = OnDialog(Of frmBelrinexFontDlg)(
            Sub(frm)
                Dim lstSize As ListBox = List(frm, "lstSize")
                ' Records the preselected font and size, plus the first and last size items, to
                ' check that the list runs from 8 to 20.
                strSeen = List(frm, "lstFont").SelectedItem & " " & lstSize.SelectedItem & " " & lstSize.Items(0) & "-" & lstSize.Items(lstSize.Items.Count - 1)
                lstSize.SelectedItem = "14"
                ' The preview label's font follows the size list, reading 14 after the change.
                strSeen &= " " & frm.Controls("lblPreview").Font.Size
                frm.AcceptButton.PerformClick()
            End Sub, Function() Dlg.ShowFontDlg(Owner))
        Assert.Equal("DejaVu Sans 12 8-20 14", strSeen)
        Assert.True(blOK)
        Assert.Equal({"DejaVu Sans", "14"}, {Dlg.FontData, Dlg.FontSize})
    End Sub

    <Fact>
    Public Sub CancelAndUnselectedOkKeepTheOldValues()
        Dim blOpen As Boolean
        Dim blOK As Boolean = OnDialog(Of frmBelrinexFontDlg)(
            Sub(frm)
                List(frm, "lstSize").SelectedItem = "30"
                ' With no font selected, OK leaves the dialog open. OnDialog then cancels it, so
                ' ShowFontDlg returns False and the old font and size stay.
                List(frm, "lstFont").SelectedIndex = -1
                frm.AcceptButton.PerformClick()
                blOpen = frm.Visible
            End Sub, Function() Dlg.ShowFontDlg(Owner))
        Assert.True(blOpen)
        Assert.False(blOK)
        Assert.Equal({"DejaVu Sans", "12"}, {Dlg.FontData, Dlg.FontSize})
    End Sub

    <Fact>
    Public Sub FontOnlyReturnsSizeNine()
        Dim blOK As Boolean = OnDialog(Of frmBelrinexFontOnlyDlg)(
            Sub(frm)
                List(frm, "lstFont").SelectedItem = "DejaVu Serif"
                frm.AcceptButton.PerformClick()
            End Sub, Function() Dlg.ShowFontOnlyDlg(Owner))
        Assert.True(blOK)
        ' The font-only dialog returns the chosen font with size "9", whatever size was set
        ' before.
        Assert.Equal({"DejaVu Serif", "9"}, {Dlg.FontData, Dlg.FontSize})
    End Sub

    <Fact>
    Public Sub MinAndMaxIgnoreBlankOrNonNumericText()
        Dim strRange As String = ""
        Dlg.SetMinFontSize = "10"
        Dlg.SetMaxFontSize = "12"
        ' A blank or non-numeric value leaves the earlier 10 and 12 in place, so the list reads
        ' 10, 11, 12.
        Dlg.SetMinFontSize = " "
        Dlg.SetMaxFontSize = "big"
        OnDialog(Of frmBelrinexFontDlg)(
            Sub(frm)
                Dim lstSize As ListBox = List(frm, "lstSize")
                strRange = String.Join(",", lstSize.Items.Cast(Of String)())
            End Sub, Function() Dlg.ShowFontDlg(Owner))
        Assert.Equal("10,11,12", strRange)
    End Sub

End Class
