' Drives the recorder end to end. Recordings use a one-second 440 Hz tone, 16 kHz 16-bit mono at
' amplitude 16000, as the microphone, and uploads go to the dictation service of the local server
' as user 7. Ready gives each case a recorder initialised for its own patient and diagnosis pair,
' so files stored under dictate never collide. The recording and playing devices run at real-time
' pace on background threads, so recorded lengths follow the sleeps between Record and Stop. State
' is always read through Ui.Run on the window's thread.
Imports System.IO
Imports System.Threading

''' <summary>
''' The recorder against the dictation service of the stand-in server (user 7), its microphone a
''' WAV of a 440 Hz tone.
''' </summary>
Public Class RecControlTests
    Shared Sub New()
        ' Written once per class, before any recorder reads the environment variable in SetOutput.
        Dim strWav As String = Path.Combine(Servers.Data, "tone.wav")
        Using writer As New BinaryWriter(File.Create(strWav))
            Dim iSamples As Integer = 16000
            writer.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
            ' RIFF size is the 36 header bytes after it plus the data: 36 + 16000 * 2 = 32036.
            writer.Write(36 + iSamples * 2)
            writer.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            writer.Write(16)
            writer.Write(CShort(1))
            writer.Write(CShort(1))
            writer.Write(16000)
            ' Bytes per second are 16000 samples * 2 bytes. Each block holds one 16-bit mono
            ' sample (2 bytes).
            writer.Write(32000)
            writer.Write(CShort(2))
            writer.Write(CShort(16))
            writer.Write(Text.Encoding.ASCII.GetBytes("data"))
            writer.Write(iSamples * 2)
            For i As Integer = 0 To iSamples - 1
                ' Amplitude 16000 gives the meter 16000 * 100 \ 32768 = 48 percent, which is why
                ' the level is expected between 40 and 55.
                writer.Write(CShort(16000 * Math.Sin(2 * Math.PI * 440 * i / 16000)))
            Next
        End Using
        Environment.SetEnvironmentVariable("RECORDERLIB_MICROPHONE", strWav)
    End Sub

    Private Shared Function Stored(ByVal patid As Integer, ByVal diaid As Integer) As String
        ' Stored dictations are named patient_diagnosis_user, with user 7 fixed by Ready.
        Return Path.Combine(Servers.Data, "dictate", String.Format("{0}_{1}_7.raw", patid, diaid))
    End Function

    ''' <summary>
    ''' A recorder made ready for patient and diagnosis, as the viewer's command 12 does.
    ''' </summary>
    Private Shared Function Ready(ByVal patid As Integer, ByVal diaid As Integer) As RecControl
        Dim rec As RecControl = Ui.Show(Of RecControl)()
        Ui.Run(Sub()
                   rec.UserID = "7"
                   rec.WebServiceURL = Servers.Url & "xrnetremote/XrDictateRemote.asmx"
                   rec.Init(patid, diaid)
               End Sub)
        Assert.Equal(RecControl.enumStatus.eReady, rec.Status)
        Return rec
    End Function

    Private Shared Sub Record(ByVal rec As RecControl, ByVal iMilliseconds As Integer)
        Ui.Run(Sub() rec.HandleButtonPress_Record())
        Thread.Sleep(iMilliseconds)
        Ui.Run(Sub() rec.HandleButtonPress_Stop())
    End Sub

    Private Shared Function Time(ByVal rec As RecControl) As String
        ' The label reads "current / total" as mm:ss.
        Return Ui.Run(Function() rec.lblCurTotalTime.Text)
    End Function

    <Fact>
    Public Sub RecordingFlashesTheFrameAndTheMeterFollowsTheInput()
        Dim rec As RecControl = Ready(300, 400)
        Assert.Equal("00:00 / 00:00", Time(rec))
        Ui.Run(Sub() rec.HandleButtonPress_Record())
        Assert.Equal(RecControl.enumStatus.eRecording, rec.Status)
        Assert.True(rec.UiFlashFrame1.FlashEnabled)
        Ui.WaitFor(Function() rec.barLevel.Value >= 40 AndAlso rec.barLevel.Value <= 55)
        Thread.Sleep(1200)
        Ui.Run(Sub() rec.HandleButtonPress_Stop())
        Assert.Equal(RecControl.enumStatus.eReady, rec.Status)
        Assert.False(rec.UiFlashFrame1.FlashEnabled)
        ' Stopping drops the meter to 0 and leaves the recorder ready, with current time equal to
        ' total time.
        Assert.Equal(0, rec.barLevel.Value)
        Assert.Equal("00:01 / 00:01", Time(rec))
        Ui.Close(rec)
    End Sub

    <Fact>
    Public Sub PlayFirstLastTimeBarAndWindMoveThroughTheDictation()
        Dim rec As RecControl = Ready(310, 410)
        ' 2.3 s of recording is shown as 00:02, so seconds are truncated.
        Record(rec, 2300)
        Assert.Equal("00:02 / 00:02", Time(rec))
        Ui.Run(Sub() rec.HandleButtonPress_First())
        Assert.Equal("00:00 / 00:02", Time(rec))
        ' Each bar step is a tenth of a second (3200 bytes at 32000 bytes per second), so value 10
        ' shows 00:01.
        Ui.Run(Sub() rec.barTime.Value = 10)
        Assert.Equal("00:01 / 00:02", Time(rec))
        Ui.Run(Sub() rec.HandleButtonPress_Play())
        Assert.Equal(RecControl.enumStatus.ePlaying, rec.Status)
        ' At its end the dictation goes back to the start.
        Ui.WaitFor(Function() rec.Status = RecControl.enumStatus.eReady, 5000)
        Assert.Equal("00:00 / 00:02", Time(rec))
        Ui.Run(Sub() rec.HandleButtonPress_Last())
        Assert.Equal("00:02 / 00:02", Time(rec))
        ' Winding by -2 moves the bar backwards until WindStop; stopping at or below 16 (1.6 s)
        ' shows 00:01.
        Ui.Run(Sub() rec.HandleButtonPress_Wind(-2))
        Assert.Equal(RecControl.enumStatus.eSpooling, rec.Status)
        Ui.WaitFor(Function() rec.barTime.Value <= 16)
        Ui.Run(Sub() rec.HandleButtonPress_WindStop())
        Assert.Equal(RecControl.enumStatus.eReady, rec.Status)
        Assert.Equal("00:01 / 00:02", Time(rec))
        Ui.Close(rec)
    End Sub

    <Fact>
    Public Sub ReadyUploadsTheDictationAndInitLoadsItAgain()
        Dim rec As RecControl = Ready(320, 420)
        Dim iDone As Integer = 0
        AddHandler rec.EventDictateDone, Sub() iDone += 1
        Record(rec, 700)
        ' A failed upload keeps the recording, ready to be sent again, and the dictation open.
        Dim strUrl As String = rec.WebServiceURL
        ' Nothing is expected to answer on port 1 of the loopback address, so the upload fails.
        Dim strUnreachable As String = "http://127.0.0.1:1/xrnetremote/XrDictateRemote.asmx"
        rec.WebServiceURL = strUnreachable
        Ui.Run(Sub() rec.HandleButtonPress_Ready())
        Assert.Equal(0, iDone)
        Assert.Equal(RecControl.enumStatus.eReady, rec.Status)
        rec.WebServiceURL = strUrl
        Ui.Run(Sub() rec.HandleButtonPress_Ready())
        Assert.Equal(1, iDone)
        Assert.False(Ui.Run(Function() rec.Visible))
        ' The final 1 is the state after Ready; Later stores 2 in the same place.
        Assert.Equal("16000 16 1 1", File.ReadAllText(Path.ChangeExtension(Stored(320, 420), ".txt")))
        Dim iLength As Long = New FileInfo(Stored(320, 420)).Length
        ' 700 ms at 32000 bytes per second is about 22400 bytes; only 16000 (half a second) is
        ' required, to allow for timing.
        Assert.True(iLength >= 16000)
        Ui.Close(rec)
        rec = Ready(320, 420)
        ' Init loads the stored dictation, and the bar has one step per 3200 bytes, rounded up:
        ' for example, 22400 bytes gives 7.
        Assert.Equal(CInt(Math.Ceiling(iLength / 3200.0)), Ui.Run(Function() rec.barTime.Maximum))
        ' A failed load leaves the recorder not ready, so nothing can be saved over the stored one.
        rec.WebServiceURL = strUnreachable
        Ui.Run(Sub() rec.Init(320, 420))
        Assert.Equal(RecControl.enumStatus.eNotReady, rec.Status)
        Ui.Close(rec)
    End Sub

    <Fact>
    Public Sub LaterStoresStateTwoAndCancelStoresNothing()
        Dim rec As RecControl = Ready(330, 430)
        Record(rec, 300)
        Ui.Run(Sub() rec.HandleButtonPress_Later())
        Assert.EndsWith(" 2", File.ReadAllText(Path.ChangeExtension(Stored(330, 430), ".txt")))
        Ui.Close(rec)
        rec = Ready(340, 440)
        Record(rec, 300)
        Ui.Run(Sub() rec.HandleButtonPress_Cancel())
        Assert.False(File.Exists(Stored(340, 440)))
        Ui.Close(rec)
        ' Finishing while winding ends the wind, which would else move the next dictation's bar.
        rec = Ready(350, 450)
        Record(rec, 1000)
        Ui.Run(Sub()
                   rec.HandleButtonPress_First()
                   rec.HandleButtonPress_Wind(2)
                   rec.HandleButtonPress_Later()
                   rec.Init(350, 450)
               End Sub)
        ' Gives a wind that kept running time to move the bar away from 0, where Init left it.
        Thread.Sleep(500)
        Assert.Equal(0, Ui.Run(Function() rec.barTime.Value))
        Ui.Close(rec)
    End Sub

    <Fact>
    Public Sub IPButtonPaintsAGradientFromLightToDarkGreyUnderItsCaption()
        Dim button As IPButton = Ui.Show(Of IPButton)()
        ' Renders the button on the window's thread into a bitmap of its own size.
        Dim paint As Func(Of Bitmap) = Function() Ui.Run(Function()
                                                             Dim b As New Bitmap(button.Width, button.Height)
                                                             button.DrawToBitmap(b, New Rectangle(0, 0, b.Width, b.Height))
                                                             Return b
                                                         End Function)
        Dim bitmap As Bitmap = paint()
        Dim top As Color = bitmap.GetPixel(bitmap.Width \ 2, 0)
        Dim bottom As Color = bitmap.GetPixel(bitmap.Width \ 2, bitmap.Height - 1)
        ' The top centre pixel is light grey and the bottom one is dark grey.
        Assert.InRange(CInt(top.R), 120, 126)
        Assert.InRange(CInt(bottom.R), 43, 49)
        Ui.Run(Sub()
                   button.Text = "WWW"
                   button.ForeColor = Color.White
               End Sub)
        bitmap = paint()
        ' White caption text must put a bright pixel somewhere on the middle row.
        Assert.Contains(Enumerable.Range(0, bitmap.Width), Function(x) bitmap.GetPixel(x, bitmap.Height \ 2).R > 200)
        Ui.Close(button)
    End Sub
End Class
