''' <summary>
''' Converts dropped WAV and MP3 files to MP3 by running an external encoder through the command
''' shell, one file at a time. loadini reads presets from an ini beside the program into TextBox2
''' and ComboBox1. addfiles identifies each dropped file with filetype and keeps seven list boxes as
''' parallel columns, where row i in each describes the same file. Button3 runs checkenc and then
''' convert, which calls convertfile for each row: the source is copied into a scratch folder,
''' encoded, given back an MP3's trailing tag from readtag and its source's modified time, and moved
''' to the output folder. The shared stopped flag, set by Button5, ends that loop.
''' </summary>
Public Class main_form
    Private defcml As String
    Private stopped As Boolean
    ''' <summary>
    ''' ListBox8 text is found by using a result code as an index into this array, so ERR_NONE
    ''' through ERR_LWT_FALSE must be 0 to 4 in this order; ERR_EMPTY is never used as an index.
    ''' </summary>
    Private ReadOnly resultmsg() As String = {ERR_NONE_MSG, ERR_NO_CHANGE_MSG, ERR_TAG_READ_FALSE_MSG, ERR_TAG_WRITE_FALSE_MSG, ERR_LWT_FALSE_MSG}

    Private Sub main_form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim msg As String = loadini()
        If msg <> "" Then MsgBox(ERR_MSG_005 & msg, MsgBoxStyle.Critical, TITLE_ERR_MSG)
    End Sub

    ''' <summary>
    ''' Writes DEFINI beside the program when the ini is missing, then fills TextBox2 and ComboBox1
    ''' from it. Returns the exception's message when the ini can't be written.
    ''' </summary>
    Function loadini() As String
        Dim path As String = IO.Path.Combine(Application.StartupPath, INI_FILE)
        ' An existing ini is never overwritten, so user edits survive; only a missing one is
        ' recreated from DEFINI.
        If Not IO.File.Exists(path) Then
            Try
                IO.File.WriteAllText(path, DEFINI)
            Catch ex As Exception
                Return ex.Message
            End Try
        End If
        defcml = readini(path, SEC_DEF, KEY_CML)
        TextBox2.Text = defcml
        ComboBox1.Items.Clear()
        Dim cml As String = readini(path, SEC_ITEM & 0, KEY_CML)
        ' Sections are probed in order from index 0 and the first missing one ends the list, so
        ' sections 0, 1 and 3 load only two presets.
        Do Until cml Is Nothing
            ComboBox1.Items.Add(cml)
            cml = readini(path, SEC_ITEM & ComboBox1.Items.Count, KEY_CML)
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' The value of key in [section], or Nothing when either is missing.
    ''' </summary>
    Function readini(ByVal path As String, ByVal section As String, ByVal key As String) As String
        Dim insection As Boolean = False
        ' The file is reread for every lookup, and the first matching line in the file wins.
        For Each line As String In IO.File.ReadAllLines(path)
            line = line.Trim()
            If line.StartsWith("[") Then
                ' Any header line switches the state, so a key only matches until the next section
                ' starts.
                insection = (line = "[" & section & "]")
            ElseIf insection AndAlso line.StartsWith(key & "=") Then
                Return line.Substring(key.Length + 1)
            End If
        Next
        Return Nothing
    End Function

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        TextBox2.Text = ComboBox1.Text
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        TextBox2.Text = defcml
    End Sub

    Sub showstep(ByVal msg As String)
        Label1.Text = msg
        Label1.Refresh()
    End Sub

    Private Sub ListBox1_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles ListBox1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub ListBox1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles ListBox1.DragDrop
        For Each msg As String In addfiles(CType(e.Data.GetData(DataFormats.FileDrop), String()))
            MsgBox(msg, MsgBoxStyle.Critical, TITLE_ERR_MSG)
        Next
    End Sub

    ''' <summary>
    ''' Registers the WAV and MP3 files among paths, then sorts the whole list by file name.
    ''' ListBox2 to ListBox7 keep, in step with ListBox1, the full path, folder, name, extension,
    ''' type and modified time. Returns the messages of the files left out with an error.
    ''' </summary>
    Function addfiles(ByVal paths() As String) As List(Of String)
        Dim errs As New List(Of String)
        ddLimit()
        setpb(paths.Length, CNT_MIN, CNT_STEP)
        For Each p As String In paths
            showstep(DISC_PROCS_009)
            ' The dot is removed and the case is kept, so "x.WAV" records "WAV".
            Dim ext As String = IO.Path.GetExtension(p).TrimStart("."c)
            showstep(DISC_PROCS_010)
            Dim full As String = IO.Path.GetFullPath(p)
            showstep(DISC_PROCS_011)
            Dim folder As String = IO.Path.GetDirectoryName(full)
            showstep(DISC_PROCS_012)
            Dim err As String = ""
            Dim ft As Integer = filetype(full, err)
            ' FT_NOP files are skipped without a message, and only read failures and files too
            ' large for an Integer length are reported.
            If ft = FT_ERR Then
                errs.Add(ERR_MSG_006 & err)
            ElseIf ft <> FT_NOP AndAlso New IO.FileInfo(full).Length > Integer.MaxValue Then
                errs.Add(ERR_MSG_010)
            ElseIf ft <> FT_NOP Then
                showstep(DISC_PROCS_013)
                ListBox1.Items.Add(IO.Path.GetFileName(full))
                ListBox2.Items.Add(full)
                ListBox3.Items.Add(folder)
                ListBox4.Items.Add(IO.Path.GetFileNameWithoutExtension(full))
                ListBox5.Items.Add(ext)
                ListBox6.Items.Add(ft)
                showstep(DISC_PROCS_014)
                ListBox7.Items.Add(IO.File.GetLastWriteTime(full).ToString(DATEFORMAT_STR))
            End If
            dosteppb()
        Next
        showstep(DISC_PROCS_015)
        Dim lists() As ListBox = {ListBox1, ListBox2, ListBox3, ListBox4, ListBox5, ListBox6, ListBox7}
        ' Each row gathers the seven columns for one file, and the rows are stable-sorted by file
        ' name. This re-sorts earlier entries too, so a second drop interleaves with the first.
        Dim rows = Enumerable.Range(0, ListBox1.Items.Count).Select(Function(r) lists.Select(Function(l) l.Items(r)).ToArray()).OrderBy(Function(row) CStr(row(0))).ToArray()
        showstep(DISC_PROCS_016)
        ' Stored results would no longer line up with the re-sorted rows, so they are dropped.
        ListBox8.Items.Clear()
        For c As Integer = 0 To lists.Length - 1
            lists(c).Items.Clear()
            For Each row As Object() In rows
                lists(c).Items.Add(row(c))
            Next
        Next
        Label2.Text = DISC_003 & ListBox1.Items.Count & DISC_004
        initpb()
        ddAntiLimit()
        Return errs
    End Function

    ''' <summary>
    ''' FT_WAV, FT_MP3 or FT_NOP from the file's first bytes; FT_ERR with err set when it can't be read.
    ''' </summary>
    Function filetype(ByVal path As String, ByRef err As String) As Integer
        ' Twelve bytes cover "RIFF", the four-byte size and "WAVE". A shorter file leaves zeros,
        ' so Substring(8, 4) always has text to read.
        Dim head(11) As Byte
        Try
            Using fs As IO.FileStream = IO.File.OpenRead(path)
                fs.Read(head, 0, head.Length)
            End Using
        Catch ex As Exception
            err = ex.Message
            Return FT_ERR
        End Try
        Dim text As String = System.Text.Encoding.ASCII.GetString(head)
        If text.StartsWith("RIFF") AndAlso text.Substring(8, 4) = "WAVE" Then Return FT_WAV
        ' After an ID3v2 header, MP3 is also recognised by the MPEG frame sync: a first byte of
        ' all ones and the top three bits of the second byte set.
        If text.StartsWith("ID3") OrElse (head(0) = &HFF AndAlso (head(1) And &HE0) = &HE0) Then Return FT_MP3
        Return FT_NOP
    End Function

    Private Sub Button4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button4.Click
        listallclear()
        labelallclear()
        initpb()
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Using dlg As New FolderBrowserDialog With {.Description = DISC_005}
            If dlg.ShowDialog() = DialogResult.OK Then TextBox1.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        Dim msg As String = checkenc()
        If msg = "" Then
            convert()
        Else
            MsgBox(msg, MsgBoxStyle.Critical, TITLE_ERR_MSG)
        End If
    End Sub

    ''' <summary>
    ''' The message of the first check that stops a conversion, or "".
    ''' </summary>
    Function checkenc() As String
        ' The checks run in order and the first failure wins; a running shell process named
        ' CMDPROCESSNAME blocks a new batch.
        If Process.GetProcessesByName(CMDPROCESSNAME).Length > 0 Then Return ERR_MSG_001
        If TextBox1.Text = "" Then Return ERR_MSG_003
        If Not IO.Directory.Exists(TextBox1.Text) Then Return ERR_MSG_002
        If ListBox1.Items.Count = 0 Then Return ERR_MSG_004
        Return ""
    End Function

    ''' <summary>
    ''' Converts every listed file into TextBox1's folder and shows each result in ListBox8.
    ''' Returns the ERR_ codes, in step with ListBox1.
    ''' </summary>
    Function convert() As Integer()
        ' Every row starts as ERR_EMPTY with a blank ListBox8 line. Rows skipped after a stop keep
        ' that value, and ListBox8 can be set by index.
        Dim results(ListBox1.Items.Count - 1) As Integer
        encLimit()
        Button5.Enabled = True
        stopped = False
        initpb()
        setpb(results.Length, CNT_MIN, CNT_STEP)
        Dim tmp As String = IO.Path.Combine(TextBox1.Text, TMPPATH)
        IO.Directory.CreateDirectory(tmp)
        ListBox8.Items.Clear()
        For i As Integer = 0 To results.Length - 1
            results(i) = ERR_EMPTY
            ListBox8.Items.Add("")
        Next
        For i As Integer = 0 To results.Length - 1
            If stopped Then Exit For
            results(i) = convertfile(i, tmp)
            If results(i) <> ERR_EMPTY Then ListBox8.Items(i) = resultmsg(results(i))
        Next
        ' The scratch folder is removed recursively, including anything a stopped run left there.
        IO.Directory.Delete(tmp, True)
        showstep(If(stopped, DISC_PROCS_008, DISC_PROCS_006))
        encAntiLimit()
        Return results
    End Function

    Function convertfile(ByVal i As Integer, ByVal tmp As String) As Integer
        Dim no As Integer = i + 1
        ' Column 2 holds the full path, 5 the extension, 6 the type, 7 the modified time and 4 the
        ' base name, all for the same row.
        Dim org As String = ListBox2.Items(i)
        If Not IO.File.Exists(org) Then
            showstep(DISC_PROCS_007)
            ' A source deleted after it was listed is skipped without output or message.
            Return ERR_EMPTY
        End If
        Dim src As String = SRC_FILE & ListBox5.Items(i)
        IO.File.Copy(org, tmp & src, True)
        Dim mp3 As Boolean = (ListBox6.Items(i) = FT_MP3)
        Dim tag() As Byte = Nothing
        If mp3 Then
            showstep(no & DISC_PROCS_002)
            ' The tag comes from the original file; a missing tag is reported only after encoding
            ' succeeds.
            tag = readtag(org)
            showstep(no & DISC_PROCS_003)
        Else
            showstep(no & DISC_PROCS_001)
        End If
        ' src and DST_FILE are passed as bare names and resolve against the working directory,
        ' which is set to the scratch folder.
        Dim psi As New ProcessStartInfo(Environment.GetEnvironmentVariable(COMMAND_COMSPEC), _
            COMMAND_CLOSE & " " & LAMEPATH & " " & TextBox2.Text & " " & src & " " & DST_FILE)
        psi.Verb = COMMAND_OPEN
        psi.WindowStyle = ProcessWindowStyle.Hidden
        psi.WorkingDirectory = IO.Path.GetFullPath(tmp)
        Using p As Process = Process.Start(psi)
            ' Polling with DoEvents keeps the form responsive, so Button5 can set stopped and kill
            ' the encoder while this waits.
            Do Until p.HasExited
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Using
        If stopped Then Return ERR_EMPTY
        Dim dst As String = tmp & DST_FILE
        ' A missing or empty output counts as no conversion, and nothing is moved.
        If Not IO.File.Exists(dst) OrElse New IO.FileInfo(dst).Length = 0 Then Return ERR_NO_CHANGE
        Dim result As Integer = ERR_NONE
        If mp3 Then
            showstep(no & DISC_PROCS_004)
            If tag Is Nothing Then
                result = ERR_TAG_READ_FALSE
            Else
                Try
                    ' Opening in Append mode places the copied tag at the end of the new MP3,
                    ' where readtag looks for it.
                    Using fs As New IO.FileStream(dst, IO.FileMode.Append)
                        fs.Write(tag, 0, TAG_SIZE)
                    End Using
                Catch ex As Exception
                    result = ERR_TAG_WRITE_FALSE
                End Try
            End If
        End If
        showstep(no & DISC_PROCS_005)
        Try
            ' The time is parsed back from ListBox7 with the same DATEFORMAT_STR used to store it.
            ' A later failure replaces an earlier code, so only one code is reported.
            IO.File.SetLastWriteTime(dst, DateTime.ParseExact(ListBox7.Items(i), DATEFORMAT_STR, Nothing))
        Catch ex As Exception
            result = ERR_LWT_FALSE
        End Try
        ' The output keeps the source's base name, so "song.wav" becomes "song.mp3". Sources that
        ' share a base name overwrite each other's output.
        Dim target As String = IO.Path.Combine(TextBox1.Text, ListBox4.Items(i) & FILE_SUB_MP3)
        ' File.Move does not overwrite, so any earlier output is deleted first; deleting a missing
        ' file does nothing.
        IO.File.Delete(target)
        IO.File.Move(dst, target)
        dosteppb()
        Return result
    End Function

    ''' <summary>
    ''' The ID3v1 tag at the end of the file, or Nothing when it has none.
    ''' </summary>
    Function readtag(ByVal path As String) As Byte()
        Dim tag(TAG_SIZE - 1) As Byte
        Using fs As IO.FileStream = IO.File.OpenRead(path)
            ' A file shorter than one tag cannot hold one, so it returns before seeking before the
            ' start.
            If fs.Length < TAG_SIZE Then Return Nothing
            fs.Seek(-TAG_SIZE, IO.SeekOrigin.End)
            fs.Read(tag, 0, TAG_SIZE)
        End Using
        If System.Text.Encoding.ASCII.GetString(tag, 0, TAGID.Length) <> TAGID Then Return Nothing
        Return tag
    End Function

    Private Sub Button5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button5.Click
        ' The flag is set before the kill, so the waiting loop in convertfile sees it once the
        ' encoder exits and returns without moving output.
        stopped = True
        killprocess(Process.GetProcessesByName(LAMEPROCESSNAME))
    End Sub
End Class
