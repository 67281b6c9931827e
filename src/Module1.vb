' Lists the image entries of a zip archive in Form1 and extracts chosen entries into an exttemp
' folder under the startup path. chkZip and chkPic set the module flags from a name's extension,
' and callers read those flags right after the call. ZipListUp reads the archive with Shift_JIS
' entry names and stores each image name in strFileName. It adds only that name's index to
' Form1.CheckedListBox1. ZipOpen later extracts one entry by name, and CheckFileUsing reports
' whether a file can be renamed away and back.
Imports System.IO
Imports Ionic.Zip
Imports System.Text

Module Module1
    ''' <summary>
    ''' Set by chkZip to the matching slot: 2 for zip, 1 for rar, 0 when no slot matched.
    ''' </summary>
    Public ChkZipFlag As Integer
    Public ChkPicFlag As Integer
    Public ZipPath As String
    Public ZipName As String
    Public LoadPicNo As Integer
    ''' <summary>
    ''' Holds entry names at indices 0 to 9999; list items in Form1 are these indices, not the
    ''' names.
    ''' </summary>
    Public strFileName(9999) As String
    Public AppFolder As String = Application.StartupPath
    Public Sub chkPic(ByVal FileNamePic As String)    '拡張子取得
        ChkPicFlag = 0
        Dim strSame As Integer
        Dim StrPic(10) As String
        StrPic(0) = "jpg"
        StrPic(1) = "bmp"
        StrPic(2) = "png"
        StrPic(3) = "gif"
        StrPic(4) = "-"
        StrPic(5) = "-"
        StrPic(6) = "-"
        StrPic(7) = "-"
        StrPic(8) = "-"
        StrPic(9) = "-"
        StrPic(10) = "-"
        If FileNamePic <> "" Then
            For ii1 = 0 To 10
                Dim StrPLen As Integer
                Dim ii As Integer
                StrPLen = Len(StrPic(ii1))
                ' A "-" is an unused slot, and a name shorter than the extension cannot end in it.
                If StrPic(ii1) = "-" Or StrPLen > Len(FileNamePic) Then Continue For
                strSame = 0
                For ii = 0 To StrPLen - 1
                    ' A character also matches when the codes differ by exactly 32, so "IMG.PNG"
                    ' matches "png": "p" (112) minus 32 equals "P" (80).
                    If Asc(Mid(StrPic(ii1), ii + 1, 1)) = Asc(Mid(FileNamePic, Len(FileNamePic) - StrPLen + 1 + ii, 1)) Or
                       Asc(Mid(StrPic(ii1), ii + 1, 1)) - 32 = Asc(Mid(FileNamePic, Len(FileNamePic) - StrPLen + 1 + ii, 1)) Or
                        Asc(Mid(StrPic(ii1), ii + 1, 1)) = Asc(Mid(FileNamePic, Len(FileNamePic) - StrPLen + 1 + ii, 1)) - 32 Then    '拡張子一致
                        strSame = strSame + 1
                    End If
                Next
                ' Every character of the extension must have matched, so "photo.jpeg" does not
                ' match "jpg", since the last three characters are "peg".
                If strSame = StrPLen Then
                    ChkPicFlag = 1
                End If
            Next
        End If
    End Sub
    Public Sub chkZip(ByVal UrlA As String)    '拡張子取得
        ChkZipFlag = 0
        Dim strSame As Integer
        Dim strZip(10) As String
        strZip(0) = "-"
        strZip(1) = "rar"
        strZip(2) = "zip"
        strZip(3) = "-"
        strZip(4) = "-"
        strZip(5) = "-"
        strZip(6) = "-"
        strZip(7) = "-"
        strZip(8) = "-"
        strZip(9) = "-"
        strZip(10) = "-"
        If UrlA <> "" Then
            For ii1 = 0 To 10
                Dim strZLen As Integer
                Dim ii As Integer
                strZLen = Len(strZip(ii1))
                strSame = 0
                For ii = 0 To strZLen - 1
                    ' Compares the last strZLen characters of the name with the slot. For "a.ZIP",
                    ' slot 2 ("zip") matches all three characters, so the flag becomes 2.
                    If Asc(Mid(strZip(ii1), ii + 1, 1)) = Asc(Mid(UrlA, Len(UrlA) - strZLen + 1 + ii, 1)) Or
                       Asc(Mid(strZip(ii1), ii + 1, 1)) - 32 = Asc(Mid(UrlA, Len(UrlA) - strZLen + 1 + ii, 1)) Or
                        Asc(Mid(strZip(ii1), ii + 1, 1)) = Asc(Mid(UrlA, Len(UrlA) - strZLen + 1 + ii, 1)) - 32 Then    '拡張子一致
                        strSame = strSame + 1
                    End If
                Next
                If strSame = strZLen Then
                    ' A later matching slot overwrites an earlier one, because the loop runs
                    ' through all eleven slots.
                    ChkZipFlag = ii1
                End If
            Next
        End If
    End Sub
    Public Sub ZipListUp(ByVal URL As String)
        Dim Cnt As Integer
        Dim j As Integer
        Form1.CheckedListBox1.Items.Clear()
        chkZip(URL)
        Select Case ChkZipFlag
            Case Is = 1
                MsgBox("rarファイルへは対応しておりません。")
            Case Is = 2
                For j = 0 To 9999
                    strFileName(j) = ""
                Next
                Cnt = 0
                ' Entry names are decoded as Shift_JIS, so ZipOpen must read the archive the same
                ' way for bZip.Item(FileName) to find the stored names.
                Using zip As ZipFile = ZipFile.Read(URL, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                    For Each e As ZipEntry In zip
                        If e.IsDirectory = 0 Then
                            chkPic(e.FileName)
                            ' Directory entries and non-image files are skipped, so Cnt counts
                            ' images only and the list indices stay contiguous.
                            If ChkPicFlag = 1 Then
                                strFileName(Cnt) = e.FileName
                                Form1.CheckedListBox1.Items.Add(Cnt)
                                Cnt = Cnt + 1
                            End If
                        End If
                    Next
                End Using
        End Select
    End Sub
    Public Sub ZipOpen(ByVal URL As String, ByVal FileName As String)
        ' An empty name stops both of Form1's timers, so a timed sequence does not retry after
        ' this message.
        If FileName = "" Then
            MsgBox("Err")
            If Form1.Timer1.Enabled = True Then
                Form1.Timer1.Enabled = False
            End If
            If Form1.Timer2.Enabled = True Then
                Form1.Timer2.Enabled = False
            End If
        Else
            Using bZip As ZipFile = ZipFile.Read(URL, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                Dim bzipE As ZipEntry = bZip.Item(FileName)
                Dim extDir As String = Path.GetFullPath(AppFolder & "\exttemp\")
                Dim extTarget As String = Path.GetFullPath(Path.Combine(extDir, FileName))
                ' GetFullPath resolves "..", so an entry such as "..\x.jpg" lands outside exttemp,
                ' and the sub returns without extracting it.
                If Not extTarget.StartsWith(extDir, StringComparison.OrdinalIgnoreCase) Then Exit Sub
                ' Extraction keeps the entry's relative path under exttemp, and an existing file
                ' at that path is reused instead of being extracted again.
                If System.IO.File.Exists(AppFolder & "\exttemp\" & FileName) = False Then bzipE.Extract(AppFolder & "\exttemp\")
            End Using
        End If
    End Sub

    Public Function CheckFileUsing(ByVal vstrFilePath As String) As Boolean
        Dim objFile As FileInfo = New FileInfo(vstrFilePath)
        ' The name is saved before the first move, because MoveTo changes objFile to the ".BK"
        ' name and the second move needs the original one.
        Dim strRename As String = objFile.Name
        If objFile.Exists = False Then Return False
        Try
            objFile.MoveTo(Path.Combine(objFile.DirectoryName,
                                        objFile.Name & ".BK"))
            objFile.MoveTo(Path.Combine(objFile.DirectoryName,
                                        strRename))
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function
End Module
