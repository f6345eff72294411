Imports System.IO

''' <summary>The jobs of WAVView, through the form the program shows (its default instance).</summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Every file made here is listed so Dispose can delete it, including the capture file that a
    ''' test adds by hand.
    ''' </summary>
    Private ReadOnly files As New List(Of String)
    ''' <summary>
    ''' Collects what the form writes to the console. The PCM theory compares its lines, and the
    ''' compressed test expects it to stay empty.
    ''' </summary>
    Private ReadOnly console As New StringWriter
    ''' <summary>
    ''' Saved by the field initializer before the constructor redirects output, so Dispose can put
    ''' the real console back.
    ''' </summary>
    Private ReadOnly savedOut As TextWriter = System.Console.Out

    Public Sub New()
        System.Console.SetOut(console)
    End Sub

    Private Function Wav(format As Short, channels As Short, rate As Integer, bits As Short, dataLength As Integer,
                         Optional fmtLength As Integer = 16, Optional listLength As Integer = 0) As String
        ' MakeWav returns the path it wrote, so the last list entry is that new temp file.
        files.Add(MakeWav(TempWav(), format, channels, rate, bits, dataLength, fmtLength, listLength))
        Return files.Last()
    End Function

    ''' <summary>Shows the program's form, whose Load answers the Open dialog with fileName.</summary>
    Private Function Open(fileName As String) As Form1
        ' The timer has to start before Show. Show runs Load, which opens the modal Open dialog
        ' and returns only after a timer tick has answered it.
        AnswerDialog(fileName)
        ' This is the same default instance that Dispose later disposes, so the tests share no
        ' open form.
        Dim form = WAVView.My.MyProject.Forms.Form1
        form.Show()
        Return form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Output is restored and the form disposed before the files are deleted, so nothing still
        ' holds them.
        System.Console.SetOut(savedOut)
        WAVView.My.MyProject.Forms.Form1.Dispose()
        files.ForEach(AddressOf File.Delete)
    End Sub

    <Fact>
    Sub StartRunsTheMainFormWhichOpensTheDialog()
        Dim path = Wav(6, 1, 8000, 8, 800)
        Dim title As String = Nothing, isDefaultInstance As Boolean
        ' Load has no more messages to pump once the dialog is answered, so this runs after it.
        AnswerDialog(path, Sub() After(300, Sub()
                                                Dim mainForm = WAVView.My.MyProject.Application.OpenForms.OfType(Of Form1)().Single()
                                                isDefaultInstance = mainForm Is WAVView.My.MyProject.Forms.Form1
                                                title = mainForm.Text
                                                mainForm.Close()
                                            End Sub))
        ' Run blocks until the main form closes. The callback above closes it 300 ms after the
        ' dialog is answered.
        WAVView.My.MyProject.Application.Run(New String() {})
        Assert.True(isDefaultInstance)
        Assert.Equal("WAV Player - " & path, title)
    End Sub

    <Theory>
    <InlineData(2, 44100, 16, 88200, "Stereo", "0.5")>
    <InlineData(1, 11025, 8, 2205, "Mono", "0.2")>
    <InlineData(1, 8000, 8, 801, "Mono", "0.1", 18, 3)>
    Sub OpenPcmShowsHeaderAndPlays(channels As Short, rate As Integer, bits As Short, dataLength As Integer,
                                   layout As String, duration As String,
                                   Optional fmtLength As Integer = 16, Optional listLength As Integer = 0)
        ' In the third case the fmt chunk has 2 extra bytes and a 3-byte LIST chunk adds a pad
        ' byte. The RIFF size is 20+18+(8+3+1)+801 = 851, which is the file length minus 8.
        Dim path = Wav(1, channels, rate, bits, dataLength, fmtLength, listLength)
        Dim form = Open(path)
        ' For example, stereo 16-bit gives 4 bytes per block, so 176400 bytes/s, and 88200 data
        ' bytes last 0.5 s. Likewise 2205/11025 = 0.2 and 801/8000 = 0.1.
        Dim blockAlign = channels * bits \ 8
        Assert.Equal("WAV Player - " & path, form.Text)
        Dim shown = Lines(form)
        For Each line In {"chunkID: RIFF", $"chunkSize: {New FileInfo(path).Length - 8}", "Compression Code: 1, not compressed",
                          $"Channels: {channels}, {layout}", $"Sample Rate: {rate}",
                          $"Average Bytes/sec: {rate * blockAlign}", $"Block Align: {blockAlign}",
                          $"Bits per Sample: {bits}", $"Duration: {duration}", "chunkID: data", $"chunkSize: {dataLength}"}
            Assert.Contains(line, shown)
        Next
        Assert.Equal({$"Channels: {channels}", $"Sample Rate: {rate}", $"Bits: {bits}", $"Bytes: {dataLength}"},
                     console.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(path, form.AxWindowsMediaPlayer1.URL)
        ' Ready rather than Playing means autoStart was off when the URL was set, because the URL
        ' setter picks Playing whenever autoStart is on.
        Assert.Equal(WMPLib.WMPPlayState.wmppsReady, form.AxWindowsMediaPlayer1.playState)
    End Sub

    <Fact>
    Sub OpenCompressedShowsItsCodeAndPlaysNothing()
        Dim path = Wav(6, 1, 8000, 8, 800)
        Dim form = Open(path)
        ' 836 = 20+16+800. The trailing "" comes from the text ending in a newline.
        Assert.Equal({"chunkID: RIFF", "chunkSize: 836", "chunkID: WAVEfmt", "chunkSize: 16",
                      "Compression Code: 6, ITU G.711 a-law", ""}, Lines(form))
        Assert.Equal("", console.ToString())
        Assert.Equal("", form.AxWindowsMediaPlayer1.URL)
    End Sub

    <Fact>
    Sub CancelKeepsThePreviousFile()
        ' With Nothing the first dialog is cancelled, so Button2 has no file and leaves the box
        ' empty.
        Dim form = Open(Nothing)
        form.Button2.PerformClick()
        Assert.Equal("", form.RichTextBox1.Text)
        Dim path = Wav(1, 1, 8000, 8, 800)
        AnswerDialog(path)
        form.Button1.PerformClick()
        Dim text = form.RichTextBox1.Text
        ' A second, cancelled Open must leave both the title and the header text unchanged.
        AnswerDialog(Nothing)
        form.Button1.PerformClick()
        Assert.Equal("WAV Player - " & path, form.Text)
        Assert.Equal(text, form.RichTextBox1.Text)
    End Sub

    <Fact>
    Sub LoadWavShowsItsFullHeaderWhilePlaying()
        ' 8 channels of 32-bit samples give 32-byte blocks, so 6,144,000 bytes/s. The 18,432,000
        ' bytes therefore play for 3 s.
        Dim dataLength = 192000 * 32 * 3
        Dim path = Wav(1, 1, 8000, 8, 800)
        Dim form = Open(path)
        MakeWav(path, 1, 8, 192000, 32, dataLength)
        Dim shown As String() = Nothing
        ' Button2 blocks while it plays, so the header is read from inside the click, 100 ms in.
        After(100, Sub() shown = Lines(form))
        form.Button2.PerformClick()
        For Each line In {"chunkID: RIFF", $"chunkSize: {New FileInfo(path).Length - 8}", "fileType: WAVE",
                          "chunkID: fmt", "chunkSize: 16", "chunkID: data", $"chunkSize: {dataLength}"}
            Assert.Contains(line, shown)
        Next
    End Sub

    <Fact>
    Sub PlayReadsTheFileAgainAndPlaysItInRealTime()
        Dim path = Wav(1, 1, 8000, 8, 800)
        Dim form = Open(path)
        ' The file is rewritten after Open, so Button2 must read it again. 9600 bytes at 32000
        ' bytes/s last 0.3 s, which is the lower bound checked below.
        MakeWav(path, 1, 2, 8000, 16, 9600)
        Dim capture = TempWav()
        files.Add(capture)
        Environment.SetEnvironmentVariable("WINMM_CAPTURE", capture)
        Dim watch = Stopwatch.StartNew()
        Try
            form.Button2.PerformClick()
        Finally
            ' Cleared in Finally so later tests never write a capture file.
            Environment.SetEnvironmentVariable("WINMM_CAPTURE", Nothing)
        End Try
        Assert.InRange(watch.ElapsedMilliseconds, 300, 2000)
        Assert.Equal(File.ReadAllBytes(path), File.ReadAllBytes(capture))
        Assert.Equal(path, form.AxWindowsMediaPlayer1.URL)
    End Sub

    <Fact>
    Sub StopEndsPlaybackBeforeTheSoundsEnd()
        Dim path = Wav(1, 1, 8000, 8, 800)
        Dim form = Open(path)
        form.AxWindowsMediaPlayer1.Ctlcontrols.play()
        form.Button3.PerformClick()
        Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, form.AxWindowsMediaPlayer1.playState)
        ' 24000 bytes at 8000 bytes/s would play for 3 s. Stop is clicked at 200 ms, so Button2
        ' must return well before that.
        MakeWav(path, 1, 1, 8000, 8, 24000)
        After(200, AddressOf form.Button3.PerformClick)
        Dim watch = Stopwatch.StartNew()
        form.Button2.PerformClick()
        Assert.InRange(watch.ElapsedMilliseconds, 200, 1500)
    End Sub

End Class
