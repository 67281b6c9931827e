Imports Zip画像抽出ソフト.Module1

''' <summary>The rules that the jobs rest on, in Module1.</summary>
Public Class RuleTests
    <Fact>
    Public Sub ChkPicAndChkZip_MatchTheExtensionInAnyCase()
        For Each name In {"a.JPG", "b.Png", "c.gif", "d.bmp", "e.txt"}
            chkPic(name)
            Assert.Equal(If(name = "e.txt", 0, 1), ChkPicFlag)
        Next
        For Each name In {"a.RAR", "b.zip", "c.txt"}
            chkZip(name)
            Assert.Equal(Array.IndexOf({"c.txt", "a.RAR", "b.zip"}, name), ChkZipFlag)
        Next
    End Sub

    ''' <summary>
    ''' AppFolder is pointed at a new folder so that exttemp holds only what the test writes there.
    ''' </summary>
    <Fact>
    Public Sub ZipOpen_ReusesACopyAndSkipsNamesLeadingOutOfExttemp()
        Dim zipPath = MakeZip("a.png", "../c.png")
        AppFolder = NewFolder()
        Dim exttemp = Directory.CreateDirectory(Path.Combine(AppFolder, "exttemp")).FullName
        File.WriteAllText(Path.Combine(exttemp, "a.png"), "copy")
        ' The exttemp copy of a.png already exists, so ZipOpen must reuse it; its "copy" text
        ' proves nothing overwrote it.
        ZipOpen(zipPath, "a.png")
        Assert.Equal("copy", File.ReadAllText(Path.Combine(exttemp, "a.png")))
        ZipOpen(zipPath, "../c.png")
        ' ../c.png would land outside exttemp, so the only file anywhere under AppFolder must
        ' still be exttemp's a.png.
        Assert.Equal({Path.Combine(exttemp, "a.png")}, Directory.GetFiles(AppFolder, "*", SearchOption.AllDirectories))
        ' An empty entry name is expected to end in a message box reading "Err".
        Assert.Equal({"Err"}, Answering(Sub() ZipOpen(zipPath, "")))
    End Sub

    <Fact>
    Public Sub CheckFileUsing_IsFalseForAMissingFile()
        Assert.False(CheckFileUsing(Path.Combine(NewFolder(), "none.png")))
    End Sub
End Class
