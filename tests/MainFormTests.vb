''' <summary>
''' xUnit tests that drive the application's single default main_form instance directly, so its
''' controls carry over between tests and each test clears the lists itself. Each test instance gets
''' a new random temp folder. save writes files there stamped with one fixed time, so recorded and
''' restored modified times can be compared. wav builds a short PCM file, mp3 runs the lame encoder
''' on it and may append a tag, and output points the form at an out subfolder with the default
''' settings before convert is called.
''' </summary>
Public Class MainFormTests
    Private ReadOnly form As main_form = Global.mp3Converter.My.MyProject.Forms.main_form
    Private ReadOnly dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Private ReadOnly made As New Date(2020, 1, 2, 3, 4, 5)

    Private Function save(ByVal name As String, ByVal data() As Byte) As String
        Dim path As String = IO.Path.Combine(dir, name)
        IO.File.WriteAllBytes(path, data)
        ' Every fixture shares this timestamp, so ListBox7 and the converted files' times can be
        ' checked against made.
        IO.File.SetLastWriteTime(path, made)
        Return path
    End Function

    ' 0.1 s of 16-bit mono silence at 44.1 kHz.
    Private Function wav(ByVal name As String) As String
        Dim ms As New IO.MemoryStream
        Using w As New IO.BinaryWriter(ms)
            ' The RIFF size is the 36 header bytes after it plus 8820 data bytes, and each char
            ' array is written one byte per ASCII character.
            w.Write("RIFF".ToCharArray()) : w.Write(36 + 8820) : w.Write("WAVEfmt ".ToCharArray()) : w.Write(16)
            ' The fields are PCM format 1, one channel, 44100 Hz, a byte rate of 88200 (44100 × 2)
            ' and a block align of 2 for 16-bit mono.
            w.Write(1S) : w.Write(1S) : w.Write(44100) : w.Write(88200) : w.Write(2S) : w.Write(16S)
            w.Write("data".ToCharArray()) : w.Write(8820) : w.Write(New Byte(8819) {})
        End Using
        Return save(name, ms.ToArray())
    End Function

    ' A real MP3 made by lame, with tag appended when it is given.
    Private Function mp3(ByVal name As String, ByVal tag() As Byte) As String
        Dim path As String = IO.Path.Combine(dir, name)
        ' This requires lame on the PATH, and the shared in.wav is rewritten on each call.
        Process.Start("lame", "--quiet """ & wav("in.wav") & """ """ & path & """").WaitForExit()
        ' The encoded file is rewritten with the tag appended, or unchanged when tag is Nothing,
        ' and then stamped.
        Return save(name, IO.File.ReadAllBytes(path).Concat(If(tag, {})).ToArray())
    End Function

    Private Function output() As String
        form.TextBox1.Text = IO.Directory.CreateDirectory(IO.Path.Combine(dir, "out")).FullName
        form.TextBox2.Text = DEFSETTING
        Return form.TextBox1.Text
    End Function

    <Fact>
    Public Sub StartWritesIniAndLoadsPresets()
        Dim ini As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, INI_FILE)
        ' Deleting the ini forces loadini down the path that writes DEFINI.
        IO.File.Delete(ini)
        Assert.Equal("", form.loadini())
        Assert.Equal(DEFINI, IO.File.ReadAllText(ini))
        Assert.Equal(DEFSETTING, form.TextBox2.Text)
        Assert.Equal({DEFSETTING, DEFSETTING2}, form.ComboBox1.Items.Cast(Of String)())

        ' Adding the next contiguous section shows that the probe loop picks up a third preset.
        IO.File.AppendAllText(ini, "[item2]" & ControlChars.NewLine & "cmline=-b128" & ControlChars.NewLine)
        form.loadini()
        Assert.Equal({DEFSETTING, DEFSETTING2, "-b128"}, form.ComboBox1.Items.Cast(Of String)())
        ' Setting SelectedIndex raises SelectedIndexChanged, which copies the preset into
        ' TextBox2.
        form.ComboBox1.SelectedIndex = 1
        Assert.Equal(DEFSETTING2, form.TextBox2.Text)
    End Sub

    <Fact>
    Public Sub DropKeepsSoundFilesSortedAndInStep()
        listallclear()
        Dim b As String = wav("b.wav"), c As String = save("c.mp3", {&H49, &H44, &H33, 3, 0})
        ' The text file is dropped silently, so no error is returned.
        Assert.Empty(form.addfiles({b, c, save("note.txt", {&H68, &H69})}))
        ' a.wav is added last but sorts first, which shows that the whole list is re-sorted.
        Assert.Empty(form.addfiles({wav("a.wav")}))
        Assert.Equal({"a.wav", "b.wav", "c.mp3"}, form.ListBox1.Items.Cast(Of String)())
        Assert.Equal({IO.Path.Combine(dir, "a.wav"), b, c}, form.ListBox2.Items.Cast(Of String)())
        Assert.Equal({"a", "b", "c"}, form.ListBox4.Items.Cast(Of String)())
        Assert.Equal({"wav", "wav", "mp3"}, form.ListBox5.Items.Cast(Of String)())
        Assert.Equal({FT_WAV, FT_WAV, FT_MP3}, form.ListBox6.Items.Cast(Of Integer)())
        Assert.Equal(made.ToString(DATEFORMAT_STR), form.ListBox7.Items(2))
        Assert.Equal(DISC_003 & 3 & DISC_004, form.Label2.Text)
    End Sub

    <Fact>
    Public Sub FileTypeComesFromFirstBytes()
        Dim err As String = ""
        ' The .dat extension is ignored, because only the header bytes decide.
        Assert.Equal(FT_WAV, form.filetype(wav("x.dat"), err))
        Assert.Equal(FT_MP3, form.filetype(save("id3", {&H49, &H44, &H33, 4}), err))
        Assert.Equal(FT_MP3, form.filetype(save("sync", {&HFF, &HFB, &H90, 0}), err))
        Assert.Equal(FT_NOP, form.filetype(save("riff", {&H52, &H49, &H46, &H46, 0, 0, 0, 0, &H41, &H56, &H49, &H20}), err))
        Assert.Equal("", err)
        ' Opening a folder as a file throws, which gives FT_ERR and sets err.
        Assert.Equal(FT_ERR, form.filetype(dir, err))
        Assert.NotEqual("", err)
    End Sub

    <Fact>
    Public Sub ConvertsWavAndTaggedMp3()
        Dim tag() As Byte = System.Text.Encoding.ASCII.GetBytes(TAGID & "Title".PadRight(TAG_SIZE - 3))
        listallclear()
        form.addfiles({mp3("tagged.mp3", tag), wav("song.wav")})
        Dim out As String = output()
        Assert.Equal({ERR_NONE, ERR_NONE}, form.convert())
        For Each name As String In {"song.mp3", "tagged.mp3"}
            Dim path As String = IO.Path.Combine(out, name)
            Assert.Equal(FT_MP3, form.filetype(path, ""))
            Assert.Equal(made, IO.File.GetLastWriteTime(path))
        Next
        ' The last TAG_SIZE bytes of the output must equal the appended tag exactly.
        Assert.Equal(tag, IO.File.ReadAllBytes(IO.Path.Combine(out, "tagged.mp3")).Skip(New IO.FileInfo(IO.Path.Combine(out, "tagged.mp3")).Length - TAG_SIZE))
        ' convert must remove its scratch folder after a normal run.
        Assert.False(IO.Directory.Exists(IO.Path.Combine(out, TMPPATH)))
        Assert.Equal(ERR_NONE_MSG, form.ListBox8.Items(0))
        Assert.Equal(DISC_PROCS_006, form.Label1.Text)
    End Sub

    <Fact>
    Public Sub ConversionErrorPaths()
        Dim gone As String = wav("gone.wav")
        listallclear()
        form.TextBox1.Text = ""
        Assert.Equal(ERR_MSG_003, form.checkenc())
        form.TextBox1.Text = IO.Path.Combine(dir, "missing")
        Assert.Equal(ERR_MSG_002, form.checkenc())
        form.TextBox1.Text = dir
        Assert.Equal(ERR_MSG_004, form.checkenc())

        form.addfiles({gone, mp3("plain.mp3", Nothing)})
        ' Deleting the file after it is listed exercises the missing-source branch of convertfile.
        IO.File.Delete(gone)
        Dim out As String = output()
        ' An untagged MP3 still converts and is moved, but it reports ERR_TAG_READ_FALSE.
        Assert.Equal({ERR_EMPTY, ERR_TAG_READ_FALSE}, form.convert())
        Assert.True(IO.File.Exists(IO.Path.Combine(out, "plain.mp3")))
        Assert.False(IO.File.Exists(IO.Path.Combine(out, "gone.mp3")))
    End Sub
End Class
