Imports System.IO
Imports System.Text

''' <summary>Small WAV files made for the tests, and the Open dialog answered as a user would.</summary>
Module Helpers

    ''' <summary>
    ''' Writes a WAV file with a fmt chunk of fmtLength bytes, then, for a listLength above 0, a LIST
    ''' chunk of that length and its pad byte after an odd length, then a data chunk of dataLength.
    ''' </summary>
    Function MakeWav(path As String, format As Short, channels As Short, rate As Integer, bits As Short,
                     dataLength As Integer, Optional fmtLength As Integer = 16, Optional listLength As Integer = 0) As String
        Dim blockAlign = CShort(channels * bits \ 8)
        Using writer As New BinaryWriter(File.Create(path))
            writer.Write(Encoding.ASCII.GetBytes("RIFF"))
            writer.Write(20 + fmtLength + If(listLength > 0, 8 + listLength + listLength Mod 2, 0) + dataLength)
            writer.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
            writer.Write(fmtLength)
            writer.Write(format)
            writer.Write(channels)
            writer.Write(rate)
            writer.Write(rate * blockAlign)
            writer.Write(blockAlign)
            writer.Write(bits)
            writer.Write(New Byte(fmtLength - 17) {})
            If listLength > 0 Then
                writer.Write(Encoding.ASCII.GetBytes("LIST"))
                writer.Write(listLength)
                writer.Write(New Byte(listLength + listLength Mod 2 - 1) {})
            End If
            writer.Write(Encoding.ASCII.GetBytes("data"))
            writer.Write(dataLength)
            Dim data(dataLength - 1) As Byte
            For i = 0 To dataLength - 1
                data(i) = CByte((i * 7 + dataLength) Mod 251)
            Next
            writer.Write(data)
        End Using
        Return path
    End Function

    Function TempWav() As String
        Return Path.Combine(Path.GetTempPath(), $"wavview-{Guid.NewGuid()}.wav")
    End Function

    ''' <summary>
    ''' Starts a Timer that finds the Open dialog once it is up, types the file name and clicks
    ''' Open, or clicks Cancel when fileName is Nothing; then calls answered, if given.
    ''' </summary>
    Sub AnswerDialog(fileName As String, Optional answered As Action = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) TypeOf f IsNot Form1)
                If dialog Is Nothing Then Return
                timer.Dispose()
                Dim controls = dialog.Controls.Cast(Of Control)()
                If fileName IsNot Nothing Then
                    controls.First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso
                        CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                End If
                CType(controls.First(Function(c) c.Text = If(fileName Is Nothing, "Cancel", "Open")), Button).PerformClick()
                answered?.Invoke()
            End Sub
        timer.Start()
    End Sub

    ''' <summary>Calls act after delay milliseconds, while the form's own code pumps messages.</summary>
    Sub After(delay As Integer, act As Action)
        Dim timer As New Timer With {.Interval = delay}
        AddHandler timer.Tick, Sub()
                                   timer.Dispose()
                                   act()
                               End Sub
        timer.Start()
    End Sub

    Function Lines(form As Form1) As String()
        Return form.RichTextBox1.Text.Split(ChrW(10)).Select(Function(l) l.Trim()).ToArray()
    End Function

End Module
