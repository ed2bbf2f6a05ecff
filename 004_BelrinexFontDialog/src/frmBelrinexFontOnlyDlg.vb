''' <summary>
''' Same flow as frmBelrinexFontDlg, but lstSize is hidden, so the user cannot change the size.
''' </summary>
Public Class frmBelrinexFontOnlyDlg
    Public pintMaxSize As Integer = 72
    Public pintMinSize As Integer = 7
    Public pstrFont As String
    ''' <summary>
    ''' ShowFontOnlyDlg never sets this field, so 9 is preselected. If 9 lies outside pintMinSize to
    ''' pintMaxSize, no size is selected and OK does nothing.
    ''' </summary>
    Public pstrSize As String = "9"
    Public pblOKCancel As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmBelrinexFontOnlyDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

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

        ' Each assignment raises SelectedIndexChanged, but SetView draws nothing until both lists
        ' hold a selection. A font name that is absent from the list leaves it unselected.
        lstFont.SelectedItem = pstrFont
        lstSize.SelectedItem = pstrSize

    End Sub


    Private Sub lstFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFont.SelectedIndexChanged
        SetView()
    End Sub
    Private Sub lstSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSize.SelectedIndexChanged
        SetView()
    End Sub

    ''' <summary>
    ''' The size from lstSize is returned as well, and the wrapper copies it into FontSize.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If lstFont.SelectedIndex < 0 Then Exit Sub
        If lstSize.SelectedIndex < 0 Then Exit Sub
        pstrFont = lstFont.Items(lstFont.SelectedIndex).ToString()
        pstrSize = lstSize.Items(lstSize.SelectedIndex).ToString()
        pblOKCancel = True

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' This is also the value seen when the window closes without either button, since only OK
        ' sets it to True.
        pblOKCancel = False
        Me.Close()
    End Sub

    Private Sub SetView()
        If lstFont.SelectedIndex < 0 Then Exit Sub
        If lstSize.SelectedIndex < 0 Then Exit Sub

        Dim strFont As String = lstFont.Items(lstFont.SelectedIndex).ToString()
        Dim strSize As String = lstSize.Items(lstSize.SelectedIndex).ToString()
        Dim intSize As Integer

        ' lstSize items are always integer strings built in Load, so these fallbacks to the
        ' minimum only guard the conversion.
        If strSize.Trim = "" Then strSize = pintMinSize.ToString()
        If Not IsNumeric(strSize) Then strSize = pintMinSize.ToString()
        intSize = CInt(strSize)

        ' 標準のスタイルを持たないフォント(太字のみなど)は、持っている最初のスタイルで表示します。
        Dim styFont As FontStyle = FontStyle.Regular
        Using famFont As New FontFamily(strFont)
            ' The styles are checked in this order and the first available one wins. If the family
            ' reports none of the four, Regular is kept.
            For Each styTry As FontStyle In New FontStyle() {FontStyle.Regular, FontStyle.Bold, FontStyle.Italic, FontStyle.Bold Or FontStyle.Italic}
                If famFont.IsStyleAvailable(styTry) Then
                    styFont = styTry
                    Exit For
                End If
            Next
        End Using

        ' The old font is kept before replacement so it can be released once the label holds the
        ' new font.
        Dim fntOld As Font = lblPreview.Font
        lblPreview.Font = New Font(strFont, intSize, styFont)
        ' 前のプレビュー用フォントを解放します(フォームから継承したフォントは残します)。
        If Not fntOld Is Me.Font AndAlso Not fntOld Is lblPreview.Font Then fntOld.Dispose()
    End Sub

End Class
