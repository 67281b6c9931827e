' Lets the user drop an archive on the form, lists its entries in a checked list, previews the
' selected image and extracts the checked entries into a folder named after the archive. Dropping
' resets state and starts Timer1, which walks strFileName by LoadPicNo, advancing at most one
' entry per tick and moving the progress bar until each entry exists under AppFolder\exttemp;
' Timer2 then hides the bar. Selecting a row loads that entry from exttemp into PictureBox1,
' fitted to the area left of the list, and shows its name until Timer3 fires. Keys check or
' uncheck the selected row and step on, Button1 extracts checked rows, Button2 inverts the checks
' and Button3 checks or clears all. The exttemp folder is deleted on closing.
Imports System.ComponentModel
Imports System.IO
Imports Ionic.Zip

Public Class Form1

    Private Sub Form1_closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        '終了するときにまだexttempフォルダが残っていたら削除（通常削除されているので、残っているのは特殊）
        If (Directory.Exists(AppFolder & "\exttemp\")) Then
            ' Errors are swallowed so a locked or half-deleted exttemp never stops the form from
            ' closing.
            Try
                Directory.Delete(AppFolder & "\exttemp\", True)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Form1_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop

        '前処理
        PictureBox1.Image = Nothing
        ' Timers are stopped before the new archive is listed, so a Timer1 tick cannot index
        ' strFileName with a LoadPicNo left over from the previous archive.
        Timer1.Enabled = False
        Timer2.Enabled = False
        ProgressBar1.Visible = False

        'ドラッグした値を取得
        Dim strFile() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        ' Only the first dropped path is used; any further files in the drop are ignored.
        Me.Text = "Zip画像抽出ソフト [" & strFile(0) & "]"
        '[ZipPath]を設定
        ZipPath = strFile(0)
        'Zipファイルの中を確認する
        ZipListUp(strFile(0))

        'プレビュー用取得ナンバーをゼロクリア
        LoadPicNo = 0

        'リストが0の場合はメッセージを表示
        If CheckedListBox1.Items.Count = 0 Then
            MsgBox("ファイルを開く事ができませんでした")
        Else
            'プログレスバーの処理
            With ProgressBar1
                .Left = 5
                .Width = Button1.Left - 10
                .Value = 0
                .Visible = True
            End With
            ' Timer1 loads the entries one per tick from LoadPicNo 0 and advances ProgressBar1, so
            ' LoadPicNo must be reset above before it starts.
            Timer1.Enabled = True

            'はじめの位置を選択
            CheckedListBox1.SelectedIndex = 0

            '[ZipName]をセット
            ZipName = ""
            '.位置を探す
            Dim p1 As Integer = -1
            '\位置を探す
            Dim p2 As Integer = -1
            ' Scans from the end of the path: p2 ends as the distance from the last character back
            ' to the last backslash, and p1 the distance back to the last dot.
            For i = 0 To Len(ZipPath) - 1
                If Mid(ZipPath, Len(ZipPath) - i, 1) = "\" Then
                    p2 = i
                    Exit For
                End If
            Next
            For i = 0 To Len(ZipPath) - 1
                If Mid(ZipPath, Len(ZipPath) - i, 1) = "." Then
                    p1 = i
                    Exit For
                End If
            Next
            ' Takes the text between the last backslash and the last dot. For C:\a\book.zip
            ' (length 13), p1 = 3 and p2 = 8, so Mid starts at 13 - 8 + 1 = 6 for 8 - 3 - 1 = 4
            ' characters, giving book. With no backslash or no dot ZipName stays empty.
            If p2 > -1 And p1 > -1 Then
                ZipName = Mid(ZipPath, Len(ZipPath) - p2 + 1, p2 - p1 - 1)
            End If
        End If

        '最前面に持ってくる
        Me.TopMost = True
        ' Setting TopMost and then clearing it brings the window to the front after a drop without
        ' leaving it pinned above other windows.
        Me.TopMost = False

    End Sub

    Private Sub Form1_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter

        ' Only file drops are accepted; anything else shows the no-drop cursor and never reaches
        ' DragDrop.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    Private Sub CheckedListBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles CheckedListBox1.KeyDown

        'キーの文字をキーコードの数値に変換したもの
        '[←][→]は別枠なのでここにはなし
        Dim ka As String = "81,87,69,82,84,65,83,68,70,71,90,88,67,86,66,46,"
        '"q","w","e","r","t","a","s","d","f","g","z","x","c","v","b","."
        Dim km As String = "89,85,73,79,80,72,74,75,76,78,77,"
        'y,u,i,o,p,h,j,k,l,n,m

        '何か選択されている時のみ、押されたキーに応じてチェックを外すか入れる
        If CheckedListBox1.SelectedIndex > -1 Then
            '変数go=1の時はどれかのキーにマッチングした
            Dim go As Integer = 0
            ' Each code takes exactly three characters (two digits and a comma), so Len / 3 gives
            ' the count (16 here) and Mid at i * 3 + 1 reads the two digits; a code with one or
            ' three digits would break this layout. Keys in ka uncheck the row, keys in km check
            ' it.
            For i As Integer = 0 To Len(ka) / 3 - 1
                If CInt(e.KeyCode) = Mid(ka, (i * 3) + 1, 2) Then
                    CheckedListBox1.SetItemChecked(CheckedListBox1.SelectedIndex, 0)
                    go = 1
                End If
            Next
            For i As Integer = 0 To Len(km) / 3 - 1
                If CInt(e.KeyCode) = Mid(km, (i * 3) + 1, 2) Then
                    CheckedListBox1.SetItemChecked(CheckedListBox1.SelectedIndex, 1)
                    go = 1
                End If
            Next

            'うえのどれか（あるいは全部）がマッチした場合
            If go = 1 Then
                '一行下へ
                If CheckedListBox1.SelectedIndex < CheckedListBox1.Items.Count - 1 Then _
                    CheckedListBox1.SelectedIndex += 1
            Else
                '単なる空操作の場合
                If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Back Then
                    '一行上へ
                    If CheckedListBox1.SelectedIndex > 0 Then _
                        CheckedListBox1.SelectedIndex -= 1
                End If
                ' Escape and Backspace step up a row and Enter steps down, without changing any
                ' check, so the user can skip rows while sorting.
                If e.KeyCode = Keys.Enter Then
                    '一行下へ
                    If CheckedListBox1.SelectedIndex < CheckedListBox1.Items.Count - 1 Then _
                        CheckedListBox1.SelectedIndex += 1
                End If
            End If
        End If

    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        ' The image is read from exttemp right after ZipOpen, so the preview depends on the entry
        ' for this row being there.
        ZipOpen(ZipPath, strFileName(CheckedListBox1.SelectedIndex))
        PictureBox1.ImageLocation = AppFolder & "\exttemp\" & strFileName(CheckedListBox1.SelectedIndex)

        '画像のリサイズ
        Dim pg As Image = Image.FromFile(Path.GetFullPath(PictureBox1.ImageLocation))
        Dim w As Integer = pg.Width
        Dim h As Integer = pg.Height
        pg.Dispose()
        Dim w2 As Integer = CheckedListBox1.Left
        Dim h2 As Integer = Me.ClientSize.Height
        ' Fits the image into the area left of the list, keeping its aspect ratio. For a 1000x500
        ' image in an 800x600 area, 2.0 > 1.33, so it becomes 800 wide, 400 high and 100 from the
        ' top; a narrower image fills the height and is centred across.
        If (w / h) > (w2 / h2) Then
            With PictureBox1
                .Left = 0
                .Width = w2
                .Height = (w2 * h) / w
                .Top = (h2 - .Height) / 2
            End With
        Else
            With PictureBox1
                .Top = 0
                .Height = h2
                .Width = (h2 * w) / h
                .Left = (w2 - .Width) / 2
            End With
        End If

        Label1.Text = strFileName(CheckedListBox1.SelectedIndex)
        Label1.Visible = True

        ' Switching Timer3 off and on restarts its interval, so the label hides one full interval
        ' after the latest selection rather than the first.
        Timer3.Enabled = 0
        Timer3.Enabled = 1

        ' Any selection resets Button3 so that its next click clears all checks.
        Button3.Text = "全てクリア"
    End Sub

    ''' <summary>
    ''' Buttons are stacked from the bottom-right corner and the list fills the right edge above
    ''' them, so the list's Left also sets the width the preview may use.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        '配置調整
        Button1.Top = Me.ClientSize.Height - Button1.Height
        Button1.Left = Me.ClientSize.Width - Button1.Width
        Button3.Top = Button1.Top - Button3.Height - 2
        Button3.Left = Button1.Left
        Button2.Top = Button3.Top - Button3.Height
        Button2.Left = Button1.Left
        CheckedListBox1.Left = Me.ClientSize.Width - CheckedListBox1.Width
        CheckedListBox1.Top = 0
        CheckedListBox1.Height = Button2.Top

        With ProgressBar1
            .Left = 5
            .Width = Button1.Left - 10
            .Top = Me.ClientSize.Height - .Height - 3
        End With
        With Label1
            .Left = 3
            .Top = 3
        End With

        '画像位置調整+サイズ調整
        '選択されている場合のみ
        If Not CheckedListBox1.SelectedIndex = -1 Then
            ' Repeats the fit from SelectedIndexChanged so the preview follows the new client
            ' size; it runs only when a row is selected, since strFileName is indexed by that row.
            PictureBox1.ImageLocation = AppFolder & "\exttemp\" & _
                strFileName(CheckedListBox1.SelectedIndex)
            Dim pg As Image = Image.FromFile(Path.GetFullPath(PictureBox1.ImageLocation))
            Dim w As Integer = pg.Width
            Dim h As Integer = pg.Height
            pg.Dispose()
            Dim w2 As Integer = CheckedListBox1.Left
            Dim h2 As Integer = Me.ClientSize.Height
            If (w / h) > (w2 / h2) Then
                With PictureBox1
                    .Left = 0
                    .Width = w2
                    .Height = (w2 * h) / w
                    .Top = (h2 - .Height) / 2
                End With
            Else
                With PictureBox1
                    .Top = 0
                    .Height = h2
                    .Width = (h2 * w) / h
                    .Left = (w2 - .Width) / 2
                End With
            End If
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '1つもチェックされていない場合は終了
        Dim c As Integer = 0
        For i = 0 To CheckedListBox1.Items.Count - 1
            If CheckedListBox1.GetItemChecked(i) Then
                c = 1
            End If
        Next
        If c = 0 Then
            MsgBox("画像が選択されていません")
            Exit Sub
        End If

        'フォルダ選択ダイアログを表示
        Dim d As String = ""
        ' d becomes the folder part of ZipPath including its trailing backslash, so the dialog
        ' opens beside the archive; with no backslash it stays empty.
        For i = 0 To Len(ZipPath) - 1
            If Mid(ZipPath, Len(ZipPath) - i, 1) = "\" Then
                d = Mid(ZipPath, 1, Len(ZipPath) - i)
                Exit For
            End If
        Next
        With FolderBrowserDialog1
            .Description = "保存先フォルダ"
            .SelectedPath = d
        End With
        'OKされたか
        Dim success As Integer = 0, failure As Integer = 0
        ' Lets pending repaints finish before the modal dialog opens.
        Application.DoEvents()
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            'ダイアログでOKを押された場合
            '抽出の実行

            'プログレスバーの処理
            ProgressBar1.Value = 0
            ProgressBar1.Visible = True

            ' Normalising destRoot and ending it with exactly one separator makes the prefix test
            ' below match only paths inside this folder, not a sibling such as book2.
            Dim destRoot As String = Path.GetFullPath(FolderBrowserDialog1.SelectedPath & "\" & ZipName) _
                .TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar

            ' Entry names are decoded as Shift_JIS; the lookup by strFileName(i) relies on that
            ' list holding the entry name shown on row i.
            Using zip As ZipFile = ZipFile.Read(ZipPath, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                For i = 0 To CheckedListBox1.Items.Count - 1
                    If CheckedListBox1.GetItemChecked(i) Then
                        '1つずつ抽出する
                        Dim entry As ZipEntry = zip.Item(strFileName(i))
                        Dim destFile As String = Path.GetFullPath(Path.Combine(destRoot, entry.FileName))

                        '書きこみ先が保存先フォルダの外になる場合は抽出せず失敗として数える
                        '書きこみ先にすでに存在する場合は抽出せず失敗として数える
                        If Not destFile.StartsWith(destRoot, StringComparison.OrdinalIgnoreCase) Then
                            failure += 1
                        ElseIf Not File.Exists(FolderBrowserDialog1.SelectedPath & "\" _
                            & ZipName & "\" & strFileName(i)) Then
                            entry.Extract(FolderBrowserDialog1.SelectedPath & "\" & ZipName)
                            success += 1
                        Else
                            failure += 1
                        End If
                    End If
                    ' The bar tracks every row, checked or not. With 3 rows the Double results
                    ' 33.3, 66.7 and 100 are rounded to 33, 67 and 100 on assignment, and DoEvents
                    ' lets it repaint during the loop.
                    ProgressBar1.Value = (i + 1) * 100 / CheckedListBox1.Items.Count
                    Application.DoEvents()
                Next
            End Using
            ProgressBar1.Value = 100

            MsgBox("抽出完了" & vbNewLine & _
                   "　成功 " & success & vbNewLine & _
                   "　失敗 " & failure)

            ProgressBar1.Visible = False

        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Flips each row's check, so the checked and unchecked sets swap.
        For i = 0 To CheckedListBox1.Items.Count - 1
            If CheckedListBox1.GetItemChecked(i) Then
                CheckedListBox1.SetItemChecked(i, 0)
            Else
                CheckedListBox1.SetItemChecked(i, 1)
            End If
        Next
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        '既にファイルが存在するかどうか
        Dim info As FileInfo = New FileInfo(AppFolder & "\exttemp\" & strFileName(LoadPicNo))

        ' ZipOpen is called only when the file is not yet in exttemp, so an entry already present
        ' is not opened again.
        If Not File.Exists(info.FullName) Then
            ZipOpen(ZipPath, strFileName(LoadPicNo))
        End If

        ' LoadPicNo advances only once the file exists and CheckFileUsing returns False; otherwise
        ' the same entry is checked again on the next tick.
        If File.Exists(info.FullName) And Not CheckFileUsing(info.FullName) Then
            '解凍して出来たか確認して出来ていたら次のファイルへ
            LoadPicNo += 1

            ProgressBar1.Value = LoadPicNo * 100 / CheckedListBox1.Items.Count

            ' After the last index Timer1 stops and Timer2 starts, so the full bar stays visible
            ' for one Timer2 interval before being hidden.
            If LoadPicNo > CheckedListBox1.Items.Count - 1 Then
                Timer1.Enabled = False

                Timer2.Enabled = True
            End If
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ProgressBar1.Visible = False
        Timer2.Enabled = False
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Label1.Visible = False
        Timer3.Enabled = False
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' The button's own text holds its state: it checks all when it reads 全てチェック and clears all
        ' otherwise, then shows the opposite action.
        If Button3.Text = "全てチェック" Then
            For i = 0 To CheckedListBox1.Items.Count - 1
                CheckedListBox1.SetItemChecked(i, 1)
            Next
            Button3.Text = "全てクリア"
        Else
            For i = 0 To CheckedListBox1.Items.Count - 1
                CheckedListBox1.SetItemChecked(i, 0)
            Next
            Button3.Text = "全てチェック"
        End If
    End Sub
End Class
