Imports System.IO
Imports NAudio.Wave
Imports WindowsApplication1

Public Class Form1Tests

    ' The program's own start, up to the form it shows.
    Private Class Start
        Inherits WindowsApplication1.My.MyApplication

        Function MakeMainForm() As Form
            ' OnCreateMainForm is the application framework's step that builds the startup form
            ' and stores it in MainForm, so this returns the same form the program would show
            ' without running the message loop.
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        ' Walks the control tree depth-first: Prepend puts each child ahead of its own
        ' descendants, so nested boxes and buttons inside the dialog are found too.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) AllControls(c).Prepend(c))
    End Function

    ' Answers the next file dialog: the file name (if any) into its focused box, then the button with that caption.
    Private Shared Sub Answer(fileName As String, button As String)
        ' The timer must be started before the click that opens the dialog, because that click
        ' blocks in the dialog's modal loop; the ticks then run inside that loop.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    ' Any open form other than Form1 is taken to be the dialog; if none is open
                    ' yet, the timer keeps ticking every 300 ms.
                    If TypeOf dialog Is Form1 Then Continue For
                    ' Disposing here makes each call answer exactly one dialog.
                    timer.Dispose()
                    Dim controls = AllControls(dialog)
                    ' First throws if no combo box has focus or no button has the caption, which
                    ' fails the test instead of leaving the dialog open.
                    If fileName IsNot Nothing Then controls.OfType(Of ComboBox).First(Function(c) c.Focused).Text = fileName
                    controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
                    Exit For
                Next
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' DoEvents lets queued messages and timer ticks run while the test waits; the sleep keeps the
    ''' loop from spinning the CPU.
    ''' </summary>
    Private Shared Sub Pump(milliseconds As Integer)
        Dim until = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' Form1 at rest: both buttons show their first captions and can be pressed.
    Private Shared Sub AssertAtRest(form As Form1)
        Assert.Equal("● Запись", form.Button1.Text)
        Assert.Equal("► Воспроизведение", form.Button2.Text)
        Assert.True(form.Button1.Enabled)
        Assert.True(form.Button2.Enabled)
    End Sub

    <Fact>
    Sub StartMakesForm1WithItsResources()
        Dim form As Form = New Start().MakeMainForm()
        Assert.IsType(Of Form1)(form)
        form.Show()
        Application.DoEvents()
        Assert.NotNull(form.BackgroundImage)
        ' Checks that the small icon size was loaded.
        Assert.Equal(16, form.Icon.Width)
        AssertAtRest(form)
        form.Close()
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub RecordingWritesWhatTheMicrophoneHears(closeWhileRecording As Boolean)
        ' The pattern repeats every 251 bytes, an odd period that does not line up with 2-byte
        ' samples, so a byte lost or shifted anywhere makes the comparison fail.
        Dim heard = Enumerable.Range(0, 400000).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim mic = Path.GetTempFileName()
        File.WriteAllBytes(mic, heard)
        Environment.SetEnvironmentVariable("STUB_MIC", mic)
        Dim wav = Path.Combine(Path.GetTempPath(), "recording.wav")
        ' Removes a file left by an earlier run so it cannot pass the checks below.
        File.Delete(wav)
        Using form As New Form1
            form.Show()
            Answer(wav, "Save")
            form.Button1.PerformClick()
            ' Checked straight after the click returns, so the caption and disabled button must be
            ' set before the click handler returns.
            Assert.Equal("■ Стоп", form.Button1.Text)
            Assert.False(form.Button2.Enabled)
            Pump(1000)
            ' Both paths must leave a finished file: stopping with the button, or closing the form
            ' mid-recording.
            If closeWhileRecording Then
                form.Close()
            Else
                form.Button1.PerformClick()
                Pump(300)
                AssertAtRest(form)
            End If
        End Using
        Using reader As New WaveFileReader(wav)
            Assert.Equal(New WaveFormat(44100, 16, 1), reader.WaveFormat)
            Dim data(CInt(reader.Length) - 1) As Byte
            reader.Read(data, 0, data.Length)
            Assert.NotEmpty(data)
            ' Only a prefix is compared, since recording stops at an arbitrary point, but every
            ' byte written must match the start of what the microphone file held.
            Assert.Equal(heard.Take(data.Length), data)
        End Using
    End Sub

    <Fact>
    Sub CancelledSaveDialogRecordsNothing()
        Dim wav = Path.Combine(Path.GetTempPath(), "cancelled.wav")
        File.Delete(wav)
        Using form As New Form1
            form.Show()
            Answer(wav, "Cancel")
            form.Button1.PerformClick()
            Pump(300)
            Assert.False(File.Exists(wav))
            AssertAtRest(form)
        End Using
    End Sub

    <Fact>
    Sub PlaybackSendsTheFileToTheSpeaker()
        Dim wav = Path.Combine(Path.GetTempPath(), "played.wav")
        Dim played = Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 253)).ToArray()
        ' Disposing the writer completes the file so the form can open it.
        Using writer As New WaveFileWriter(wav, New WaveFormat(44100, 16, 1))
            writer.Write(played, 0, played.Length)
        End Using
        Dim speaker = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("STUB_SPEAKER", speaker)
        Using form As New Form1
            form.Show()
            Answer(wav, "Open")
            form.Button2.PerformClick()
            Assert.Equal("■ Стоп", form.Button2.Text)
            Assert.False(form.Button1.Enabled)
            Dim until = Date.Now.AddSeconds(10)
            ' Waits up to 10 seconds for the first bytes to reach the speaker file, then stops
            ' playback even if none arrived.
            While New FileInfo(speaker).Length = 0 AndAlso Date.Now < until
                Pump(100)
            End While
            form.Button2.PerformClick()
            AssertAtRest(form)
        End Using
        Dim heard = File.ReadAllBytes(speaker)
        Assert.NotEmpty(heard)
        ' The speaker file must hold the start of the played data, byte for byte.
        Assert.Equal(played.Take(heard.Length), heard)
    End Sub

    <Fact>
    Sub CancelledOpenDialogPlaysNothing()
        Dim speaker = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("STUB_SPEAKER", speaker)
        Using form As New Form1
            form.Show()
            Answer(Nothing, "Cancel")
            form.Button2.PerformClick()
            Pump(500)
            ' The speaker file was created empty, so any write at all would change its length.
            Assert.Equal(0, New FileInfo(speaker).Length)
            AssertAtRest(form)
        End Using
    End Sub

    <Fact>
    Sub ScrollBarStepsTheVolumeOnceEachWay()
        Dim volume = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("STUB_VOLUME", volume)
        Using form As New Form1
            form.Show()
            Dim scroll =
                Sub(value As Integer)
                    form.VScrollBar1.Value = value
                    ' Setting Value alone does not raise Scroll, so the protected OnScroll is
                    ' invoked through reflection to run the form's scroll handling.
                    GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                        Invoke(form.VScrollBar1, {New ScrollEventArgs(ScrollEventType.ThumbPosition, value)})
                End Sub
            ' The expected writes: moving to 40 writes nothing, moving to 50 writes "48",
            ' repeating 50 writes nothing, and moving to 30 writes "50".
            scroll(40)
            Assert.Equal("", File.ReadAllText(volume))
            scroll(50)
            Assert.Equal("48", File.ReadAllText(volume))
            ' Clears the file so the next check sees only what the following scroll writes.
            File.WriteAllText(volume, "")
            scroll(50)
            Assert.Equal("", File.ReadAllText(volume))
            scroll(30)
            Assert.Equal("50", File.ReadAllText(volume))
        End Using
    End Sub

End Class
