' Drives the control from the window's thread, as a hosting page would, against the local server
' and the folder that holds the control's assembly. NewControl gives each case a shown control
' pointed at the server and collects its HandleEvent calls as "id text" strings. Cases cover the
' version check and file update, loading and unloading the viewer, forwarding settings and
' commands to it, events coming back from it, and registry entries. Files written into the shared
' folder are put back or deleted at the end, so later cases find it as before.
Imports System.IO
Imports Microsoft.Win32
Imports WelroNex.MireVia.Ui.ImageProWebActiveX

''' <summary>
''' The control as the page drives it: update, loading the viewer, forwarding, events, registration.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' The control's own folder, where it keeps version.txt and where the update writes its files.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(myControl).Assembly.Location)

    ''' <summary>
    ''' A control on the page with the update server's address, whose events are collected.
    ''' </summary>
    Private Function NewControl(ByVal events As List(Of String), Optional ByVal strUpdate As String = "upd/") As myControl
        Dim control As myControl = Ui.Show(Of myControl)()
        control.UpdateURL = Servers.Url & strUpdate
        control.WadoURL = Servers.Url & "wado"
        AddHandler control.HandleEvent, Sub(id, text) events.Add(id & " " & text)
        Return control
    End Function

    Private Function Viewers() As Integer
        ' Application.OpenForms is read on the window's thread, where the viewer's forms live.
        Return Ui.Run(Function() Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Name = "UIMain"))
    End Function

    <Fact>
    Public Sub CheckUpdateComparesLocalServerAndMinimumVersion()
        ' Server version 5 against local version 3: with MinVersion 2, CheckUpdate returns "" and
        ' hides btnUpdate; with MinVersion 4 it returns "update" and shows both btnUpdate and
        ' lblInfo.
        Servers.Put("upd/version.txt", "5")
        Dim strLocal As String = File.ReadAllText(Path.Combine(Folder, "version.txt"))
        File.WriteAllText(Path.Combine(Folder, "version.txt"), "3")
        Try
            Dim control As myControl = NewControl(New List(Of String))
            control.MinVersion = 2
            Assert.Equal("", Ui.Run(Function() control.CheckUpdate()))
            Assert.False(Ui.Run(Function() control.Controls("btnUpdate").Visible))
            control.MinVersion = 4
            Assert.Equal("update", Ui.Run(Function() control.CheckUpdate()))
            Assert.True(Ui.Run(Function() control.Controls("btnUpdate").Visible AndAlso control.Controls("lblInfo").Visible))
            Ui.Close(control)
        Finally
            ' version.txt is shared by every case, so the local value is put back even when an
            ' assertion fails.
            File.WriteAllText(Path.Combine(Folder, "version.txt"), strLocal)
        End Try
    End Sub

    <Fact>
    Public Sub PerformUpdateDownloadsEveryFileBesideTheControl()
        Servers.Put("upd/one.txt", "one")
        Servers.Put("other/two.txt", "two")
        ' Each line of update.txt is "target;source". The source is either a name under the update
        ' folder or a full URL, as the second line shows. The targets are written beside the
        ' control.
        Servers.Put("upd/update.txt", "upd_one.txt;one.txt" & vbLf & "upd_two.txt;" & Servers.Url & "other/two.txt" & vbLf)
        File.WriteAllText(Path.Combine(Folder, "upd_one.txt"), "old")
        Dim events As New List(Of String)
        Dim control As myControl = NewControl(events)
        Assert.Equal("", Ui.Run(Function() control.PerformUpdate()))
        Assert.Equal("one", File.ReadAllText(Path.Combine(Folder, "upd_one.txt")))
        Assert.Equal("two", File.ReadAllText(Path.Combine(Folder, "upd_two.txt")))
        ' No .bup file may remain once the update has succeeded.
        Assert.Empty(Directory.GetFiles(Folder, "upd_*.bup"))
        Assert.Equal({"0 Update erfolgreich durchgeführt"}, events)
        Ui.Close(control)
        File.Delete(Path.Combine(Folder, "upd_one.txt"))
        File.Delete(Path.Combine(Folder, "upd_two.txt"))
    End Sub

    <Fact>
    Public Sub FailedUpdatePutsTheEarlierFilesBack()
        Servers.Put("bad/one.txt", "one")
        ' The second source does not exist on the server, so the update fails after the first file
        ' has already been fetched.
        Servers.Put("bad/update.txt", "upd_keep.txt;one.txt" & vbLf & "upd_missing.txt;missing.txt" & vbLf)
        File.WriteAllText(Path.Combine(Folder, "upd_keep.txt"), "old")
        Dim events As New List(Of String)
        Dim control As myControl = NewControl(events, "bad/")
        Assert.Equal("ERROR", Ui.Run(Function() control.PerformUpdate()))
        ' upd_keep.txt still holds "old", so files changed before the failure are restored.
        Assert.Equal("old", File.ReadAllText(Path.Combine(Folder, "upd_keep.txt")))
        Assert.Empty(Directory.GetFiles(Folder, "upd_*.bup"))
        Assert.StartsWith("Das Update ist fehlgeschlagen", Ui.Run(Function() control.Controls("lblInfo").Text))
        Assert.Equal(2, events.Count)
        ' Two events with id 0: first the failing line, then the overall result.
        Assert.StartsWith("0 Fehler beim Updaten (upd_missing.txt;missing.txt)", events(0))
        Assert.Equal("0 Update nicht erfolgreich", events(1))
        Ui.Close(control)
        File.Delete(Path.Combine(Folder, "upd_keep.txt"))
        File.Delete(Path.Combine(Folder, "upd_missing.txt"))
    End Sub

    <Fact>
    Public Sub LoadAssemblyLoadsTheViewerOnce()
        Dim control As myControl = NewControl(New List(Of String))
        ' Available(3) returns 3 before the viewer is loaded and 6 after. Cases below use this to
        ' tell whether the control still holds the viewer.
        Assert.Equal(3, control.Available(3))
        Assert.Equal(0, Ui.Run(Function() control.LoadAssembly()))
        ' A second LoadAssembly returns -1 and does not load again.
        Assert.Equal(-1, Ui.Run(Function() control.LoadAssembly()))
        Assert.Equal(6, control.Available(3))
        Ui.Close(control)
    End Sub

    <Fact>
    Public Sub LoadAssemblyWithoutTheViewerFailsAndLogsTheError()
        ' A fresh folder with only the host and the control, so the viewer DLL cannot be found
        ' next to them.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "control-alone-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        File.Copy(Path.Combine(Folder, "ControlHost.exe"), Path.Combine(strDir, "ControlHost.exe"))
        File.Copy(Path.Combine(Folder, "ImageProWebActiveX.dll"), Path.Combine(strDir, "ImageProWebActiveX.dll"))
        Dim info As New ProcessStartInfo("mono", "ControlHost.exe") With {
            .WorkingDirectory = strDir, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using host As Process = Process.Start(info)
            host.StandardInput.WriteLine("LoadAssembly")
            host.StandardInput.Close()
            ' The host prints the LoadAssembly result on standard output; 1 means failure. The
            ' reason goes into logAXErr.log in the host's working folder.
            Assert.Equal("1", host.StandardOutput.ReadLine())
            host.WaitForExit(20000)
        End Using
        Assert.Contains("ImageProWebViewer.dll", File.ReadAllText(Path.Combine(strDir, "logAXErr.log")))
    End Sub

    <Fact>
    Public Sub AvailableAnswersForTheKnownInputs()
        Dim control As myControl = NewControl(New List(Of String))
        Assert.Equal(4, control.Available(2))
        Assert.Equal(9, control.Available(9))
        Ui.Close(control)
    End Sub

    <Fact>
    Public Sub SettingsAndCommandsReachTheViewer()
        Dim control As myControl = NewControl(New List(Of String))
        ' Command 1 before LoadAssembly must not open a viewer form.
        control.ExecuteCommand(1, "")
        Assert.Equal(0, Viewers())
        Ui.Run(Function() control.LoadAssembly())
        Ui.Run(Sub() control.SetSettingValue("RecorderUserId", "7"))
        Ui.Run(Sub() control.ExecuteCommand(1, ""))
        Assert.Equal(1, Viewers())
        ' The viewer assembly is loaded at run time, so its shared properties are read by
        ' reflection from the loaded assembly found by name.
        Dim programm As Type = AppDomain.CurrentDomain.GetAssemblies().Single(Function(a) a.GetName().Name = "ImageProWebViewer").GetType("ImageProWebViewer.Programm")
        Assert.Equal("7", programm.GetProperty("RecorderUserId").GetValue(Nothing))
        Assert.Equal(Servers.Url & "wado", programm.GetProperty("WadoURL").GetValue(Nothing))
        Ui.Close(control)
    End Sub

    <Fact>
    Public Sub UnloadAssemblyAndADestroyedHandleCloseTheViewer()
        Dim control As myControl = NewControl(New List(Of String))
        Ui.Run(Function() control.LoadAssembly())
        Ui.Run(Sub() control.ExecuteCommand(1, ""))
        Ui.Run(Function() control.UnloadAssembly())
        Assert.Equal(0, Viewers())
        ' After UnloadAssembly, Available(3) is back to its unloaded value of 3.
        Assert.Equal(3, control.Available(3))
        Ui.Run(Function() control.LoadAssembly())
        Ui.Run(Sub() control.ExecuteCommand(1, ""))
        ' Closing the form disposes the control and destroys its handle; that alone must also
        ' close the open viewer.
        Ui.Close(control)
        Assert.Equal(0, Viewers())
    End Sub

    <Fact>
    Public Sub ViewerEventOneReachesThePageAndTheControlDropsTheViewer()
        Dim events As New List(Of String)
        Dim control As myControl = NewControl(events)
        Ui.Run(Function() control.LoadAssembly())
        Ui.Run(Sub() control.ExecuteCommand(1, ""))
        Ui.Run(Sub() CType(Application.OpenForms("UIMain").Controls("btnEnd"), Button).PerformClick())
        ' Clicking btnEnd makes the viewer raise event 1, which the control passes to HandleEvent
        ' with the text of an empty EventArgs.
        Assert.Equal({"1 " & EventArgs.Empty.ToString()}, events)
        ' After event 1 the control no longer holds the viewer.
        Assert.Equal(3, control.Available(3))
        Ui.Close(control)
    End Sub

    <Fact>
    Public Sub RegistrationWritesTheControlKeysUnderTheKeyItIsGiven()
        Dim strClsid As String = "CLSID\" & GetType(myControl).GUID.ToString("B")
        ' The class key with InprocServer32 is made first, since RegisterClass receives an
        ' existing key path and its CodeBase value is checked under that key.
        Registry.ClassesRoot.CreateSubKey(strClsid & "\InprocServer32").Close()
        Try
            myControl.RegisterClass("HKEY_CLASSES_ROOT\" & strClsid)
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(strClsid)
                Assert.NotNull(key.OpenSubKey("Control"))
                Assert.NotNull(key.OpenSubKey("Implemented Categories\{7DD95801-9882-11CF-9FA9-00AA006C42C4}"))
                Assert.NotNull(key.OpenSubKey("Implemented Categories\{7DD95802-9882-11CF-9FA9-00AA006C42C4}"))
                Assert.Equal(GetType(myControl).Assembly.CodeBase, key.OpenSubKey("InprocServer32").GetValue("CodeBase"))
            End Using
            myControl.UnRegisterClass("HKEY_CLASSES_ROOT\" & strClsid)
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(strClsid)
                Assert.Null(key.OpenSubKey("Control"))
            End Using
        Finally
            ' The whole class key is removed even if an assertion fails, so no entry outlives the
            ' case.
            Registry.ClassesRoot.DeleteSubKeyTree(strClsid)
        End Try
    End Sub
End Class
