' Reads an uncompressed PCM WAV file into format properties plus a raw byte array, turns those
' bytes into 16-bit samples, and plays them through the winmm waveOut API. Load walks the RIFF
' chunk list and fills the properties. Get16BitSamples reinterprets the data chunk bytes as
' samples. PlayPCM copies the samples into unmanaged memory, opens the default device, submits one
' buffer, and polls until playback finishes or Form1.isStopped is set. PlayPCM blocks its calling
' thread while pumping window messages, so UI handlers can still run during playback.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class WavFile
    ' --- Windows API for simple PCM playback ---

    <StructLayout(LayoutKind.Sequential)>
    Structure WAVEFORMATEX
        ''' <summary>
        ''' Sequential layout keeps these fields in the order and widths the native format structure
        ''' expects; cbSize stays 0 because plain PCM carries no extra format bytes.
        ''' </summary>
        Public wFormatTag As UInt16
        Public nChannels As UInt16
        Public nSamplesPerSec As UInt32
        Public nAvgBytesPerSec As UInt32
        Public nBlockAlign As UInt16
        Public wBitsPerSample As UInt16
        Public cbSize As UInt16
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure WAVEHDR
        ''' <summary>
        ''' Mirrors the native buffer header, with IntPtr fields following the process pointer size;
        ''' dwFlags is where the done bit that PlayPCM polls shows up.
        ''' </summary>
        Public lpData As IntPtr
        Public dwBufferLength As Integer
        Public dwBytesRecorded As Integer
        Public dwUser As IntPtr
        Public dwFlags As Integer
        Public dwLoops As Integer
        Public lpNext As IntPtr
        Public reserved As IntPtr
    End Structure

    Const WHDR_DONE As UInt32 = &H1

    <DllImport("winmm.dll")>
    Private Shared Function waveOutOpen(ByRef hWaveOut As IntPtr,
        uDeviceID As Integer, ByRef lpFormat As WAVEFORMATEX,
        dwCallback As IntPtr, dwInstance As IntPtr, dwFlags As Integer) As Integer
    End Function

    <DllImport("winmm.dll")>
    Private Shared Function waveOutPrepareHeader(hWaveOut As IntPtr,
        ByRef lpWaveOutHdr As WAVEHDR, uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll")>
    Private Shared Function waveOutWrite(hWaveOut As IntPtr,
        ByRef lpWaveOutHdr As WAVEHDR, uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll")>
    Private Shared Function waveOutUnprepareHeader(hWaveOut As IntPtr,
        ByRef lpWaveOutHdr As WAVEHDR, uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll")>
    Private Shared Function waveOutClose(hWaveOut As IntPtr) As Integer
    End Function

    <DllImport("winmm.dll")>
    Private Shared Function waveOutReset(hWaveOut As IntPtr) As Integer
    End Function


    Public Property Channels As Short
    Public Property SampleRate As Integer
    Public Property BitsPerSample As Short
    Public Property AudioData As Byte()

    ''' <summary>
    ''' Properties keep their defaults (zero, Nothing) when the file has no fmt or data chunk. A
    ''' missing RIFF or WAVE tag, or a non-PCM format, throws. If several data chunks appear, the
    ''' last one read replaces AudioData.
    ''' </summary>
    Public Shared Function Load(filename As String) As WavFile
        Dim wav As New WavFile
        Using reader As New BinaryReader(File.OpenRead(filename))
            Dim riff As String = New String(reader.ReadChars(4))
            If riff <> "RIFF" Then Throw New Exception("Invalid WAV file.")
            reader.ReadInt32() ' File length
            Dim wave As String = New String(reader.ReadChars(4))
            If wave <> "WAVE" Then Throw New Exception("Invalid WAV file.")

            ' Each pass reads one chunk header (4-byte ID, 4-byte size) and then consumes or skips
            ' exactly that chunk's body and, after an odd size, its pad byte, so the stream stays
            ' aligned on the next header.
            Do While reader.BaseStream.Position < reader.BaseStream.Length
                Dim chunkID As String = New String(reader.ReadChars(4))
                ' Ends parsing when nothing follows a chunk ID, instead of reading a size from the
                ' end of the stream.
                If reader.BaseStream.Position >= reader.BaseStream.Length Then Exit Do
                Dim chunkSize As Integer = reader.ReadInt32()

                If chunkID = "fmt " Then
                    Dim audioFormat As Short = reader.ReadInt16()
                    If audioFormat <> 1 Then
                        Throw New Exception("Only PCM WAV supported.")
                    End If
                    wav.Channels = reader.ReadInt16()
                    wav.SampleRate = reader.ReadInt32()
                    ' Byte rate and block align are read past without being stored; PlayPCM
                    ' recomputes both from channels and bit depth.
                    reader.ReadInt32()
                    reader.ReadInt16()
                    wav.BitsPerSample = reader.ReadInt16()
                    ' The 16 bytes read so far are the basic PCM fields, and any extension is
                    ' skipped; for example, an 18-byte chunk skips 2 more bytes.
                    If chunkSize > 16 Then
                        reader.BaseStream.Seek(chunkSize - 16, SeekOrigin.Current)
                    End If
                ElseIf chunkID = "data" Then
                    ' ReadBytes returns fewer than chunkSize bytes if the file ends early, so
                    ' AudioData holds only what is actually present.
                    wav.AudioData = reader.ReadBytes(chunkSize)
                Else
                    reader.BaseStream.Seek(chunkSize, SeekOrigin.Current)
                End If
                If chunkSize Mod 2 = 1 Then reader.BaseStream.Seek(1, SeekOrigin.Current)
            Loop
        End Using
        Return wav
    End Function

    ''' <summary>
    ''' Uses a raw memory copy, so no byte swapping is done. An odd trailing byte gets its own
    ''' sample with the other byte left zero; for example, 5 bytes give 3 samples.
    ''' </summary>
    Public Shared Function Get16BitSamples(data As Byte()) As Short()
        ' Assuming little-endian PCM
        Dim sampleCount = data.Length \ 2
        If data.Length Mod 2 = 1 Then sampleCount += 1 ' pad
        Dim samples = New Short(sampleCount - 1) {}
        Buffer.BlockCopy(data, 0, samples, 0, data.Length)
        Return samples
    End Function

    ' Plays PCM audio using winmm (very basic)
    Public Shared Sub PlayPCM(pcmData As Short(), channels As Integer, sampleRate As Integer, bitsPerSample As Integer)
        ' For 2 channels of 16 bits at 44100 Hz, block align is 2*16\8 = 4 and the average byte
        ' rate is 44100*4 = 176400.
        Dim format As New WAVEFORMATEX With {
            .wFormatTag = 1, ' PCM
            .nChannels = channels,
            .nSamplesPerSec = sampleRate,
            .wBitsPerSample = bitsPerSample,
            .nBlockAlign = channels * bitsPerSample \ 8,
            .nAvgBytesPerSec = sampleRate * (channels * bitsPerSample \ 8)
        }

        ' &HFFFFFFFF = WAVE_MAPPER (default audio device)
        Dim hWave As IntPtr
        Dim result = waveOutOpen(hWave, -1, format, IntPtr.Zero, IntPtr.Zero, 0)
        If result <> 0 Then Throw New Exception("waveOutOpen failed")

        ' Size is in bytes, two per Short, so 1000 samples give 2000 bytes, while Marshal.Copy
        ' takes the element count instead.
        Dim size = pcmData.Length * marshal.SizeOf(GetType(Short))
        Dim hBuffer = marshal.AllocHGlobal(size)
        marshal.Copy(pcmData, 0, hBuffer, pcmData.Length)

        Dim header As New WAVEHDR With {
            .lpData = hBuffer,
            .dwBufferLength = size
        }

        ' The header is unprepared before the device closes, and the unmanaged buffer is freed
        ' only after both calls, also when preparing or writing the header fails.
        Try
            result = waveOutPrepareHeader(hWave, header, marshal.SizeOf(GetType(WAVEHDR)))
            If result <> 0 Then Throw New Exception("PrepareHeader failed")
            result = waveOutWrite(hWave, header, marshal.SizeOf(GetType(WAVEHDR)))
            If result <> 0 Then Throw New Exception("waveOutWrite failed")

            ' Wait for playback to finish
            Do Until (header.dwFlags And WHDR_DONE) <> 0
                System.Windows.Forms.Application.DoEvents()
                ' DoEvents lets UI handlers set the stop flag. waveOutReset then halts playback
                ' and the loop exits, so the Finally block can unprepare the header, close the
                ' device and free the buffer.
                If Form1.isStopped Then
                    waveOutReset(hWave)
                    Exit Do
                End If
                ' The 10 ms sleep keeps the polling loop from spinning a core at full speed while
                ' the device plays.
                Thread.Sleep(10)
            Loop
        Finally
            waveOutUnprepareHeader(hWave, header, marshal.SizeOf(GetType(WAVEHDR)))
            waveOutClose(hWave)
            marshal.FreeHGlobal(hBuffer)
        End Try
    End Sub

End Class
