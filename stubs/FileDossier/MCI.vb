' Replacement for the missing FileDossier library: only what WAVView calls. The WAV file is read by
' the NAudio.Core package.
Imports NAudio.Wave

Namespace FileDossier

    Public Class MCI

        ''' <summary>The length of a WAV file's sound in whole milliseconds.</summary>
        Public Shared Function GetMediaLength(path As String) As Long
            Using reader As New WaveFileReader(path)
                Return CLng(reader.TotalTime.TotalMilliseconds)
            End Using
        End Function

    End Class

End Namespace
