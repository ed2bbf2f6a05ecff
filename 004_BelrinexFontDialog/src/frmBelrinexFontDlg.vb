''' <summary>
''' A modal font and size picker driven by public fields. Load lists each installed font family name
''' and each whole size from pintMinSize to pintMaxSize, then preselects pstrFont and pstrSize. Each
''' selection change redraws lblPreview in the chosen font. OK stores the chosen pair and sets
''' pblOKCancel only when both lists have a selection, while Cancel clears it. The caller reads the
''' fields after ShowDialog returns.
''' </summary>
Public Class frmBelrinexFontDlg
    Public pintMaxSize As Integer = 72
    Public pintMinSize As Integer = 7
    Public pstrFont As String
    Public pstrSize As String
    Public pblOKCancel As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmBelrinexFontDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim f As FontFamily
        Dim i As Integer

        'フォント
        For Each f In FontFamily.Families
            With lstFont
                .BeginUpdate()
                .Items.Add(f.Name)
                .EndUpdate()
            End With
        Next

        'サイズ
        With lstSize
            For i = pintMinSize To pintMaxSize
                .BeginUpdate()
                .Items.Add(i.ToString)
                .EndUpdate()
            Next
        End With

        ' Setting SelectedItem raises SelectedIndexChanged, but SetView exits until both lists
        ' have a selection, so the preview is first drawn by the size assignment below. A value
        ' that is not in its list leaves that list unselected.
        lstFont.SelectedItem = pstrFont
        lstSize.SelectedItem = pstrSize

    End Sub


    Private Sub lstFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFont.SelectedIndexChanged
        SetView()
    End Sub
    Private Sub lstSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSize.SelectedIndexChanged
        SetView()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' If either list is unselected, the click is ignored and the dialog stays open.
        If lstFont.SelectedIndex < 0 Then Exit Sub
        If lstSize.SelectedIndex < 0 Then Exit Sub
        pstrFont = lstFont.Items(lstFont.SelectedIndex).ToString()
        pstrSize = lstSize.Items(lstSize.SelectedIndex).ToString()
        pblOKCancel = True

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closing the window any other way skips this handler, but pblOKCancel then keeps its
        ' False default.
        pblOKCancel = False
        Me.Close()
    End Sub


    Private Sub SetView()
        If lstFont.SelectedIndex < 0 Then Exit Sub
        If lstSize.SelectedIndex < 0 Then Exit Sub

        Dim strFont As String = lstFont.Items(lstFont.SelectedIndex).ToString()
        Dim strSize As String = lstSize.Items(lstSize.SelectedIndex).ToString()
        Dim intSize As Integer

        If strSize.Trim = "" Then strSize = pintMinSize.ToString()
        If Not IsNumeric(strSize) Then strSize = pintMinSize.ToString()
        intSize = CInt(strSize)

        ' 標準のスタイルを持たないフォント(太字のみなど)は、持っている最初のスタイルで表示します。
        Dim styFont As FontStyle = FontStyle.Regular
        Using famFont As New FontFamily(strFont)
            For Each styTry As FontStyle In New FontStyle() {FontStyle.Regular, FontStyle.Bold, FontStyle.Italic, FontStyle.Bold Or FontStyle.Italic}
                If famFont.IsStyleAvailable(styTry) Then
                    styFont = styTry
                    Exit For
                End If
            Next
        End Using

        Dim fntOld As Font = lblPreview.Font
        ' The size is taken in points, so item "12" gives a 12-point preview.
        lblPreview.Font = New Font(strFont, intSize, styFont)
        ' 前のプレビュー用フォントを解放します(フォームから継承したフォントは残します)。
        If Not fntOld Is Me.Font AndAlso Not fntOld Is lblPreview.Font Then fntOld.Dispose()
    End Sub

End Class
