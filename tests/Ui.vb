''' <summary>
''' テスト用の共通処理: フォームへの配置、コントロール自身のハンドラの呼び出し、ダイアログの操作
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
''' <summary>
''' Helpers shared by the test classes. The assembly attribute above turns off parallel test runs,
''' so only one test at a time uses these helpers, its forms and the shared temp folder.
''' </summary>
Friend Module Ui

    ''' <summary>コントロールを表示中のフォームに配置します。</summary>
    Friend Function Host(ByVal pobjControl As Control, ByVal pintWidth As Integer, ByVal pintHeight As Integer) As Form
        ' The client area is 100 larger than the control in each direction, and the control keeps
        ' its default location.
        Dim frm As New Form With {.ClientSize = New Size(pintWidth + 100, pintHeight + 100)}
        frm.Controls.Add(pobjControl)
        pobjControl.Size = New Size(pintWidth, pintHeight)
        frm.Show()
        Return frm
    End Function

    ''' <summary>保護された On... メソッドを呼び、コントロール自身のハンドラを動かします。</summary>
    Friend Sub Raise(ByVal pobjTarget As Object, ByVal pstrMethod As String, ByVal e As EventArgs)
        ' NonPublic instance lookup finds the protected On... method. If the name is wrong,
        ' GetMethod returns Nothing and the call fails.
        pobjTarget.GetType().GetMethod(pstrMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pobjTarget, New Object() {e})
    End Sub

    ''' <summary>ボタンをつかみ、パネル上の (pintX, pintY) で放します。</summary>
    Friend Sub Release(ByVal pobjButton As Control, ByVal pintX As Integer, ByVal pintY As Integer)
        Raise(pobjButton, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        ' The press is at (1, 1) on the button, and the release converts panel coordinates to
        ' button ones by subtracting Left and Top. For example, a button at (100, 0) released at
        ' panel (150, 40) gets (50, 40).
        Raise(pobjButton, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, pintX - pobjButton.Left, pintY - pobjButton.Top, 0))
    End Sub

    ''' <summary>file.txt と folder を持つフォルダ(ドロップするパスは Windows 形式で、MONO_IOMAP=all が要ります)</summary>
    Friend Function DropFolder() As String
        Dim strDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "belrinex_drop")
        ' CreateDirectory also makes the parent folder. WriteAllText overwrites, so repeated runs
        ' reuse the same folder.
        IO.Directory.CreateDirectory(IO.Path.Combine(strDir, "folder"))
        IO.File.WriteAllText(IO.Path.Combine(strDir, "file.txt"), "x")
        Return strDir
    End Function

    Friend Function FileDrop(ByVal ParamArray pstrPaths() As String) As DragEventArgs
        ' All effects are allowed and the current effect is None; OnDragEnter decides what Effect
        ' becomes.
        Return New DragEventArgs(New DataObject(DataFormats.FileDrop, pstrPaths), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
    End Function

    ''' <summary>ファイルと文字列をドラッグしたときの DragEnter の効果</summary>
    Friend Function DragEnterEffects(ByVal pobjPanel As Control) As DragDropEffects()
        Dim eFile As DragEventArgs = FileDrop("x")
        Dim eText As New DragEventArgs(New DataObject(DataFormats.Text, "x"), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)
        Raise(pobjPanel, "OnDragEnter", eFile)
        Raise(pobjPanel, "OnDragEnter", eText)
        ' Effect is read after each call, showing what OnDragEnter set for the file drop and for
        ' the text.
        Return {eFile.Effect, eText.Effect}
    End Function

    ''' <summary>表示したときと同じく、コンテキストメニューの SourceControl を設定してから項目をクリックします。</summary>
    Friend Sub ClickMenu(ByVal pobjSource As Control, ByVal pobjItem As MenuItem)
        ' The first non-public field of ContextMenu typed as Control is taken as the source
        ' control and set to the clicked control.
        Dim fld As FieldInfo = GetType(ContextMenu).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(f) f.FieldType Is GetType(Control))
        fld.SetValue(pobjSource.ContextMenu, pobjSource)
        pobjItem.PerformClick()
    End Sub

    Friend Function TipOf(ByVal pobjPanel As Control, ByVal pobjButton As Control) As String
        ' Reads the panel's first non-public ToolTip field and asks it for the text on that
        ' button.
        Dim fld As FieldInfo = pobjPanel.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(f) f.FieldType Is GetType(ToolTip))
        Return CType(fld.GetValue(pobjPanel), ToolTip).GetToolTip(pobjButton)
    End Function

    Friend Function Painted(ByVal pobjControl As Control) As Bitmap
        Dim bmp As New Bitmap(pobjControl.Width, pobjControl.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            ' Paints the control at its own size onto a new bitmap, which the caller owns.
            Raise(pobjControl, "OnPaint", New PaintEventArgs(g, pobjControl.ClientRectangle))
        End Using
        Return bmp
    End Function

    Friend Function Icon(ByVal pcolColor As Color) As Bitmap
        Dim bmp As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(pcolColor)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' 表示されたダイアログ T に pAct を行い、開いたままならキャンセルします。pAct の例外は pShow の後に投げます。
    ''' </summary>
    Friend Function OnDialog(Of T As Form)(ByVal pAct As Action(Of T), ByVal pShow As Func(Of Boolean)) As Boolean
        Dim vErr As Exception = Nothing
        ' The timer ticks on the UI thread while the modal dialog's loop runs, checking every 100
        ' ms until a visible T appears.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick,
            Sub()
                Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                If dlg Is Nothing OrElse Not dlg.Visible Then Exit Sub
                ' Stopping first means pAct runs once, even if it takes longer than a tick.
                tmr.Stop()
                Try
                    pAct(dlg)
                Catch ex As Exception
                    vErr = ex
                End Try
                ' If pAct left the dialog open, pressing Cancel ends it so pShow can return.
                If dlg.Visible Then CType(dlg.CancelButton, Button).PerformClick()
            End Sub
        tmr.Start()
        Dim blOK As Boolean = pShow()
        tmr.Dispose()
        ' The exception from pAct is rethrown only after the dialog has closed, wrapped with the
        ' message "in dialog".
        If vErr IsNot Nothing Then Throw New Exception("in dialog", vErr)
        Return blOK
    End Function

End Module
