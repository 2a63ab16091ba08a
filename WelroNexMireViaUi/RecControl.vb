' A dictation recorder control. Init loads any stored dictation from a remote web service in 100
' KB pieces into a memory stream. It then gives that one stream to the shared Player and Recorder,
' so playback reads from the same buffer that recording writes into. Recorder and player data
' events are moved onto the UI thread, where they update a level bar, a time bar counted in tenths
' of a second, and a time label; moving the time bar seeks the stream. Close stops any activity
' and uploads the stream in 100 KB pieces unless cancelled, then clears and hides the control,
' which stays not ready until the next Init. The host drives it through the HandleButtonPress
' methods or the buttons, and listens to the recording, done and log events.
Imports System.Net
Imports System.IO
Imports System.Web.Services
Imports System.Windows.Forms
Imports RecorderLib
Imports WelroNex.MireVia.Ui.MireViaRemote
Imports System.Security.Permissions
Public Class RecControl

    ''' <summary>
    ''' Reports eState; changes normally go through SetState, but winding sets eState directly.
    ''' </summary>
    Public ReadOnly Property Status() As enumStatus
        Get
            Return eState
        End Get
    End Property

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oWebPerm As WebPermission
        oWebPerm = New WebPermission(System.Security.Permissions.PermissionState.Unrestricted)
        oWebPerm.Assert()

        Dim objRequest As WebRequest
        objRequest = WebRequest.Create("http://audio.example/Recorder/test.wav")
        Dim objResponse As WebResponse
        objResponse = objRequest.GetResponse()
        Dim objStream As System.IO.Stream
        objStream = objResponse.GetResponseStream

        My.Computer.Audio.Play(objStream, AudioPlayMode.WaitToComplete)
        objStream.Close()

        System.Security.CodeAccessPermission.RevertAssert()
    End Sub

    ''' <summary>
    ''' eNotReady before Init, after a failed load and after a finished Close; eReady while a
    ''' dictation is loaded and idle; eRecording or ePlaying while the recorder or player runs;
    ''' eSpooling while the wind timer moves the time bar.
    ''' </summary>
    Public Enum enumStatus
        eNotReady
        eReady
        eRecording
        ePlaying
        eSpooling
    End Enum
    Private eState As enumStatus = enumStatus.eNotReady

    ''' <summary>
    ''' Matches DataEventHandler so DataEvent can queue it with BeginInvoke.
    ''' </summary>
    Private Delegate Sub DataEventDelegate(ByVal bMax As Byte, ByVal bUpdateTime As Boolean)
    ''' <summary>
    ''' Holds the whole dictation as raw audio bytes. Its Position is the cursor that playback,
    ''' recording, the time bar and the First and Last buttons all move. Init replaces it and Close
    ''' sets it to Nothing.
    ''' </summary>
    Private WithEvents objStream As System.IO.MemoryStream
    ''' <summary>
    ''' Its nAvgBytesPerSec converts between byte positions and seconds throughout the class.
    ''' </summary>
    Private objFormat As WaveFormat
    Private WithEvents objPlayer As Player
    Private WithEvents objRecorder As Recorder
    ''' <summary>
    ''' Cleared while code sets the time bar itself, so barTime_ValueChanged does not seek the
    ''' stream in answer to those assignments.
    ''' </summary>
    Private bBarTimeEventEnabled As Boolean = True


    Private strWebServiceURL As String
    Private strUserID As String
    Private bStartHidden As Boolean = False
    ''' <summary>
    ''' Height saved by Close before it collapses the control to zero; Init restores it.
    ''' </summary>
    Private iOrigHeight As Integer = 0

    Public Event EventDictateDone()
    Public Event EventRecordingStart()
    Public Event EventRecordingStop()
    Public Event EventLog()
    ''' <summary>
    ''' The ids given to Init, sent back with UserIDInt when Close saves the recording.
    ''' </summary>
    Private iCurrentPatid As Integer
    Private iCurrentDiaid As Integer

    Public Property LogText() As String
        Get
            Return strLogText
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Public Property Hallo() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Public Property WebServiceURL() As String
        Get
            Return strWebServiceURL
        End Get
        Set(ByVal value As String)
            strWebServiceURL = value
        End Set
    End Property
    Public Property UserID() As String
        Get
            Return strUserID
        End Get
        Set(ByVal value As String)
            strUserID = value
        End Set
    End Property
    ''' <summary>
    ''' Integer.Parse throws both for Nothing and for text that is not an integer, and the catch
    ''' turns either case into 0.
    ''' </summary>
    Public ReadOnly Property UserIDInt() As Integer
        Get
            Dim iUserID As Integer
            Try
                iUserID = Integer.Parse(strUserID)
            Catch ex As Exception
                iUserID = 0
            End Try
            Return iUserID
        End Get


    End Property

    Public Enum HiddenState
        Show
        Hide
    End Enum

    ''' <summary>
    ''' Setting Hide closes at once with Cancel, so nothing is saved. RecControl_Load checks the
    ''' flag again in case the control has not loaded yet, and Init clears it.
    ''' </summary>
    Public Property StartHidden() As HiddenState
        Get
            If bStartHidden Then
                Return HiddenState.Hide
            Else
                Return HiddenState.Show
            End If

        End Get
        Set(ByVal value As HiddenState)
            bStartHidden = (Not value = HiddenState.Show)
            If bStartHidden Then
                Close(CloseState.Cancel)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Places the labels and the 25-pixel buttons at fixed coordinates: the transport buttons in a
    ''' row at y 3, the closing buttons in a row at y 88, and the time label between them. Called on
    ''' every resize, so layout changes made elsewhere are overwritten.
    ''' </summary>
    Public Sub ArrangeButtons()
        lblCurTotalTime.Location = New Point(4, 61)
        lblCurTotalTime.Size = New Size(96, 15)

        lblStatus.Location = New Point(163, 14)
        lblStatus.Size = New Size(0, 13)

        btnCancel.Location = New Point(69, 88)
        btnCancel.Size = New Size(25, 25)
        btnReady.Location = New Point(7, 88)
        btnReady.Size = New Size(25, 25)

        btnFirst.Location = New Point(7, 3)
        btnFirst.Size = New Size(25, 25)
        btnLast.Location = New Point(131, 3)
        btnLast.Size = New Size(25, 25)

        btnLater.Location = New Point(38, 88)
        btnLater.Size = New Size(25, 25)

        btnPlay.Location = New Point(100, 3)
        btnPlay.Size = New Size(25, 25)
        btnStop.Location = New Point(69, 3)
        btnStop.Size = New Size(25, 25)
        btnRecord.Location = New Point(38, 3)
        btnRecord.Size = New Size(25, 25)
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        HandleButtonPress_Stop()
    End Sub
    ''' <summary>
    ''' Acts only while playing or recording; any other state does nothing. After stopping a
    ''' recording it refreshes the bars once with level 0, turns off the flashing frame and raises
    ''' EventRecordingStop. Exceptions are logged, not rethrown, so callers such as Close carry on.
    ''' </summary>
    Public Sub HandleButtonPress_Stop()
        Try
            Select Case eState
                Case enumStatus.ePlaying
                    DoLog("HandleButtonPress_Stop: Stoppe Play")
                    objPlayer.Stop()
                    SetState(enumStatus.eReady)
                    ' Lets queued UI messages run so the buttons repaint in their new state before
                    ' returning.
                    Application.DoEvents()
                Case enumStatus.eRecording
                    DoLog("HandleButtonPress_Stop: Stoppe Record")
                    objRecorder.Stop()
                    DoLog("HandleButtonPress_Stop: Recorder ist gestoppt")
                    SetState(enumStatus.eReady)
                    DoLog("HandleButtonPress_Stop: Status ist gesetzt")
                    DataEventHandler(0, True)
                    DoLog("HandleButtonPress_Stop: das letzte Mal dataEventHandler aufgerufen")
                    UiFlashFrame1.FlashEnabled = False
                    DoLog("HandleButtonPress_Stop: FlashFrame ist abgeschalten")
                    RaiseEvent EventRecordingStop()
                    DoLog("HandleButtonPress_Stop: Event EventRecordingStop gefeuert")
                    Application.DoEvents()
                    DoLog("HandleButtonPress_Stop: fertig")
            End Select

        Catch ex As Exception
            DoLog("btnStop_Click, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        HandleButtonPress_Play()
    End Sub
    ''' <summary>
    ''' Starts the player only when ready. When the player raises StopEvent, player_Finished stops
    ''' and rewinds.
    ''' </summary>
    Public Sub HandleButtonPress_Play()
        Try
            DoLog("HandleButtonPress_Play")
            Select Case eState
                Case enumStatus.eReady
                    ' Passes one fiftieth of the byte rate, which is 20 ms of audio: at 32000
                    ' bytes per second that is 640 bytes.
                    objPlayer.Start(objFormat.nAvgBytesPerSec \ 50)
                    SetState(enumStatus.ePlaying)
            End Select
        Catch ex As Exception
            DoLog("btnPlay_Click, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub

    Private Sub btnRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecord.Click
        HandleButtonPress_Record()
    End Sub
    ''' <summary>
    ''' Starts recording into the shared stream only when ready, turns on the flashing frame and
    ''' raises EventRecordingStart; any other state ignores the press.
    ''' </summary>
    Public Sub HandleButtonPress_Record()
        Try
            Select Case eState
                Case enumStatus.eReady
                    DoLog("btnRecord_Click, starte")
                    ' The same 20 ms quantity as in HandleButtonPress_Play.
                    objRecorder.Start(objFormat.nAvgBytesPerSec \ 50)
                    SetState(enumStatus.eRecording)
                    UiFlashFrame1.FlashEnabled = True
                    RaiseEvent EventRecordingStart()
            End Select

        Catch ex As Exception
            DoLog("btnRecord_Click, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub

    Private Sub btnLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLater.Click
        HandleButtonPress_Later()
    End Sub
    ''' <summary>
    ''' Saves with the ContinueLater close state, which Close passes on to SetDictateCloseTmpFile.
    ''' </summary>
    Public Sub HandleButtonPress_Later()
        Close(CloseState.ContinueLater)
        ' A failed upload leaves the control ready with its recording, and the dictation not done.
        If eState = enumStatus.eNotReady Then RaiseEvent EventDictateDone()
    End Sub

    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst.Click
        HandleButtonPress_First()
    End Sub
    ''' <summary>
    ''' Rewinds the stream and refreshes the time bar and label; the catch covers the stream being
    ''' Nothing after Close.
    ''' </summary>
    Public Sub HandleButtonPress_First()
        Try
            DoLog("HandleButtonPress_First")
            objStream.Position = 0
            DataEventHandler(0, True)
        Catch ex As Exception
            DoLog("btnFirst_Click, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try
    End Sub

    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLast.Click
        HandleButtonPress_Last()
    End Sub
    ''' <summary>
    ''' Puts the cursor after the last byte. For example, after loading 80000 bytes at 32000 bytes
    ''' per second the label reads 00:02 / 00:02.
    ''' </summary>
    Public Sub HandleButtonPress_Last()
        Try
            objStream.Position = objStream.Length
            DataEventHandler(0, True)
        Catch ex As Exception
            DoLog("btnLast_Click, exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub

    Private Sub btnReady_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReady.Click
        HandleButtonPress_Ready()
    End Sub
    ''' <summary>
    ''' EventDictateDone fires only when Close got as far as the not ready state, so a failed save
    ''' keeps the host waiting.
    ''' </summary>
    Public Sub HandleButtonPress_Ready()
        Close(CloseState.Ready)
        If eState = enumStatus.eNotReady Then RaiseEvent EventDictateDone()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HandleButtonPress_Cancel()
    End Sub
    ''' <summary>
    ''' Skips the upload entirely and always raises EventDictateDone, so the stream is discarded.
    ''' </summary>
    Public Sub HandleButtonPress_Cancel()
        Close(CloseState.Cancel)
        RaiseEvent EventDictateDone()

    End Sub


    Private objWindTimer As Timer
    Private iWindDelta As Integer

    ''' <summary>
    ''' Works only from ready. It starts a 100 ms timer whose ticks add iDelta to the time bar
    ''' value, counted in tenths of a second. With a delta of 5, each tick moves half a second,
    ''' which is five seconds of audio per second of winding. HandleButtonPress_WindStop or either
    ''' end of the bar stops it.
    ''' </summary>
    Public Sub HandleButtonPress_Wind(ByVal iDelta As Integer)
        Try
            Select Case eState
                Case enumStatus.eReady
                    iWindDelta = iDelta
                    objWindTimer = New Timer
                    objWindTimer.Interval = 100
                    AddHandler objWindTimer.Tick, AddressOf HandleWindTimerTick
                    objWindTimer.Enabled = True
                    objWindTimer.Start()
                    eState = enumStatus.eSpooling
            End Select

        Catch ex As Exception
            DoLog("HandleButtonPress_Spool, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' barTime_ValueChanged turns each new bar value into a stream position. A step that would pass
    ''' either end stops winding without clamping: with maximum 30, value 28 and delta 5, the new 33
    ''' stops the timer and the bar stays at 28.
    ''' </summary>
    Private Sub HandleWindTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If barTime.InvokeRequired Then
            barTime.Invoke(New EventHandler(AddressOf HandleWindTimerTick))
        Else
            Dim iCurrent As Integer
            Dim iNew As Integer

            iCurrent = barTime.Value
            iNew = iCurrent + iWindDelta
            If iWindDelta < 0 AndAlso iNew < 0 Then
                HandleButtonPress_WindStop()
            ElseIf iWindDelta > 0 AndAlso iNew > barTime.Maximum Then
                HandleButtonPress_WindStop()
            Else
                barTime.Value = iNew
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does something only while winding, so Close and the Disposed handler can call it in any
    ''' state.
    ''' </summary>
    Public Sub HandleButtonPress_WindStop()

        Try
            Select Case eState
                Case enumStatus.eSpooling
                    objWindTimer.Stop()
                    objWindTimer.Enabled = False
                    objWindTimer = Nothing
                    eState = enumStatus.eReady
            End Select
        Catch ex As Exception
            DoLog("HandleButtonPress_SpoolStop, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the dictation for the given ids and makes the control ready. Any failure in the web
    ''' calls leaves it not ready and skips connecting the stream to the player and recorder, so
    ''' later button presses are ignored.
    ''' </summary>
    Public Sub Init(ByVal patid As Integer, ByVal diaid As Integer)
        DoLog("Init ( patid:{0}, diaid:{1}, userid:{2})", patid, diaid, UserIDInt)
        ' A height below 5 means an earlier Close collapsed the control, so the saved height and a
        ' minimum height of 85 come back.
        If Height < 5 Then
            If iOrigHeight > 0 Then
                Height = iOrigHeight
                MinimumSize = New System.Drawing.Size(MinimumSize.Width, 85)
            End If
        End If
        ' Init shows the control, so a pending StartHidden must not close it again when it loads.
        bStartHidden = False
        Show()
        iCurrentPatid = patid
        iCurrentDiaid = diaid

        ' init Player
        objPlayer = Player.Instance
        objRecorder = Recorder.Instance

        SetStatustext("laden ...")


        ' 16 kHz, 16-bit mono is used when the service has no dictation.
        objFormat = New WaveFormat(16000, 16, 1)

        ' PlayStream
        If Not objStream Is Nothing Then
            objStream.Dispose()
            objStream = Nothing
        End If
        objStream = New MemoryStream()
        Dim xr As MireViaRemote.XrDictateRemote = Nothing

        Try
            xr = New MireViaRemote.XrDictateRemote
            xr.Url = WebServiceURL
            DoLog("werde call machen: " & WebServiceURL)
            ' The service calls go through the system default proxy with the default credentials.
            xr.Proxy = WebProxy.GetDefaultProxy()
            If Not xr.Proxy Is Nothing Then
                xr.Proxy.Credentials = CredentialCache.DefaultCredentials

            End If
            If xr.HasDictate(patid, diaid, UserIDInt) Then
                SetStatustext("Daten laden")
                Dim iLen As Long = 0
                Dim iSampleRate As Integer = 16000
                Dim iBitPerChannel As Integer = 16
                Dim iChannels As Integer = 1
                Dim iReadTmpFileSize As Integer = 1024 * 100
                Dim strTmpFileName As String

                ' The variables passed in hold default values; objFormat is rebuilt from them
                ' right after the call.
                strTmpFileName = xr.GetDictateTmpFilename(patid, diaid, UserIDInt, iLen, iSampleRate, iBitPerChannel, iChannels)
                objFormat = New WaveFormat(iSampleRate, iBitPerChannel, iChannels)
                If Not String.IsNullOrEmpty(strTmpFileName) Then
                    If iLen > 0 Then
                        Dim iCur As Long = 0
                        ' Reads 100 KB pieces until iLen is covered, writing each piece with its
                        ' own length so a shorter last piece fits. For an iLen of 250000 the
                        ' offsets are 0, 102400 and 204800, and the status shows 0/2, 1/2 and 2/2.
                        Do While iCur < iLen
                            SetStatustext(String.Format("Daten Laden {0}/{1}", iCur \ iReadTmpFileSize, iLen \ iReadTmpFileSize))
                            Dim iDataChunk() As Byte = xr.GetDictateReadTmpFile(strTmpFileName, _
                                                                                iCur, iReadTmpFileSize)
                            objStream.Write(iDataChunk, 0, iDataChunk.Length)
                            iCur = iCur + iReadTmpFileSize
                        Loop
                    End If
                End If
                xr.GetDictateCloseTmpFile(strTmpFileName)
                ' Rewinds so the cursor starts at the beginning of the loaded dictation.
                objStream.Position = 0

                DoLog("Es gibt ein Diktat. Länge: {0}", iLen)
            End If
        Catch ex As Exception
            DoLog("Init: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
            ' Not ready, so a partly loaded dictation cannot be saved over the stored one.
            SetStatustext("Fehler beim Laden")
            SetState(enumStatus.eNotReady)
            Return
        Finally
            If Not xr Is Nothing Then
                xr.Dispose()
            End If
        End Try

        ' Player and recorder share one stream and format, so anything recorded can be played back
        ' at once.
        objPlayer.SetInput(objStream, objFormat)
        objRecorder.SetOutput(objStream, objFormat)
        ' Shows the loaded length on the time bar and label before the buttons are enabled.
        DataEventHandler(0, True)
        SetStatustext("")
        SetState(enumStatus.eReady)
        DoLog("Init fertig")
    End Sub

    ''' <summary>
    ''' Closes with one of three outcomes: Cancel only logs, while Ready and ContinueLater upload
    ''' the stream first. On an upload error it returns early, leaving the stream, state and height
    ''' as they were. Otherwise it drops the stream, resets the bars and label, collapses the height
    ''' to zero and hides the control.
    ''' </summary>
    Public Sub Close(ByVal eCloseState As CloseState)
        ' Playback, recording or winding is stopped first, so the stream no longer changes while
        ' it is copied and sent.
        btnStop_Click(Me, EventArgs.Empty)
        HandleButtonPress_WindStop()

        Select Case eCloseState
            Case CloseState.Cancel
                DoLog("Close ( cancel )")
            Case CloseState.Ready, CloseState.ContinueLater
                SetStatustext("speichern...")
                Dim xr As MireViaRemote.XrDictateRemote = Nothing
                Try

                    xr = New MireViaRemote.XrDictateRemote
                    xr.Url = WebServiceURL
                    xr.Proxy = WebProxy.GetDefaultProxy()
                    If Not xr.Proxy Is Nothing Then
                        xr.Proxy.Credentials = CredentialCache.DefaultCredentials
                    End If

                    ' ToArray takes every byte of the stream whatever its Position is.
                    Dim buf() As Byte = objStream.ToArray
                    DoLog("Close: Speichere {0} bytes", buf.Length)
                    SetStatustext("Daten senden")

                    Dim strTmpFileName As String
                    ' The service supplies a temporary name under which the pieces are written
                    ' before the final close call.
                    strTmpFileName = xr.SetDictateTmpFileName()

                    Dim iWriteTmpFileSize As Integer = 1024 * 100
                    Dim iLen As Long = buf.Length
                    Dim iCur As Long = 0

                    ' Sends 100 KB pieces with their offsets, and the last piece is sized to what
                    ' remains. For 250000 bytes that is 102400, 102400 and 45200 bytes at offsets
                    ' 0, 102400 and 204800. An empty stream sends no pieces, only the close call.
                    Do While iCur < iLen
                        SetStatustext(String.Format("Daten senden {0}/{1}", iCur \ iWriteTmpFileSize, iLen \ iWriteTmpFileSize))
                        Dim cbuf(Math.Min(iWriteTmpFileSize, iLen - iCur) - 1) As Byte
                        System.Array.Copy(buf, iCur, cbuf, 0, Math.Min(iWriteTmpFileSize, iLen - iCur))
                        xr.SetDictateWriteTmpFile(strTmpFileName, iCur, cbuf)
                        iCur = iCur + iWriteTmpFileSize
                    Loop
                    ' Ends the upload by naming the temporary file together with the ids, the
                    ' user, the close state and the format the bytes are in.
                    xr.SetDictateCloseTmpFile(iCurrentPatid, iCurrentDiaid, UserIDInt, eCloseState, strTmpFileName, objFormat.nSamplesPerSec, objFormat.wBitsPerSample, objFormat.nChannels)
                Catch ex As Exception
                    DoLog("Close: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
                    SetStatustext("Fehler beim Speichern")
                    Return
                Finally
                    If Not xr Is Nothing Then
                        xr.Dispose()
                    End If
                End Try
        End Select

        SetStatustext("")

        objStream = Nothing
        ' The guard keeps the bar resets from seeking the stream that was just set to Nothing.
        bBarTimeEventEnabled = False
        barLevel.Value = 0
        barTime.Value = 0
        barTime.Maximum = 0
        bBarTimeEventEnabled = True
        lblCurTotalTime.Text = ""
        SetState(enumStatus.eNotReady)
        ' Saves the height for Init, and lowers the minimum height so the control can shrink to
        ' zero.
        If Height > 0 Then
            iOrigHeight = Height
            MinimumSize = New System.Drawing.Size(MinimumSize.Width, 0)
            Height = 0
        End If
        Hide()
        DoLog("close() fertig")
    End Sub

    Public Sub WindowClose()
        Select Case Status
            Case enumStatus.eNotReady
        End Select

    End Sub

    ''' <summary>
    ''' When raised off the UI thread, BeginInvoke queues the update there without blocking the
    ''' caller. Before the window handle exists, the update runs directly.
    ''' </summary>
    Private Sub DataEvent(ByVal bMax As Byte) Handles objRecorder.RecordedDataEvent, objPlayer.PlayedDataEvent
        If Me.InvokeRequired And Me.IsHandleCreated Then
            Me.BeginInvoke(New DataEventDelegate(AddressOf DataEventHandler), bMax, True)
        Else
            DataEventHandler(bMax, True)
        End If
    End Sub
    ''' <summary>
    ''' Sets the level bar, then turns stream length and position into seconds. With 80000 bytes at
    ''' 32000 bytes per second and the cursor at 48000, the total is 2.5 s and the current time 1.5
    ''' s, giving a bar maximum of 25 and a value of 15. A bUpdateTime of False leaves the bar
    ''' alone, for calls that come from the bar itself.
    ''' </summary>
    Private Sub DataEventHandler(ByVal bmax As Byte, ByVal bUpdateTime As Boolean)
        barLevel.Value = bmax
        If objStream Is Nothing Then
            DoLog("objStream is nothing")
            Return
        End If
        If objFormat Is Nothing Then
            DoLog("objFormat is nothing")
            Return
        End If
        Dim dTotal As Double = (objStream.Length / (1.0 * objFormat.nAvgBytesPerSec))
        Dim dCurrent As Double = objStream.Position / (1.0 * objFormat.nAvgBytesPerSec)

        If bUpdateTime Then
            bBarTimeEventEnabled = False
            barTime.SuspendLayout()
            Dim iMax As Integer = CInt(Math.Ceiling(dTotal * 10))
            ' Capped at iMax so rounding never puts the value above the maximum.
            Dim iCur As Integer = Math.Min(CInt(Math.Ceiling(dCurrent * 10)), iMax)
            ' While recording, the bar is left as it is only when the dictation is longer than
            ' half a second, the cursor is at the end, and the bar already sits at its own
            ' maximum. Every other case sets maximum and value anew.
            If Not Status = enumStatus.eRecording OrElse iMax <= 5 OrElse iMax <> iCur OrElse barTime.Maximum <> barTime.Value Then
                barTime.Maximum = iMax
                barTime.Value = iCur
                barTime.TickFrequency = 10
            End If
            barTime.ResumeLayout()
            bBarTimeEventEnabled = True
        End If

        UpdateTimeLabel(dCurrent, dTotal)
    End Sub

    ''' <summary>
    ''' Shows whole minutes and seconds for both times: 75.4 seconds gives 01:15. Minutes do not
    ''' wrap at an hour, so 3700 seconds gives 61:40.
    ''' </summary>
    Private Sub UpdateTimeLabel(ByVal currentTime As Double, ByVal totalTime As Double)
        Dim totalTS As TimeSpan = TimeSpan.FromSeconds(totalTime)
        Dim timeTS As TimeSpan = TimeSpan.FromSeconds(currentTime)
        lblCurTotalTime.Text = _
            String.Format("{0:00}:{1:00} / {2:00}:{3:00}", _
                          Math.Floor(timeTS.TotalMinutes), timeTS.Seconds, _
                          Math.Floor(totalTS.TotalMinutes), totalTS.Seconds)

    End Sub

    ''' <summary>
    ''' Only eReady enables record, play, navigation and the closing buttons. Stop is enabled only
    ''' while playing or recording, and the time bar only while ready or playing, so seeking is
    ''' blocked during recording.
    ''' </summary>
    Private Sub SetState(ByVal eNewState As enumStatus)
        eState = eNewState

        btnRecord.Enabled = (eState = enumStatus.eReady)
        btnPlay.Enabled = (eState = enumStatus.eReady)
        btnStop.Enabled = (eState = enumStatus.ePlaying Or eState = enumStatus.eRecording)
        btnFirst.Enabled = (eState = enumStatus.eReady)
        btnLast.Enabled = (eState = enumStatus.eReady)
        btnLater.Enabled = (eState = enumStatus.eReady)
        btnCancel.Enabled = (eState = enumStatus.eReady)
        btnReady.Enabled = (eState = enumStatus.eReady)
        barTime.Enabled = (eState = enumStatus.eReady Or eState = enumStatus.ePlaying)

    End Sub

    ''' <summary>
    ''' The player and recorder come from shared Instance properties, so they are stopped when this
    ''' control goes away, as are a running wind and the logging of uncaught exceptions.
    ''' </summary>
    Private Sub RecControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            RemoveHandler Application.ThreadException, AddressOf HandleThreadException
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnmanagedException
            HandleButtonPress_WindStop()
            If Not objPlayer Is Nothing Then
                objPlayer.Stop()
                objPlayer = Nothing
            End If
            If Not objRecorder Is Nothing Then
                objRecorder.Stop()
                objRecorder = Nothing
            End If

        Catch ex As Exception
            DoLog("RecControl_Disposed, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub

    Private Sub HandleThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        DoLog("ThreadException: " & e.Exception.ToString & ", Stacktrace: " & Environment.StackTrace)
    End Sub

    Private Sub HandleUnmanagedException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        DoLog("UnhandledException: " & e.ExceptionObject.ToString & ", Stacktrace: " & Environment.StackTrace)
    End Sub

    ''' <summary>
    ''' Registers process-wide exception logging, applies a pending StartHidden, and leaves every
    ''' button disabled until Init.
    ''' </summary>
    Private Sub RecControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler Application.ThreadException, AddressOf HandleThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnmanagedException
        If bStartHidden Then
            Close(CloseState.Cancel)
        End If
        SetState(enumStatus.eNotReady)
    End Sub

    ''' <summary>
    ''' Seeks only when the change did not come from code and the target lies inside the stream; a
    ''' bar value of 25 at 32000 bytes per second gives byte 80000. A target at or past the end is
    ''' ignored, and so are errors when no dictation is loaded.
    ''' </summary>
    Private Sub barTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barTime.ValueChanged
        Try
            If Not bBarTimeEventEnabled Then
                Return
            End If
            Dim ipos As Integer = (barTime.Value * objFormat.nAvgBytesPerSec \ 10)
            If ipos >= 0 AndAlso ipos < objStream.Length Then
                objStream.Position = ipos
                DataEventHandler(0, False)
            End If
        Catch ex As Exception
            DoLog("barTime_ValueChanged, Exception: " & ex.ToString & ", Stacktrace: " & Environment.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Invoke waits for the UI thread, so the stop and rewind are done before the player's event
    ''' returns.
    ''' </summary>
    Private Sub objPlayer_StopEvent() Handles objPlayer.StopEvent
        DoLog("StopEvent GOT")
        If Me.InvokeRequired And Me.IsHandleCreated Then
            Me.Invoke(New System.EventHandler(AddressOf player_Finished))
        Else
            player_Finished()
        End If
    End Sub
    ''' <summary>
    ''' Resets the state to ready and puts the cursor back at the start once playback has ended.
    ''' </summary>
    Private Sub player_Finished()
        HandleButtonPress_Stop()
        HandleButtonPress_First()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    ''' <summary>
    ''' DoEvents lets the label repaint while the long web calls in Init and Close hold up the UI
    ''' thread.
    ''' </summary>
    Private Sub SetStatustext(ByVal strText As String)
        lblStatus.Text = strText
        Application.DoEvents()
    End Sub

    Private strLogText As String
    Private Sub DoLog(ByVal strLog As String, ByVal ParamArray arguments() As Object)
        ' Only the latest message is kept, so EventLog handlers must read LogText right away. The
        ' message is a format string only when arguments follow it.
        strLogText = "RecControl: " & If(arguments.Length = 0, strLog, String.Format(strLog, arguments))
        RaiseEvent EventLog()
    End Sub

    ''' <summary>
    ''' Reapplies the fixed layout after every resize, including Close collapsing the control to
    ''' zero height.
    ''' </summary>
    Private Sub RecControl_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ArrangeButtons()

    End Sub


End Class
