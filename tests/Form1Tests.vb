' One test a job of shared/jobs.md (but 7 and 8), through Form1 and Form2 as the program joins them,
' then the rules that the jobs rest on. Modal dialogs are answered by a timer.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' A new random folder under the temp path per test-class instance; the constructor creates it,
    ''' and Dispose deletes it with everything the test wrote into it.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly form As WAVView.Form1
    ''' <summary>
    ''' The caption of each modal dialog the timer answered, in the order they appeared, so tests
    ''' can check which dialogs were shown and how many.
    ''' </summary>
    Private ReadOnly captions As New List(Of String)
    Private dialogAnswer As DialogResult
    ''' <summary>
    ''' A WinForms timer ticks only while messages are pumped, as inside a modal dialog's loop. Once
    ''' started it is never stopped before Dispose, so every later dialog in the test gets the same
    ''' answer.
    ''' </summary>
    Private WithEvents dialogTimer As New Timer With {.Interval = 1}

    Public Sub New()
        Directory.CreateDirectory(dir)
        ' Reset must come before dirName is set, or it would wipe the folder; both must happen
        ' before Form1 is built, since the form reads its saved folder and filter from these
        ' settings.
        WAVView.My.MySettings.Default.Reset()
        WAVView.My.MySettings.Default.dirName = dir
        form = New WAVView.Form1()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is disposed first so that no tick answers a form while the form is being torn
        ' down.
        dialogTimer.Dispose()
        form.Dispose()
        ' Reset again so that settings changed by this test do not carry into the next one.
        WAVView.My.MySettings.Default.Reset()
        Directory.Delete(dir, True)
    End Sub

    ' Answers each modal dialog with the given result and notes its caption.
    Private Sub dialogTimer_Tick(sender As Object, e As EventArgs) Handles dialogTimer.Tick
        ' The list is copied because setting DialogResult on a modal form closes it, which changes
        ' OpenForms during the loop. Checking for None keeps a form already answered, but not yet
        ' closed, from being noted twice.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.DialogResult = DialogResult.None Then
                captions.Add(f.Text)
                f.DialogResult = dialogAnswer
            End If
        Next
    End Sub

    ''' <summary>
    ''' This must be called before the action that opens the dialog, because ShowDialog blocks this
    ''' thread until the timer answers.
    ''' </summary>
    Private Sub Answer(result As DialogResult)
        dialogAnswer = result
        dialogTimer.Start()
    End Sub

    Private Shared Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        ' Calls a non-public instance method by name on the runtime type of the target and returns
        ' its result.
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ' Adds files as btnAddfile does once its dialog is answered.
    Private Sub AddFiles(ParamArray paths() As String)
        ' The String array is wrapped in an Object array so that it reaches addFiles as one
        ' argument; passed bare, it would be taken as the argument list itself.
        Invoke(form, "addFiles", New Object() {paths})
    End Sub

    Private Function Items() As String()
        Return form.lstFiles.Items.Cast(Of String).ToArray()
    End Function

    ' Writes a 16-bit PCM WAV file, with the given chunk bytes between fmt and data.
    Private Function MakeWav(name As String, rate As Integer, channels As Short, seconds As Double, Optional between() As Byte = Nothing) As String
        between = If(between, New Byte() {})
        ' For example, 8000 Hz, 1 channel and 0.1 s give 8000 × 1 × 2 × 0.1 = 1600 data bytes.
        Dim dataSize As Integer = CInt(rate * channels * 2 * seconds)
        Dim filePath As String = Path.Combine(dir, name)
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        Using w As New BinaryWriter(File.Create(filePath))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
            ' The RIFF size counts everything after this field: "WAVE" (4) plus the 24-byte fmt
            ' chunk makes 28, then the extra chunks, the 8-byte data header and the data. With
            ' 1600 data bytes and no extra chunks, that is 1636.
            w.Write(28 + between.Length + 8 + dataSize)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            w.Write(16)
            w.Write(CShort(1))
            w.Write(channels)
            w.Write(rate)
            w.Write(rate * channels * 2)
            w.Write(CShort(channels * 2))
            w.Write(CShort(16))
            ' The extra bytes must form whole chunks (id, size, body) for a chunk walker to get
            ' past them to data. They start at byte 36, after the format code at 20, channels at
            ' 22, rate at 24, byte rate at 28, block align at 32 and bits at 34.
            w.Write(between)
            w.Write(Text.Encoding.ASCII.GetBytes("data"))
            w.Write(dataSize)
            w.Write(New Byte(dataSize - 1) {})
        End Using
        Return filePath
    End Function

    Private Shared Sub Patch(filePath As String, offset As Integer, bytes() As Byte)
        ' OpenWrite keeps the existing bytes and length, so only the bytes at the offset change.
        Using s As FileStream = File.OpenWrite(filePath)
            s.Position = offset
            s.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    ' Lists the file, selects it and clicks Technical; returns the text of the File Format window.
    Private Function TechnicalText(filePath As String) As String
        AddFiles(filePath)
        ' The last item is the file just added, unless that path was already listed.
        form.lstFiles.SelectedIndex = form.lstFiles.Items.Count - 1
        form.Button2.PerformClick()
        ' Button2 is the Technical button; its text goes into Form2's default instance.
        Return WAVView.My.MyProject.Forms.Form2.TextBox1.Text
    End Function

    <Fact>
    Public Sub StartOpensForm1WithTheSavedFilterAndFolder()
        Dim app As Object = WAVView.My.MyProject.Application
        ' Runs the application's main-form setup without starting a message loop, so the title can
        ' be read.
        Invoke(app, "OnCreateMainForm")
        Dim mainForm As Form = app.GetType().GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app)
        Assert.Equal("WAVView 1.03", mainForm.Text)
        Assert.Equal("*.*", form.TextBox2.Text)
        Answer(DialogResult.Cancel)
        ' Cancel closes the folder dialog without loading. The dialog's preset path shows that the
        ' saved folder was used.
        form.btnFromfolder.PerformClick()
        Assert.Equal(dir, form.FolderBrowserDialog1.SelectedPath)
    End Sub

    <Fact>
    Public Sub AddFilesListsEachPathOnceWithItsFolderAsTooltip()
        Dim a As String = MakeWav("a.wav", 8000, 1, 0.1)
        Dim b As String = MakeWav(Path.Combine("sub", "b.wav"), 8000, 1, 0.1)
        ' The repeated a and the second call for b check that duplicates are dropped.
        AddFiles(a, b, a)
        AddFiles(b)
        Assert.Equal({"a.wav", "b.wav"}, Items())
        Dim itemB As Drawing.Rectangle = form.lstFiles.GetItemRectangle(1)
        ' The pointer is put two pixels inside the second item, so the tooltip names the folder of
        ' b.
        Invoke(form.lstFiles, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, itemB.X + 2, itemB.Y + 2, 0))
        Assert.Equal(Path.GetDirectoryName(b), form.ToolTip1.GetToolTip(form.lstFiles))
    End Sub

    <Fact>
    Public Sub AddFromFolderListsTheMatchingFilesOfAllSubfolders()
        MakeWav("a.wav", 8000, 1, 0.1)
        MakeWav(Path.Combine("sub", "deeper", "b.wav"), 8000, 1, 0.1)
        File.WriteAllText(Path.Combine(dir, "sub", "c.txt"), "not a sound")
        form.TextBox2.Text = "*.wav"
        Answer(DialogResult.OK)
        form.btnFromfolder.PerformClick()
        Assert.Equal({"a.wav", "b.wav"}, Items())
        Assert.Equal("Ready!", form.Label3.Text)
    End Sub

    ' Loads three subfolders of one file each; the given action runs at the DoEvents between the
    ' first subfolder and the second.
    Private Sub LoadAndStopWith(action As Action)
        For i As Integer = 1 To 3
            MakeWav(Path.Combine($"d{i}", "f.wav"), 8000, 1, 0.01)
        Next
        Dim posted As Boolean = False
        AddHandler form.lstFiles.Invalidated,
            Sub()
                ' The flag makes the action run only once, when the first file appears.
                ' BeginInvoke posts it to run at the next message pump rather than inside this
                ' handler.
                If Not posted AndAlso form.lstFiles.Items.Count = 1 Then
                    posted = True
                    form.BeginInvoke(action)
                End If
            End Sub
        Answer(DialogResult.OK)
        form.btnFromfolder.PerformClick()
        ' Fewer than three items means the load stopped before it reached every subfolder.
        Assert.True(form.lstFiles.Items.Count < 3)
    End Sub

    <Fact>
    Public Sub EscapeWhileLoadingStopsTheLoad()
        LoadAndStopWith(Sub() Invoke(form, "OnKeyDown", New KeyEventArgs(Keys.Escape)))
        Assert.Equal("Cancelled!", form.Label3.Text)
    End Sub

    <Fact>
    Public Sub ClosingWhileLoadingIsRefusedAndStopsTheLoad()
        LoadAndStopWith(Sub() form.Close())
        ' A form shown without a dialog is disposed when it closes, so a form still alive shows
        ' that the close was refused.
        Assert.False(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ClearListEmptiesTheListStatusAndPlayer()
        AddFiles(MakeWav("a.wav", 8000, 1, 0.1))
        form.lstFiles.SelectedIndex = 0
        Answer(DialogResult.Yes)
        form.btnClearfiles.PerformClick()
        Assert.Empty(Items())
        Assert.Equal("", form.ToolStripStatusLabel1.Text)
        Assert.False(form.AxWindowsMediaPlayer1.Visible)
        Assert.Equal("", form.AxWindowsMediaPlayer1.URL)
    End Sub

    <Fact>
    Public Sub SelectingHandsWavFilesByNameOrHeaderToThePlayer()
        Dim a As String = MakeWav("a.wav", 8000, 1, 0.1)
        Dim header As String = Path.Combine(dir, "noext")
        File.Copy(a, header)
        Dim text As String = Path.Combine(dir, "c.txt")
        File.WriteAllText(text, "a text that is not a sound")
        AddFiles(a, header, text)
        form.lstFiles.SelectedIndex = 0
        ' The status shows the path, a semicolon, two spaces and the file length in bytes.
        Assert.Equal($"{a};  {New FileInfo(a).Length}", form.ToolStripStatusLabel1.Text)
        Assert.True(form.AxWindowsMediaPlayer1.Visible)
        Assert.Equal(a, form.AxWindowsMediaPlayer1.URL)
        form.lstFiles.SelectedIndex = 1
        ' This copy has no .wav name, yet it still plays, so the file's header alone is enough.
        Assert.Equal(header, form.AxWindowsMediaPlayer1.URL)
        form.lstFiles.SelectedIndex = 2
        Assert.Equal("", form.AxWindowsMediaPlayer1.URL)
    End Sub

    <Fact>
    Public Sub SelectingAShortOrUnreadableFileLeavesTheListUsable()
        Dim a As String = MakeWav("a.wav", 8000, 1, 0.1)
        Dim tiny As String = Path.Combine(dir, "tiny")
        ' Only 4 bytes, too short for any chunk.
        File.WriteAllText(tiny, "RIFF")
        AddFiles(a, tiny)
        Answer(DialogResult.OK)
        form.lstFiles.SelectedIndex = 1
        ' OK is already armed, so an empty list here shows that selecting the short file raised no
        ' dialog.
        Assert.Empty(captions)
        Assert.Equal($"{tiny};  4", form.ToolStripStatusLabel1.Text)
        form.Button2.PerformClick()
        ' FileShare.None makes the program's own read of the file fail while it is selected. The
        ' single caption after this is that failure, so clicking Technical on the short file
        ' raised none.
        Using New FileStream(a, FileMode.Open, FileAccess.Read, FileShare.None)
            form.lstFiles.SelectedIndex = 0
        End Using
        Assert.Single(captions)
        Assert.Equal(Cursors.Default, form.Cursor)
        form.lstFiles.SelectedIndex = 1
        Assert.Equal($"{tiny};  4", form.ToolStripStatusLabel1.Text)
    End Sub

    <Fact>
    Public Sub SelectingWithAnEmptyListAsksForFiles()
        Answer(DialogResult.OK)
        Invoke(form, "Start")
        Assert.Equal({"Add files"}, captions)
    End Sub

    <Fact>
    Public Sub TechnicalShowsTheFormatAndTheDurationPastOtherChunks()
        Dim list() As Byte = {AscW("L"), AscW("I"), AscW("S"), AscW("T"), 4, 0, 0, 0, 1, 2, 3, 4}
        ' The 12-byte LIST chunk (id, size 4, four body bytes) moves data past byte 36. Duration
        ' is 40000 data bytes (8000 × 2 × 2.5) divided by 16000 bytes per second, giving 2.5.
        Dim text As String = TechnicalText(MakeWav("a.wav", 8000, 1, 2.5, list))
        Assert.Contains("Compression Code: 1, not compressed", text)
        Assert.Contains("Channels: 1, Mono", text)
        ' Each value is matched up to the line end, so a longer number that begins with it would
        ' not pass.
        Assert.Contains("Sample Rate: 8000" & Environment.NewLine, text)
        Assert.Contains("Average Bytes/sec: 16000" & Environment.NewLine, text)
        Assert.Contains("Block Align: 2" & Environment.NewLine, text)
        Assert.Contains("Bits per Sample: 16" & Environment.NewLine, text)
        Assert.Contains("Duration: 2.5" & Environment.NewLine, text)
    End Sub

    <Fact>
    Public Sub TechnicalReadsAll4BytesOfAChunkSize()
        Dim a As String = MakeWav("a.wav", 8000, 1, 0.1)
        ' The four bytes of this value are 64 7F E4 01, all nonzero, so any byte of the size left
        ' unread changes the number shown.
        Patch(a, 4, BitConverter.GetBytes(31752036))
        Assert.Contains("chunkSize: 31752036" & Environment.NewLine, TechnicalText(a))
    End Sub

    <Fact>
    Public Sub TechnicalNamesFormat65535Experimental()
        Dim a As String = MakeWav("a.wav", 8000, 1, 0.1)
        ' Bytes 20–21 hold the format code; FF FF reads as 65535.
        Patch(a, 20, {&HFF, &HFF})
        Assert.Contains("Compression Code: 65535, Experimental", TechnicalText(a))
    End Sub

    <Fact>
    Public Sub ExitAsksThenSavesTheFilterForTheNextStart()
        form.TextBox2.Text = "*.aiff"
        Answer(DialogResult.Yes)
        form.btnQuit.PerformClick()
        Assert.Equal({"Confirmation"}, captions)
        Assert.True(form.IsDisposed)
        ' Reload discards the values held in memory and reads the stored ones, so the check proves
        ' the filter was saved.
        WAVView.My.MySettings.Default.Reload()
        Using nextForm As New WAVView.Form1()
            nextForm.Show()
            Assert.Equal("*.aiff", nextForm.TextBox2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesTheFilter()
        form.TextBox2.Text = "*.aiff"
        ' No dialog is answered here, so an ordinary close saves the filter without asking.
        form.Close()
        WAVView.My.MySettings.Default.Reload()
        Assert.Equal("*.aiff", WAVView.My.MySettings.Default.filter)
    End Sub
End Class
