Imports System.IO
Imports System.Text

Public Class Form1
    Private filePath As String
    Public isStopped As Boolean

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Start runs before the form is first shown, so the file dialog appears first and Start
        ' itself calls Me.Show once the header text is ready.
        Me.Start()
    End Sub


    Private Sub Start()
        ' On Cancel the method returns early, leaving the previous filePath, title and header text
        ' in place.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            filePath = OpenFileDialog1.FileName
            Me.Text = "WAV Player - " & filePath
        Else
            Return
        End If

        isStopped = False

        Dim bytes() As Byte = System.IO.File.ReadAllBytes(filePath)
        Dim s As String = System.IO.File.ReadAllText(filePath)

        Dim sb As New StringBuilder()
        sb.AppendLine($"chunkID: {Mid(s, 1, 4)}")
        sb.AppendLine($"chunkSize: {GetChunkSize(bytes, 4)}")

        Dim fileType = ""
        ' Takes bytes 8 to 15 as eight characters, so a standard file shows "WAVEfmt " here.
        For i = 1 To 8
            fileType = fileType & ChrW(bytes(7 + i))
        Next
        sb.AppendLine($"chunkID: {fileType}")
        sb.AppendLine($"chunkSize: {GetChunkSize(bytes, 16)}")

        Dim compressionCode As Integer
        compressionCode = GetShort(bytes, 20)
        sb.Append($"Compression Code: {compressionCode}, ")
        If (compressionCode = 1) Then
            sb.Append($"not compressed {vbCrLf}")
            Dim channels As Integer
            channels = GetShort(bytes, 22)
            sb.Append($"Channels: {channels}")
            If (channels = 1) Then
                sb.Append($", Mono {vbCrLf}")
            ElseIf (channels = 2) Then
                sb.Append($", Stereo {vbCrLf}")
            Else
                sb.Append(vbCrLf)
            End If
            sb.AppendLine($"Sample Rate: {GetInt(bytes, 24)}")

            sb.AppendLine($"Average Bytes/sec: {GetInt(bytes, 28)}")

            sb.AppendLine($"Block Align: {GetShort(bytes, 32)}")
            sb.AppendLine($"Bits per Sample: {GetShort(bytes, 34)}")

            Dim dbDuration As Double = CSng(FileDossier.MCI.GetMediaLength(filePath)) / 1000.0

            Dim strDuration As String = dbDuration.ToString
            ' ToString follows the current culture, so a comma decimal separator is swapped for a
            ' point, e.g. "2,5" becomes "2.5".
            Dim intPosition As Integer = InStr(1, strDuration, ",")
            If intPosition > 0 Then
                Mid(strDuration, intPosition, 1) = "."
            End If

            sb.AppendLine($"Duration: {strDuration}")

        Else
            Select Case compressionCode
                Case &H1
                    sb.Append($"PCM/uncompressed {vbCrLf}")
                Case &H2
                    sb.Append($"Microsoft ADPCM {vbCrLf}")
                Case &H6
                    sb.Append($"ITU G.711 a-law {vbCrLf}")
                Case &H7
                    sb.Append($"ITU G.711 µ-law {vbCrLf}")
                Case &H11
                    sb.Append($"IMA ADPCM {vbCrLf}")
                Case &H14
                    sb.Append($"ITU G.723 ADPCM (Yamaha) {vbCrLf}")
                Case &H31
                    sb.Append($"GSM 6.10 {vbCrLf}")
                Case &H40
                    sb.Append($"ITU G.721 ADPCM {vbCrLf}")
                Case &H50
                    sb.Append($"MPEG {vbCrLf}")
                ' &HFFFF is the Integer 65535, which is what GetShort yields for bytes FF FF.
                Case &HFFFF
                    sb.Append($"Experimental {vbCrLf}")
                Case Else
                    sb.Append($"unknown compression {vbCrLf}")
            End Select

        End If


        RichTextBox1.Text = sb.ToString
        Me.Show()
        ' Lets the form paint the header text before LoadWav runs.
        Application.DoEvents()

        LoadWav(filePath)
    End Sub

    Private Function ReadUInt(ByVal br As BinaryReader, ByVal position As Int64, ByVal length As Integer) As UInteger
        ' Seeks from the start of the stream on every call. BinaryReader reads little-endian, and
        ' any length other than 1, 2 or 4 throws ArgumentException.
        br.BaseStream.Seek(position, SeekOrigin.Begin)
        Select Case length
            Case 1
                Return br.ReadByte()
            Case 2
                Return br.ReadUInt16()
            Case 4
                Return br.ReadUInt32()
            Case Else
                Throw New ArgumentException("Unsupported length")
        End Select
    End Function

    Private Sub LoadWav(ByVal wavName As String)
        Dim sb As New StringBuilder()
        Dim bytes() As Byte = System.IO.File.ReadAllBytes(filePath)
        ' With ASCII every byte becomes exactly one character, so Mid position n lines up with
        ' byte offset n-1.
        Dim s As String = System.IO.File.ReadAllText(filePath, Encoding.ASCII)


        'Bytes
        '@0  = Signature 	 "RIFF"  4 Bytes
        '@4  = buffer length      4 Bytes (uint32)
        '@8  = Filetype header 	 "WAVE"  4 Bytes
        '@12 = Format chunk header"fmt " 4 Bytes
        '@16 = Format length 	 16 00 00 00 // 4 Bytes
        '@20 =  Sample format     01 00 	 // 2 Bytes
        '                        01 00 = 1 = PCM
        '				   other numbers represent some form of compression.
        '@22 =Channel Count       02 00 = 2 (1 = Mono, 2 = Stereo, etc.)
        '@24 =Sample Rate         44 AC 00 00 //4 Bytes (44,100 = sample count per sample)
        '@28 =Average bytes/sec   			 //4 Bytes
        '@32 = Frame size         //2 Bytes
        '@34 = Sample bit deapth  //2bytes
        'Sample bit deapth 16 = 16 bit, 8=8bit 

        'SIGNATURE (RIFF)
        Dim chunkId As String = Mid(s, 1, 4)
        sb.AppendLine($"chunkID: {chunkId}")
        ' The breaks fire only under an attached debugger (without one, Debugger.Break would stop
        ' the program); the debugger pauses there and execution then continues, so an unexpected
        ' value is still shown.
        If (chunkId <> "RIFF") Then
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End If

        Dim chunkSize As Integer = GetChunkSize(bytes, 4)
        sb.AppendLine($"chunkSize: {chunkSize}")

        Dim fileType As String = Mid(s, 9, 4)
        sb.AppendLine($"fileType: {fileType}")
        If (fileType <> "WAVE") Then
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End If

        Dim subChunkId As String = Mid(s, 13, 4)
        sb.AppendLine($"chunkID: {subChunkId}")
        If (subChunkId <> "fmt ") Then
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End If

        Dim subChunkSize As Integer = GetChunkSize(bytes, 16)
        sb.AppendLine($"chunkSize: {subChunkSize}")

        Dim compressionCode As Integer
        compressionCode = GetShort(bytes, 20)
        sb.Append($"Compression Code: {compressionCode}, ")
        If (compressionCode = 1) Then
            sb.Append($"not compressed {vbCrLf}")
            Dim channels As Integer
            channels = GetShort(bytes, 22)
            sb.Append($"Channels: {channels}")
            If (channels = 1) Then
                sb.Append($", Mono {vbCrLf}")
            ElseIf (channels = 2) Then
                sb.Append($", Stereo {vbCrLf}")
            Else
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                sb.Append(vbCrLf)
            End If

            Dim rate As Integer
            rate = GetInt(bytes, 24)
            sb.AppendLine($"Sample Rate: {rate}")
            ' Rates other than these three are still accepted and displayed; only the break, under
            ' a debugger, marks them.
            If rate <> 11000 And rate <> 11025 And rate <> 22050 Then
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If

            Dim avgbytesPerSec As Integer
            avgbytesPerSec = GetInt(bytes, 28)
            sb.AppendLine($"Average Bytes/sec: {avgbytesPerSec}")
            If avgbytesPerSec <> 11025 And avgbytesPerSec <> 22050 And avgbytesPerSec <> 44100 Then
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If

            Dim blockAlign As Integer = GetShort(bytes, 32)
            sb.AppendLine($"Block Align: {blockAlign}")
            If blockAlign <> 1 And blockAlign <> 2 Then
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If

            Dim bitsPerSample As Integer = GetShort(bytes, 34)
            sb.AppendLine($"Bits per Sample: {bitsPerSample}")
            If bitsPerSample <> 8 And bitsPerSample <> 16 Then
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If

            Dim dbDuration As Double = CSng(FileDossier.MCI.GetMediaLength(filePath)) / 1000.0

            Dim strDuration As String = dbDuration.ToString
            Dim intPosition As Integer = InStr(1, strDuration, ",")
            If intPosition > 0 Then
                Mid(strDuration, intPosition, 1) = "."
            End If

            sb.AppendLine($"Duration: {strDuration}")

            ' The data tag follows the fmt chunk (byte 20 + its length at byte 16, so 36 for a length
            ' of 16) and any other chunks before it, each 8 header bytes, its length and a pad byte
            ' after an odd length.
            Dim dataOffset As Long = 20 + subChunkSize
            Do While dataOffset + 8 < bytes.Length AndAlso Mid(s, dataOffset + 1, 4) <> "data"
                Dim otherChunkSize As Long = GetChunkSize(bytes, dataOffset + 4)
                dataOffset += 8 + otherChunkSize + otherChunkSize Mod 2
            Loop
            Dim dataChunkId As String = Mid(s, dataOffset + 1, 4)
            sb.AppendLine($"chunkID: {dataChunkId}")
            If (dataChunkId <> "data") Then
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If

            Dim dataChunkSize As Integer = GetChunkSize(bytes, dataOffset + 4)
            sb.AppendLine($"chunkSize: {dataChunkSize}")
            RichTextBox1.Text = sb.ToString

            Dim wav As WavFile = WavFile.Load(wavName)
            Console.WriteLine($"Channels: {wav.Channels}")
            Console.WriteLine($"Sample Rate: {wav.SampleRate}")
            Console.WriteLine($"Bits: {wav.BitsPerSample}")
            Console.WriteLine($"Bytes: {wav.AudioData.Length}")

            Dim sample16Bits As Short() = WavFile.Get16BitSamples(wav.AudioData)
            WavFile.PlayPCM(sample16Bits, wav.Channels, wav.SampleRate, wav.BitsPerSample)

            ' After the PCM samples are handed to PlayPCM, the same file is also given to the
            ' media player control, which waits for its own play button rather than playing it
            ' a second time.
            AxWindowsMediaPlayer1.settings.autoStart = False
            AxWindowsMediaPlayer1.URL = filePath

        Else
            ' Non-PCM files get no further header lines and are not played here.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
        End If

    End Sub


    Private Function GetChunkSize(bytes() As Byte, startIndex As Integer) As String
        ' Four bytes, little-endian (uint32), summed as Long: for example 24 08 00 00 gives
        ' 36 + 256 * 8 = 2084.
        Return (bytes(startIndex) + (256L * bytes(startIndex + 1)) + (65536L * bytes(startIndex + 2)) + (16777216L * bytes(startIndex + 3))).ToString()
    End Function

    Private Function GetShort(bytes() As Byte, startIndex As Integer) As String
        ' Little-endian 16-bit value, unsigned, 0 to 65535. For example 01 00 gives 1. The String
        ' result is converted back when assigned to an Integer.
        Return (bytes(startIndex) + (256 * bytes(startIndex + 1))).ToString()
    End Function

    Private Function GetInt(bytes() As Byte, startIndex As Integer) As String
        ' Three-byte little-endian sum, enough for the rate fields it reads. For example the rate
        ' bytes 44 AC 00 give 68 + 256 * 172 = 44100.
        Return (bytes(startIndex) + (256 * bytes(startIndex + 1)) + (65536 * bytes(startIndex + 2))).ToString()
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Start()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Replay re-reads the file from disk, so it needs a file chosen earlier through Start; until
        ' then it does nothing.
        If filePath Is Nothing Then Return
        isStopped = False
        LoadWav(filePath)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        isStopped = True
        AxWindowsMediaPlayer1.Ctlcontrols.stop()
    End Sub


End Class
