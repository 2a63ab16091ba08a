Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One thread with a Windows Forms message loop, as the page that hosts the control has.
''' </summary>
Public Class Ui
    Private Shared objMarshal As Control

    Shared Sub New()
        ' The thread must not touch this class's fields while its initializer waits for it.
        Dim marshal As Control = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(Sub()
                                     marshal = New Control()
                                     marshal.CreateControl()
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ready.WaitOne()
        objMarshal = marshal
    End Sub

    ''' <summary>
    ''' An exception comes back as it was thrown on the window's thread.
    ''' </summary>
    Public Shared Function Run(Of T)(ByVal func As Func(Of T)) As T
        Try
            Return CType(objMarshal.Invoke(func), T)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Shared Sub Run(ByVal action As Action)
        Run(Function()
                action()
                Return True
            End Function)
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 10000)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do While Not Run(condition)
            Assert.True(watch.ElapsedMilliseconds < milliseconds, "timed out")
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' A control on a shown form of the window's thread.
    ''' </summary>
    Public Shared Function Show(Of T As {Control, New})() As T
        Return Run(Function()
                       Dim form As New Form()
                       Dim control As New T()
                       form.Controls.Add(control)
                       form.Show()
                       Return control
                   End Function)
    End Function

    Public Shared Sub Close(ByVal control As Control)
        Run(Sub() control.FindForm().Dispose())
    End Sub
End Class

''' <summary>
''' The stand-in server on a free port of 127.0.0.1, with its data folder.
''' </summary>
Public Class Servers
    Public Shared ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "control-tests-" & Guid.NewGuid().ToString("N"))
    Public Shared ReadOnly Url As String

    Shared Sub New()
        Directory.CreateDirectory(Data)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim server As New StandInServer.Server(port, Data)
        server.Start()
        Url = String.Format("http://127.0.0.1:{0}/", port)
    End Sub

    ''' <summary>
    ''' A file of the data folder, with its folders.
    ''' </summary>
    Public Shared Sub Put(ByVal strName As String, ByVal strText As String)
        Dim strFile As String = Path.Combine(Data, strName)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, strText)
    End Sub
End Class
