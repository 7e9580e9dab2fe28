' Records microphone audio to a chosen WAV file, plays back a chosen WAV file and nudges the
' system volume from a scroll bar. Button1 starts or stops recording, Button2 starts or stops
' playback, and each disables the other while active. Recorded buffers reach the file through the
' DataAvailable handler, and the RecordingStopped handler releases the device and writer. The
' scroll bar sends Windows volume up or down commands to this form's own window.
Imports NAudio
Imports NAudio.Wave
Imports System.IO

Public Class Form1
    Dim Wave As WaveIn
    Dim Writer As WaveFileWriter
    Dim FileName As String
    ''' <summary>
    ''' True between the start of recording and its stop, and tells Button1 and the close handler
    ''' which state they are in.
    ''' </summary>
    Dim Record As Boolean = False
    Dim Play As Boolean = False
    Dim FilePath As String
    Dim FileTAP As String
    Public Declare Function SendMessageW Lib "user32.dll" _
        (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    ''' <summary>
    ''' WM_APPCOMMAND carries the command in the high word of lParam, so these are the command codes
    ''' shifted left by 16 bits.
    ''' </summary>
    Const APPCOMMAND_VOLUME_UP = &HA0000
    Const APPCOMMAND_VOLUME_DOWN = &H90000
    Const WM_APPCOMMAND = &H319
    Dim LastScrollValue As Integer = 0
    ''' <summary>
    ''' Stays 0 until the first scroll event, so that event only records a starting value and
    ''' changes no volume.
    ''' </summary>
    Dim Count As Integer = 0

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Sub Wave_DataAvailable(ByVal sender As Object, ByVal e As WaveInEventArgs)  'Запись с микрофона
        ' Buffers arrive through the device callback, so the write is posted to the form's thread
        ' where the writer is also closed.
        If InvokeRequired Then
            BeginInvoke(New EventHandler(Of WaveInEventArgs)(AddressOf Wave_DataAvailable), sender, e)
        Else
            Writer.Write(e.Buffer, 0, e.BytesRecorded)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Record = True Then
            Wave.StopRecording()
            Button2.Enabled = True
            sender.Text = "● Запись"
            Record = False
        Else
            Dim sfd As New SaveFileDialog
            sfd.Title = "Сохранить запись как"
            sfd.Filter = "Файл .wav |*.wav"
            sfd.InitialDirectory = Directory.GetCurrentDirectory & "\"
            If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then FileName = sfd.FileName Else Exit Sub

            ' WaveFormat(44100, 1) is mono at 44100 Hz, and the writer is created with the same
            ' format so the header matches the data.
            Wave = New WaveIn()
            Wave.DeviceNumber = 0
            AddHandler Wave.DataAvailable, AddressOf Wave_DataAvailable
            AddHandler Wave.RecordingStopped, AddressOf Wave_RecordingStopped
            Wave.WaveFormat = New WaveFormat(44100, 1)
            Writer = New WaveFileWriter(FileName, Wave.WaveFormat)
            Wave.StartRecording()
            Button1.Text = "■ Стоп"
            Button2.Enabled = False
            Record = True
        End If
    End Sub
    Private Sub Wave_RecordingStopped(ByVal sender As Object, ByVal e As EventArgs)
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf Wave_RecordingStopped), sender, e)
        Else
            ' Disposing the device and closing the writer finalizes the WAV header, and clearing
            ' both lets the next recording start fresh.
            Wave.Dispose()
            Wave = Nothing
            Writer.Close()
            Writer = Nothing
        End If
        Record = False
    End Sub
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If Record = True Then
            ' Closing mid-recording stops the device and finishes the WAV header lengths.
            Wave.Dispose()
            Writer.Close()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Play = True Then
            My.Computer.Audio.Stop()
            Button1.Enabled = True
            sender.Text = "► Воспроизведение"
            Play = False
        Else
            Dim ofd As New OpenFileDialog
            ofd.Title = "Выбирите файл для загрузки"
            ofd.Filter = "Файлы .wav |*.wav"
            ofd.InitialDirectory = Directory.GetCurrentDirectory & "\"
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then FilePath = ofd.FileName Else Exit Sub
            My.Computer.Audio.Play(FilePath)
            Button2.Text = "■ Стоп"
            Button1.Enabled = False
            Play = True
        End If
    End Sub

    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        ' On a vertical bar the value grows as the thumb moves down, so a change from 10 to 12
        ' sends one volume-down step, whatever the size of the change.
        If Count = 1 Then
            If VScrollBar1.Value > LastScrollValue Then
                SendMessageW(Me.Handle, WM_APPCOMMAND, Me.Handle, New IntPtr(APPCOMMAND_VOLUME_DOWN))
            End If
            If VScrollBar1.Value < LastScrollValue Then
                SendMessageW(Me.Handle, WM_APPCOMMAND, Me.Handle, New IntPtr(APPCOMMAND_VOLUME_UP))
            End If
        End If
        LastScrollValue = VScrollBar1.Value
        Count = 1
    End Sub

End Class
