Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Linq
Imports System.Reflection
Imports Ionic.Zip

' Module1's globals and the default Form1 are shared, and Mono's windows belong to the thread that
' made them: every test runs on one thread, one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True, MaxParallelThreads:=1)>

''' <summary>
''' Reaches the program's default Form1 as a user does, and answers the modal dialogs it opens.
''' </summary>
Module Ui
    Function Window() As Zip画像抽出ソフト.Form1
        Return Zip画像抽出ソフト.My.MyProject.Forms.Form1
    End Function

    ''' <summary>
    ''' Writes pics.zip with Shift_JIS names into a new folder and returns its path in Windows form.
    ''' A name ending in "/" is a folder; every other entry is an 80x40 picture, 40x80 where the name
    ''' has "tall".
    ''' </summary>
    Function MakeZip(ParamArray names() As String) As String
        Dim zipPath = Path.Combine(NewFolder(), "pics.zip")
        Using zip As New ZipFile(System.Text.Encoding.GetEncoding("shift_jis"))
            For Each name In names
                If name.EndsWith("/") Then
                    zip.AddDirectoryByName(name)
                    Continue For
                End If
                Dim tall = name.Contains("tall")
                Using picture As New Bitmap(If(tall, 40, 80), If(tall, 80, 40)), bytes As New MemoryStream()
                    picture.Save(bytes, ImageFormat.Png)
                    zip.AddEntry(name, bytes.ToArray())
                End Using
            Next
            zip.Save(zipPath)
        End Using
        Return zipPath.Replace("/", "\")
    End Function

    Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' Shows Form1, with the program's folder moved to a new one, drops the file on it and returns
    ''' the messages shown. Mono's PictureBox loads ImageLocation in the background and throws when
    ''' it is set again before that ends, so the preview gets the time a user gives it.
    ''' </summary>
    Function Drop(file As String) As List(Of String)
        Zip画像抽出ソフト.Module1.AppFolder = NewFolder()
        Window().Show()
        Dim files As New DataObject(DataFormats.FileDrop, New String() {file})
        Dim said = Answering(Sub() Raise(Window(), "OnDragDrop", New DragEventArgs(files, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)))
        Pump(100)
        Return said
    End Function

    ''' <summary>Raises a control's event through its protected On... method.</summary>
    Sub Raise(target As Control, method As String, e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Runs act while a timer presses OK on each modal dialog, or Cancel on the folder dialog when
    ''' ok is False. Returns the texts of the message boxes.
    ''' </summary>
    Function Answering(act As Action, Optional ok As Boolean = True) As List(Of String)
        Dim said As New List(Of String)
        Using answer As New Timer With {.Interval = 50}
            AddHandler answer.Tick,
                Sub()
                    For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                        Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If text IsNot Nothing Then said.Add(CStr(text.GetValue(dialog)))
                        Dim button = If(ok OrElse dialog.CancelButton Is Nothing, dialog.AcceptButton, dialog.CancelButton)
                        button.PerformClick()
                    Next
                End Sub
            answer.Start()
            act()
        End Using
        Return said
    End Function

    ''' <summary>Presses a key on the list, then waits as Drop does.</summary>
    Sub Press(key As Keys)
        Raise(Window().CheckedListBox1, "OnKeyDown", New KeyEventArgs(key))
        Pump(100)
    End Sub

    ''' <summary>Lets the form's timers run for the given time.</summary>
    Sub Pump(milliseconds As Integer)
        Dim clock = Stopwatch.StartNew()
        While clock.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub
End Module
