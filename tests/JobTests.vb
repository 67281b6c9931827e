Imports System.Drawing
Imports System.Linq
Imports Zip画像抽出ソフト.Module1

''' <summary>One test a job of ../shared/JOBS.md, through the default Form1.</summary>
Public Class JobTests
    <Fact>
    Public Sub Start_OpensTheEmptyForm1ThroughMyApplication()
        Window().Dispose()
        Dim seen As String = Nothing
        Using look As New Timer With {.Interval = 200}
            AddHandler look.Tick,
                Sub()
                    look.Stop()
                    Dim f = Window()
                    seen = $"{f.Visible} {f.Text} {f.CheckedListBox1.Items.Count} {f.Button1.Text} {f.Button2.Text} {f.Button3.Text}"
                    For Each open In Application.OpenForms.Cast(Of Form)().ToList()
                        open.Close()
                    Next
                End Sub
            look.Start()
            GetType(Zip画像抽出ソフト.Form1).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        End Using
        Assert.Equal("True Zip画像抽出ソフト 0 抽出開始 チェックを反転 全てチェック", seen)
    End Sub

    <Fact>
    Public Sub Drop_ListsThePicturesAndExtractsThemIntoExttemp()
        Dim zipPath = MakeZip("a.png", "sub/", "sub/画像.JPG", "readme.txt")
        For Each dropped In {New DataObject(DataFormats.FileDrop, New String() {zipPath}), New DataObject(DataFormats.Text, "a")}
            Dim enter As New DragEventArgs(dropped, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            Raise(Window(), "OnDragEnter", enter)
            Assert.Equal(dropped.GetDataPresent(DataFormats.FileDrop), enter.Effect = DragDropEffects.All)
        Next
        Assert.Empty(Drop(zipPath))
        Dim f = Window()
        Assert.Equal("Zip画像抽出ソフト [" & zipPath & "]", f.Text)
        Assert.Equal({0, 1}, f.CheckedListBox1.Items.Cast(Of Integer)())
        Assert.Equal({"a.png", "sub/画像.JPG", ""}, strFileName.Take(3))
        Assert.Equal(0, f.CheckedListBox1.SelectedIndex)
        Assert.Equal("pics", ZipName)
        Assert.True(f.ProgressBar1.Visible)
        Pump(1500)
        Assert.False(f.ProgressBar1.Visible)
        Assert.Equal(New Size(80, 40), f.PictureBox1.Image.Size)
        Assert.True(File.Exists(Path.Combine(AppFolder, "exttemp", "sub", "画像.JPG")))
    End Sub
End Class
