' Stand-in for the audio device library RecorderLib, which cannot be had here. It does the device's
' work on a background thread at real-time pace: the recorder takes its samples from a WAV file
' named by the environment variable RECORDERLIB_MICROPHONE (silence without one), the player reads
' and discards what it plays. Only the members RecControl uses.

Imports System.IO
Imports System.Threading

''' <summary>
''' PCM format of the shared stream.
''' </summary>
Public Class WaveFormat
    Public ReadOnly nSamplesPerSec As Integer
    Public ReadOnly wBitsPerSample As Integer
    Public ReadOnly nChannels As Integer
    Public ReadOnly nAvgBytesPerSec As Integer

    Public Sub New(ByVal samplesPerSec As Integer, ByVal bitsPerSample As Integer, ByVal channels As Integer)
        nSamplesPerSec = samplesPerSec
        wBitsPerSample = bitsPerSample
        nChannels = channels
        nAvgBytesPerSec = samplesPerSec * channels * (bitsPerSample \ 8)
    End Sub
End Class

''' <summary>
''' One buffer every buffer's duration on a background thread, until Stop. Stop only takes the
''' gate the worker holds while it touches the stream, so it never waits for a worker that is busy
''' raising an event.
''' </summary>
Public MustInherit Class Device
    Private ReadOnly objGate As New Object
    Private objRun As Object
    Protected objStream As Stream
    Protected objFormat As WaveFormat

    Public Sub Start(ByVal iBufferBytes As Integer)
        Dim objToken As New Object
        SyncLock objGate
            objRun = objToken
        End SyncLock
        Dim thread As New Thread(Sub() Work(objToken, iBufferBytes))
        thread.IsBackground = True
        thread.Start()
    End Sub

    Public Sub [Stop]()
        SyncLock objGate
            objRun = Nothing
        End SyncLock
    End Sub

    Private Sub Work(ByVal objToken As Object, ByVal iBufferBytes As Integer)
        Dim buf(iBufferBytes - 1) As Byte
        Dim dDuration As Double = 1000.0 * iBufferBytes / objFormat.nAvgBytesPerSec
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim iBuffers As Long = 0
        Do
            iBuffers += 1
            Dim iWait As Integer = CInt(iBuffers * dDuration - watch.ElapsedMilliseconds)
            If iWait > 0 Then Thread.Sleep(iWait)
            Dim iCount As Integer
            SyncLock objGate
                If objRun IsNot objToken Then Return
                iCount = Transfer(buf)
                If iCount = 0 Then objRun = Nothing
            End SyncLock
            If iCount = 0 Then
                Finished()
                Return
            End If
            Buffer(Peak(buf, iCount))
        Loop
    End Sub

    ''' <summary>
    ''' Moves one buffer between the stream and the device; 0 ends the run.
    ''' </summary>
    Protected MustOverride Function Transfer(ByVal buf() As Byte) As Integer
    Protected MustOverride Sub Buffer(ByVal bMax As Byte)
    Protected Overridable Sub Finished()
    End Sub

    ''' <summary>
    ''' Highest sample of the buffer as 0 to 100 of full scale.
    ''' </summary>
    Private Function Peak(ByVal buf() As Byte, ByVal iCount As Integer) As Byte
        Dim iMax As Integer = 0
        If objFormat.wBitsPerSample = 16 Then
            For i As Integer = 0 To iCount - 2 Step 2
                iMax = Math.Max(iMax, Math.Abs(CInt(BitConverter.ToInt16(buf, i))))
            Next
            Return CByte(Math.Min(100, iMax * 100 \ 32768))
        End If
        For i As Integer = 0 To iCount - 1
            iMax = Math.Max(iMax, Math.Abs(buf(i) - 128))
        Next
        Return CByte(Math.Min(100, iMax * 100 \ 128))
    End Function
End Class

Public Class Player
    Inherits Device

    Public Shared ReadOnly Property Instance() As New Player

    Public Event PlayedDataEvent(ByVal bMax As Byte)
    Public Event StopEvent()

    Public Sub SetInput(ByVal stream As Stream, ByVal format As WaveFormat)
        objStream = stream
        objFormat = format
    End Sub

    Protected Overrides Function Transfer(ByVal buf() As Byte) As Integer
        Return objStream.Read(buf, 0, buf.Length)
    End Function

    Protected Overrides Sub Buffer(ByVal bMax As Byte)
        RaiseEvent PlayedDataEvent(bMax)
    End Sub

    Protected Overrides Sub Finished()
        RaiseEvent StopEvent()
    End Sub
End Class

Public Class Recorder
    Inherits Device

    Public Shared ReadOnly Property Instance() As New Recorder

    Public Event RecordedDataEvent(ByVal bMax As Byte)

    Private arrMicrophone() As Byte
    Private iMicrophonePos As Integer

    Public Sub SetOutput(ByVal stream As Stream, ByVal format As WaveFormat)
        objStream = stream
        objFormat = format
        arrMicrophone = ReadMicrophone(Environment.GetEnvironmentVariable("RECORDERLIB_MICROPHONE"))
        iMicrophonePos = 0
    End Sub

    ''' <summary>
    ''' The sample data of a WAV file (its "data" chunk), taken as it is; empty without a file.
    ''' </summary>
    Private Shared Function ReadMicrophone(ByVal strFile As String) As Byte()
        If String.IsNullOrEmpty(strFile) Then Return New Byte() {}
        Dim arr() As Byte = File.ReadAllBytes(strFile)
        Dim i As Integer = 12
        Do While i + 8 <= arr.Length
            Dim iSize As Integer = BitConverter.ToInt32(arr, i + 4)
            If Text.Encoding.ASCII.GetString(arr, i, 4) = "data" Then
                Dim data(Math.Min(iSize, arr.Length - i - 8) - 1) As Byte
                Array.Copy(arr, i + 8, data, 0, data.Length)
                Return data
            End If
            i += 8 + iSize + (iSize And 1)
        Loop
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' Fills the buffer from the microphone, which starts over at its end, and writes it at the
    ''' stream's position.
    ''' </summary>
    Protected Overrides Function Transfer(ByVal buf() As Byte) As Integer
        For i As Integer = 0 To buf.Length - 1
            If arrMicrophone.Length = 0 Then
                buf(i) = If(objFormat.wBitsPerSample = 8, CByte(128), CByte(0))
            Else
                buf(i) = arrMicrophone(iMicrophonePos)
                iMicrophonePos = (iMicrophonePos + 1) Mod arrMicrophone.Length
            End If
        Next
        objStream.Write(buf, 0, buf.Length)
        Return buf.Length
    End Function

    Protected Overrides Sub Buffer(ByVal bMax As Byte)
        RaiseEvent RecordedDataEvent(bMax)
    End Sub
End Class
