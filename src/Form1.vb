' Keeps a list of sound files, loads the chosen one into the media player and shows its RIFF/WAVE
' header fields in Form2. Files come in through addFiles, either from the open-file dialog or from
' LoadFilesFromFolder's recursive folder scan. Both paths fill the parallel 1-based arrays
' filePaths and fileFolders, where list item k maps to array index k + 1. Selecting an item runs
' Start and then StartProcessing, while Button2 parses the header. The isBusy and isCancelled
' flags are shared across handlers, and Application.DoEvents lets Escape or a close attempt change
' them in the middle of a load.
Imports System.IO
Imports System.Threading
Imports System.Text

Public Class Form1
    ''' <summary>
    ''' True while files are being added, a folder is scanned or a selection is processed; most
    ''' handlers exit early when it is set, and closing is refused.
    ''' </summary>
    Private isBusy As Boolean
    ''' <summary>
    ''' Set by Escape during busy work or by a close attempt, read by the loops in addFiles and
    ''' LoadFilesFromFolder, and cleared only when a folder scan starts.
    ''' </summary>
    Private isCancelled As Boolean
    ''' <summary>
    ''' Working copy of the last chosen folder, loaded from and saved to My.Settings.
    ''' </summary>
    Private dirName2 As String
    Private filter2 As String
    ''' <summary>
    ''' Slot 0 is never filled, so once a file is added the length is the list count plus one.
    ''' </summary>
    Private filePaths() As String = Array.Empty(Of String)()
    Private fileFolders() As String = Array.Empty(Of String)()
    '------------------------------------------------------------
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Show()
        Me.Focus()
        ' KeyPreview lets Form1_KeyDown see Escape even when a child control has the focus.
        Me.KeyPreview = True
        dirName2 = My.Settings.dirName
        filter2 = My.Settings.filter
        TextBox2.Text = filter2
    End Sub

    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' While a load runs, the close is refused and cancellation is requested, so the user has
        ' to close again once the load stops; settings are saved only on a close that goes
        ' through.
        If isBusy Then
            isCancelled = True
            e.Cancel = True
        Else
            Call SaveSettings()
        End If
    End Sub

    Private Sub btnAddfile_Click(sender As Object, e As EventArgs) Handles btnAddfile.Click
        If isBusy Then Exit Sub
        OpenFileDialog1.Filter = "WAV Sound|*.wav|All files|*.*"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            isBusy = True
            ' addFiles runs on the UI thread, and isBusy makes other handlers reached through its
            ' DoEvents calls exit early.
            addFiles(OpenFileDialog1.FileNames)
            isBusy = False
        End If
    End Sub

    Private Sub btnClearfiles_Click(sender As Object, e As EventArgs) Handles btnClearfiles.Click
        If isBusy Then Exit Sub
        If lstFiles.Items.Count > 0 Then
            Dim dr As DialogResult = MessageBox.Show("Do you want to clear the list?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = DialogResult.Yes Then
                lstFiles.Items.Clear()
                ' The arrays go back to empty, and addFiles resizes them from the list count, so
                ' slot 0 reappears with the next file.
                filePaths = Array.Empty(Of String)()
                fileFolders = Array.Empty(Of String)()
                ToolStripStatusLabel1.Text = ""
                AxWindowsMediaPlayer1.Visible = False
                AxWindowsMediaPlayer1.URL = ""
            End If
        End If
    End Sub

    Private Sub btnFromfolder_Click(sender As Object, e As EventArgs) Handles btnFromfolder.Click
        If isBusy Then Exit Sub
        With FolderBrowserDialog1
            .SelectedPath = dirName2
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                dirName2 = .SelectedPath
                Label3.Text = "Loading!"
                ConfigControls(False)
                ' The form takes the focus from the disabled list, so that Escape still reaches it.
                Me.Focus()
                LoadFilesFromFolder(dirName2)
                ConfigControls(True)
                ' Blocks the UI thread for half a second; after a cancel the label keeps
                ' "Cancelled!" because of the check below.
                Thread.Sleep(500)
                If isCancelled = False Then
                    Label3.Text = "Ready!"
                End If
            End If
        End With
    End Sub

    Private Sub ConfigControls(ByVal bool As Boolean)
        ToolStrip1.Enabled = bool
        Button2.Enabled = bool
        lstFiles.Enabled = bool
        AxWindowsMediaPlayer1.Enabled = bool
        TextBox2.Enabled = bool
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        Me.callWebsite("https://author.example/wavview.html")
    End Sub

    Private Sub btnQuit_Click(sender As Object, e As EventArgs) Handles btnQuit.Click
        Dim dr As DialogResult = MessageBox.Show("Do you want to exit the application?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If dr = DialogResult.Yes Then
            Call SaveSettings()
            Application.Exit()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Converts the 0-based list index to the 1-based array index; with no selection, -1 + 1 =
        ' 0 fails the check.
        Dim NR As Integer = lstFiles.SelectedIndex + 1
        If NR < 1 OrElse NR >= filePaths.Length Then Exit Sub
        Dim filePath As String = filePaths(NR)
        Dim bytes() As Byte = File.ReadAllBytes(filePath)
        ' The header fields read below end at byte 35.
        If bytes.Length < 36 Then Exit Sub
        Dim content As String = File.ReadAllText(filePath)
        Dim sb As New StringBuilder
        sb.AppendLine($"chunkID: {Mid(content, 1, 4)}")
        sb.AppendLine($"chunkSize: {GetChunkSize(bytes, 4)}")
        Dim s As String = ""
        ' i from 1 to 8 reads bytes 8 through 15, the format tag and the following subchunk ID.
        For i = 1 To 8
            s &= ChrW(bytes(7 + i))
        Next
        sb.AppendLine($"chunkID: {s}")
        sb.AppendLine($"chunkSize: {GetChunkSize(bytes, 16)}")
        ' The format code sits in bytes 20-21; for example, 01 00 gives 1 and selects the PCM
        ' branch below.
        Dim t As Integer = CInt(GetShort(bytes, 20))
        sb.Append($"Compression Code: {t}, ")
        '--------------------------------------
        If t = 1 Then
            '--pcm uncompressed--
            sb.Append($"not compressed {vbNewLine}")
            Dim no As Integer = GetShort(bytes, 22)
            sb.Append($"Channels: {no}")
            If no = 1 Then
                sb.Append($", Mono {vbNewLine}")
            ElseIf no = 2 Then
                sb.Append($", Stereo {vbNewLine}")
            Else
                sb.Append($"{vbNewLine}")
            End If

            sb.AppendLine($"Sample Rate: {GetInt(bytes, 24)}")
            sb.AppendLine($"Average Bytes/sec: {GetInt(bytes, 28)}")
            sb.AppendLine($"Block Align: {GetShort(bytes, 32)}")
            sb.AppendLine($"Bits per Sample: {GetShort(bytes, 34)}")
            ' The length from FileDossier.MCI.GetMediaLength is divided by 1000 before display.
            Dim dur As Double = CSng(FileDossier.MCI.GetMediaLength(filePath)) / 1000.0
            Dim st As String = dur.ToString
            ' Only the first comma becomes a dot, so a culture-formatted value such as 3,5 is
            ' shown as 3.5.
            Dim i As Integer = InStr(1, st, ",")
            If i > 0 Then Mid(st, i, 1) = "."
            sb.AppendLine($"Duration: {st}")
            '--------------------------------
        Else
            ' A code not listed here adds no name, leaving the line ending after "Compression
            ' Code: t, ".
            Select Case t
                Case 0
                    sb.Append($"unknown compression {vbNewLine}")
                Case 1
                    sb.Append($"PCM/uncompressed {vbNewLine}")
                Case 2
                    sb.Append($"Microsoft ADPCM {vbNewLine}")
                Case 6
                    sb.Append($"ITU G.711 a-law {vbNewLine}")
                Case 7
                    sb.Append($"ITU G.711 µ-law {vbNewLine}")
                Case 17
                    sb.Append($"IMA ADPCM {vbNewLine}")
                Case 20
                    sb.Append($"ITU G.723 ADPCM (Yamaha) {vbNewLine}")
                Case 49
                    sb.Append($"GSM 6.10 {vbNewLine}")
                Case 64
                    sb.Append($"ITU G.721 ADPCM {vbNewLine}")
                Case 80
                    sb.Append($"MPEG {vbNewLine}")
                Case 65535
                    sb.Append($"Experimental {vbNewLine}")
            End Select
        End If
        '--------------------------------------

        Form2.TextBox1.Text = sb.ToString
        ' Moves the focus to Label1 so TextBox1 does not hold it when Form2 appears.
        Form2.ActiveControl = Form2.Label1
        Form2.Show()
    End Sub

    Private Function GetChunkSize(ByVal bytes() As Byte, ByVal startIndex As Integer) As String
        ' Reads four little-endian bytes, in Long since the high byte times 16777216 overflows
        ' Integer. Example: 24 08 01 00 gives 36 + 2048 + 65536 + 0 = 67620.
        GetChunkSize = (bytes(startIndex) + (256 * bytes(startIndex + 1)) + (65536 * bytes(startIndex + 2)) + (16777216L * bytes(startIndex + 3))).ToString
    End Function

    ''' <summary>
    ''' Two little-endian bytes; for example, 02 00 gives 2, and the range 0 to 65535 lets the
    ''' Experimental case be reached.
    ''' </summary>
    Private Function GetShort(ByVal bytes() As Byte, ByVal startIndex As Integer) As String
        GetShort = (bytes(startIndex) + (256 * bytes(startIndex + 1))).ToString
    End Function

    ''' <summary>
    ''' Same four-byte little-endian sum as GetChunkSize; for example, 44 AC 00 00 gives 68 + 44032
    ''' = 44100.
    ''' </summary>
    Private Function GetInt(ByVal bytes() As Byte, ByVal startIndex As Integer) As String
        GetInt = (bytes(startIndex) + (256 * bytes(startIndex + 1)) + (65536 * bytes(startIndex + 2)) + (16777216L * bytes(startIndex + 3))).ToString
    End Function

    Private Sub lstFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseDoubleClick
        If lstFiles.Items.Count = 0 Then Exit Sub
        If e.Button = MouseButtons.Left Then
            ' Uses the same +1 mapping and opens the file with the program the shell associates
            ' with it.
            Dim filePath As String = filePaths(lstFiles.SelectedIndex + 1)
            Process.Start(filePath)
        End If
    End Sub

    Private Sub lstFiles_MouseMove(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseMove
        ' IndexFromPoint returns -1 when the pointer is not over an item.
        Dim idx As Integer = lstFiles.IndexFromPoint(e.Location)
        If idx <> -1 Then
            If idx < lstFiles.Items.Count Then
                ' Comparing before setting avoids resetting the tooltip on every mouse move.
                If ToolTip1.GetToolTip(lstFiles) <> fileFolders(idx + 1) Then
                    ToolTip1.SetToolTip(lstFiles, fileFolders(idx + 1))
                End If
            End If
        End If
    End Sub

    Private Sub lstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFiles.SelectedIndexChanged
        Call Start()
    End Sub

    Private Sub Start()
        ' Refuses while busy, so selection changes raised during a scan do not load a file.
        If isBusy Then Exit Sub
        If lstFiles.Items.Count = 0 Then
            MessageBox.Show("Please add files.", "Add files", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            isBusy = True
            Try
                StartProcessing()
            Catch ex As System.Exception
                MessageBox.Show(ex.Message)
            Finally
                isBusy = False
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub StartProcessing()
        Dim selectedIndex As Integer = lstFiles.SelectedIndex + 1

        If selectedIndex < 0 OrElse selectedIndex >= filePaths.Length Then
            MessageBox.Show("Invalid selection.")
            Return
        End If

        Dim selectedFilePath As String = filePaths(selectedIndex)

        If Not My.Computer.FileSystem.FileExists(selectedFilePath) Then
            MessageBox.Show("File Not Found: " & selectedFilePath)
            Return
        End If

        Me.Cursor = Cursors.WaitCursor
        ' Clears the player and the status first, and DoEvents repaints them with the wait cursor
        ' before the file is read.
        AxWindowsMediaPlayer1.URL = ""
        ToolStripStatusLabel1.Text = ""
        Application.DoEvents()

        Dim selectedFileInfo As New FileInfo(selectedFilePath)
        Dim extension As String = selectedFileInfo.Extension.ToLower.TrimStart("."c)
        Dim fileSize As Long = selectedFileInfo.Length
        Dim contentText As String = File.ReadAllText(selectedFilePath)
        Dim contentBytes() As Byte = File.ReadAllBytes(selectedFilePath)

        ' Plays the file when the extension matches or when the header carries the RIFF/WAVE
        ' signature. The header is only read from files of at least 12 bytes.
        If (extension = "wav" OrElse extension = "wave") OrElse (contentBytes.Length >= 12 AndAlso Mid(contentText, 1, 4) = "RIFF" AndAlso ChrW(contentBytes(8)) = "W" AndAlso ChrW(contentBytes(9)) = "A" AndAlso ChrW(contentBytes(10)) = "V" AndAlso ChrW(contentBytes(11)) = "E") Then
            AxWindowsMediaPlayer1.Visible = True
            AxWindowsMediaPlayer1.URL = selectedFilePath
        End If

        ' The status shows the full path and the file size in bytes.
        ToolStripStatusLabel1.Text = $"{selectedFilePath};  {fileSize}"
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub HandleImageLoadError(filePath As String, ex As Exception)
        ToolStripStatusLabel1.Text = "Error loading image: " & filePath
        MessageBox.Show("Error loading image: " & ex.Message)
    End Sub

    Private Sub addFiles(TfileNames() As String)
        Try
            ' Starting from the current list count makes new entries append after the existing
            ' ones.
            Dim i As Integer = lstFiles.Items.Count
            For Each fileName In TfileNames
                ' Contains skips a path that is already listed, so only new paths pass.
                If Not filePaths.Contains(fileName) Then
                    ' DoEvents lets Escape reach Form1_KeyDown and set isCancelled between files.
                    Application.DoEvents()
                    Dim fi As New FileInfo(fileName)
                    ' Lists are 1-based: list item k maps to filePaths(k + 1) and fileFolders(k
                    ' + 1), and slot 0 stays empty. With an empty list, i = 0, so both arrays grow
                    ' to length 2 and the first name goes into index 1.
                    Array.Resize(filePaths, i + 1 + 1)
                    Array.Resize(fileFolders, i + 1 + 1)
                    filePaths(i + 1) = fileName
                    fileFolders(i + 1) = fi.DirectoryName
                    lstFiles.Items.Add(fi.Name)
                    i += 1
                    ' Cancellation is checked after each add, so the file just added stays listed.
                    If isCancelled Then Exit For
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hands the URL to Process.Start, and a failure is reported in a message box instead of
    ''' propagating.
    ''' </summary>
    Private Sub callWebsite(ByVal Url As String)
        Try
            System.Diagnostics.Process.Start(Url)
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "Could not open website", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LoadFilesFromFolder(ByVal folderPath As String)
        ' A subfolder's call hands back the isBusy it found, so the load stays busy until the
        ' outermost call ends.
        Dim wasBusy As Boolean = isBusy
        Try
            isBusy = True
            isCancelled = False
            '----------------------
            filter2 = TextBox2.Text
            ' Directory.GetFiles applies the pattern from TextBox2, for example *.wav, only to
            ' files directly in this folder; subfolders are handled by the recursion below.
            Call addFiles(Directory.GetFiles(folderPath, filter2))
            '----------------------
            For Each folder As String In Directory.GetDirectories(folderPath)
                Application.DoEvents()
                ' The check comes after DoEvents and before the recursive call, so a cancel stops
                ' the scan before entering another subfolder.
                If isCancelled Then Exit For
                LoadFilesFromFolder(folder)
            Next
        Catch ex As System.Exception
        Finally
            ' Restoring the value the call found keeps isBusy True until the outermost scan
            ' returns.
            isBusy = wasBusy
        End Try
    End Sub

    ''' <summary>
    ''' Reads the filter from TextBox2 at save time, so a filter typed but never used is still
    ''' stored.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.dirName = dirName2
        filter2 = TextBox2.Text
        My.Settings.filter = filter2
        My.Settings.Save()
    End Sub

    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape counts only while busy, so it has no effect when idle.
        If isBusy = True AndAlso e.KeyCode = System.Windows.Forms.Keys.Escape Then
            isCancelled = True
            Label3.Text = "Cancelled!"
        End If
    End Sub
End Class
