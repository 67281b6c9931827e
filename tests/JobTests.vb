Imports System.Drawing
Imports System.Linq
Imports Zip画像抽出ソフト.Module1

''' <summary>One test a job of ../shared/JOBS.md, through the default Form1.</summary>
Public Class JobTests
    <Fact>
    Public Sub Start_OpensTheEmptyForm1ThroughMyApplication()
        ' Disposing the default Form1 left shown by earlier tests makes the next Window() call
        ' build a fresh one, so the entry point below starts from a form that has never had a zip
        ' dropped on it.
        Window().Dispose()
        Dim seen As String = Nothing
        ' The entry point blocks in its message loop, so this timer does the checking from inside
        ' that loop: 200 ms after start it records the form's state, then closes every open form
        ' so the loop ends and Invoke returns.
        Using look As New Timer With {.Interval = 200}
            AddHandler look.Tick,
                Sub()
                    look.Stop()
                    Dim f = Window()
                    seen = $"{f.Visible} {f.Text} {f.CheckedListBox1.Items.Count} {f.Button1.Text} {f.Button2.Text} {f.Button3.Text}"
                    ' The open forms are copied to a list first, because closing a form removes it
                    ' from Application.OpenForms while the loop walks it.
                    For Each open In Application.OpenForms.Cast(Of Form)().ToList()
                        open.Close()
                    Next
                End Sub
            look.Start()
            ' The entry point takes a string array, so Invoke gets an object array whose one
            ' element is an empty argument list.
            GetType(Zip画像抽出ソフト.Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using
        Assert.Equal("True Zip画像抽出ソフト 0 抽出開始 チェックを反転 全てチェック", seen)
    End Sub

    <Fact>
    Public Sub Drop_ListsThePicturesAndExtractsThemIntoExttemp()
        Dim zipPath = MakeZip("a.png", "sub/", "sub/画像.JPG", "readme.txt", "ab")
        ' Only the file drop should be accepted on drag enter; the plain text data checks that
        ' anything else leaves Effect at None.
        For Each dropped In {New DataObject(DataFormats.FileDrop, New String() {zipPath}), New DataObject(DataFormats.Text, "a")}
            Dim enter As New DragEventArgs(dropped, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            Raise(Window(), "OnDragEnter", enter)
            Assert.Equal(dropped.GetDataPresent(DataFormats.FileDrop), enter.Effect = DragDropEffects.All)
        Next
        Assert.Empty(Drop(zipPath))
        Dim f = Window()
        Assert.Equal("Zip画像抽出ソフト [" & zipPath & "]", f.Text)
        ' MakeZip turns every name without a trailing slash into a picture, so "ab" is a valid
        ' picture with no extension. Only the two entries with picture extensions are expected in
        ' the list, as the indexes 0 and 1, with their names in strFileName and an empty slot
        ' after them.
        Assert.Equal({0, 1}, f.CheckedListBox1.Items.Cast(Of Integer)())
        Assert.Equal({"a.png", "sub/画像.JPG", ""}, strFileName.Take(3))
        Assert.Equal(0, f.CheckedListBox1.SelectedIndex)
        Assert.Equal("pics", ZipName)
        Assert.True(f.ProgressBar1.Visible)
        ' 1.5 s of pumping lets the form's timers hide the progress bar and the preview finish
        ' loading the first entry, an 80x40 picture.
        Pump(1500)
        Assert.False(f.ProgressBar1.Visible)
        Assert.Equal(New Size(80, 40), f.PictureBox1.Image.Size)
        Assert.True(File.Exists(Path.Combine(AppFolder, "exttemp", "sub", "画像.JPG")))
    End Sub

    <Fact>
    Public Sub DropErrors_EndWithTheProgramsMessageAndAnEmptyList()
        Const cannotOpen = "ファイルを開く事ができませんでした"
        Assert.Empty(Drop(MakeZip("a.png")))
        ' The .rar path does not exist, yet two messages are expected: the unsupported-format
        ' notice and then the general failure.
        Assert.Equal({"rarファイルへは対応しておりません。", cannotOpen}, Drop("C:\a\pics.rar"))
        Assert.Empty(Window().CheckedListBox1.Items)
        Assert.Equal({cannotOpen}, Drop(MakeZip("readme.txt")))
        Assert.Equal({cannotOpen}, Drop("C:\a\pics.txt"))
    End Sub

    <Fact>
    Public Sub Preview_FitsTheSelectedPictureLeftOfTheList()
        Drop(MakeZip("wide.png", "tall.png"))
        ' w2 is the width left of the list and h2 the client height; the preview must fit inside
        ' that area.
        Dim f = Window(), w2 = f.CheckedListBox1.Left, h2 = f.ClientSize.Height, picture = f.PictureBox1
        Assert.Equal(0, picture.Left)
        Assert.Equal(w2, picture.Width)
        ' The 80x40 picture scaled to width w2 has height w2/2 and is centred vertically; for w2 =
        ' 300, the height is 150 and the top is (h2 - 150) / 2. The ±1 range allows for integer
        ' rounding.
        Assert.InRange(2 * picture.Height - w2, -1, 1)
        Assert.InRange(2 * picture.Top + picture.Height - h2, -1, 1)

        f.Button3.PerformClick()
        ' Selecting the 40x80 entry should extract it into exttemp and fit it by height instead,
        ' centred horizontally, with its name shown briefly in Label1.
        f.CheckedListBox1.SelectedIndex = 1
        Assert.True(File.Exists(Path.Combine(AppFolder, "exttemp", "tall.png")))
        Assert.Equal(0, picture.Top)
        Assert.Equal(h2, picture.Height)
        Assert.InRange(2 * picture.Width - h2, -1, 1)
        Assert.InRange(2 * picture.Left + picture.Width - w2, -1, 1)
        Assert.Equal("全てクリア", f.Button3.Text)
        Assert.Equal("tall.png", f.Label1.Text)
        Assert.True(f.Label1.Visible)
        Pump(1200)
        Assert.False(f.Label1.Visible)
    End Sub

    <Fact>
    Public Sub Keys_CheckOrUncheckThenMove()
        Drop(MakeZip("a.png", "b.png", "c.png"))
        Dim list = Window().CheckedListBox1
        ' M checks the selected item and moves down. Delete can only uncheck item 1 if the
        ' selection is already there, so the later asserts depend on that move.
        Press(Keys.M)
        Assert.True(list.GetItemChecked(0))
        list.SetItemChecked(1, True)
        Press(Keys.Delete)
        Assert.False(list.GetItemChecked(1))
        Assert.Equal(2, list.SelectedIndex)
        Press(Keys.Escape)
        Assert.Equal(1, list.SelectedIndex)
        Press(Keys.Enter)
        Assert.Equal(2, list.SelectedIndex)
    End Sub

    <Fact>
    Public Sub Invert_FlipsEveryCheck()
        Drop(MakeZip("a.png", "b.png"))
        Window().CheckedListBox1.SetItemChecked(0, True)
        Window().Button2.PerformClick()
        Assert.Equal({1}, Window().CheckedListBox1.CheckedIndices.Cast(Of Integer)())
    End Sub

    <Fact>
    Public Sub CheckAll_TogglesWithItsCaption()
        Drop(MakeZip("a.png", "b.png"))
        Dim f = Window()
        f.CheckedListBox1.SetItemChecked(0, True)
        ' With one item already checked, a single click is expected to clear every check and leave
        ' the caption as 全てチェック.
        f.Button3.PerformClick()
        Assert.Empty(f.CheckedListBox1.CheckedIndices)
        Assert.Equal("全てチェック", f.Button3.Text)
        f.Button3.PerformClick()
        Assert.Equal({0, 1}, f.CheckedListBox1.CheckedIndices.Cast(Of Integer)())
        Assert.Equal("全てクリア", f.Button3.Text)
    End Sub

    <Fact>
    Public Sub Extract_WritesTheCheckedEntriesIntoAFolderNamedAfterTheZip()
        Dim zipPath = MakeZip("a.png", "sub/b.png", "../c.png", "d.png")
        Drop(zipPath)
        ' MakeZip returns the path with backslashes, so they are turned back into slashes before
        ' GetDirectoryName can split it here.
        Dim f = Window(), folder = Path.GetDirectoryName(zipPath.Replace("\", "/")), target = Path.Combine(folder, "pics")
        Assert.Equal({"画像が選択されていません"}, Answering(AddressOf f.Button1.PerformClick))
        For i = 0 To 2
            f.CheckedListBox1.SetItemChecked(i, True)
        Next
        ' With ok False, Answering presses Cancel on the folder dialog; no message and no "pics"
        ' folder should follow.
        Assert.Empty(Answering(AddressOf f.Button1.PerformClick, ok:=False))
        Assert.False(Directory.Exists(target))

        Directory.CreateDirectory(target)
        File.WriteAllText(Path.Combine(target, "a.png"), "kept")
        ' Of the three checked entries, a.png already exists and ../c.png leads out of the target,
        ' so only sub/b.png counts as a success. The unchecked d.png must not be written at all.
        Assert.Equal({"抽出完了" & vbNewLine & "　成功 1" & vbNewLine & "　失敗 2"}, Answering(AddressOf f.Button1.PerformClick))
        Assert.Equal("kept", File.ReadAllText(Path.Combine(target, "a.png")))
        Assert.True(File.Exists(Path.Combine(target, "sub", "b.png")))
        Assert.False(File.Exists(Path.Combine(folder, "c.png")))
        Assert.False(File.Exists(Path.Combine(target, "d.png")))
        Assert.Equal(100, f.ProgressBar1.Value)
        Assert.False(f.ProgressBar1.Visible)
    End Sub

    <Fact>
    Public Sub Resize_LaysOutAgainAndRefitsThePreview()
        Drop(MakeZip("a.png"))
        Dim f = Window(), list = f.CheckedListBox1
        f.ClientSize = New Size(700, 500)
        Dim size = f.ClientSize
        Assert.Equal(New Point(size.Width - f.Button1.Width, size.Height - f.Button1.Height), f.Button1.Location)
        Assert.Equal({f.Button1.Left, f.Button1.Left}, {f.Button2.Left, f.Button3.Left})
        Assert.True(f.Button2.Top < f.Button3.Top AndAlso f.Button3.Top < f.Button1.Top)
        Assert.Equal(New Point(size.Width - list.Width, 0), list.Location)
        ' The list is expected to end above Button2, with a gap of less than one item height.
        Assert.InRange(f.Button2.Top - list.Height, 0, list.ItemHeight)
        ' The progress bar sits 5 px from the left and 3 px above the bottom. It stops 10 px short
        ' of Button1.
        Assert.Equal(New Rectangle(5, size.Height - f.ProgressBar1.Height - 3, f.Button1.Left - 10, f.ProgressBar1.Height), f.ProgressBar1.Bounds)
        Assert.Equal(New Point(3, 3), f.Label1.Location)
        Assert.Equal(list.Left, f.PictureBox1.Width)
    End Sub

    <Fact>
    Public Sub Close_DeletesExttemp()
        Drop(MakeZip("a.png"))
        Dim exttemp = Path.Combine(AppFolder, "exttemp")
        Assert.True(Directory.Exists(exttemp))
        Window().Close()
        Assert.False(Directory.Exists(exttemp))
    End Sub
End Class
