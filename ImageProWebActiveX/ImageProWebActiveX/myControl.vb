' Hosts a separately shipped viewer library inside a COM-visible Windows Forms control and can
' update that library from a server. LoadAssembly loads the viewer DLL from the control's folder
' and creates its entry object. Commands and settings then pass to that object by late binding,
' and its callbacks come back through HandleImageProEvent to script as the HandleEvent event.
' While objInstance is Nothing, commands and settings are dropped without error. CheckUpdate
' compares version files and shows the update UI. PerformUpdate, or the button, replaces files
' from a server list and rolls them back on failure.
Namespace ImageProWebActiveX
''' <summary>
''' AutoDual exposes the public members of the class to COM clients, and ComSourceInterfaces makes
''' HandleEvent an event that script can sink.
''' </summary>
<System.Runtime.InteropServices.ProgId("WelroNex.ImageProWebActiveX"), _
 System.Runtime.InteropServices.Guid("D03FC169-6CA7-45ca-8399-E3636C14753A"), _
 System.Runtime.InteropServices.ComSourceInterfaces(GetType(AxMyControl)), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), _
 System.Runtime.InteropServices.ComVisible(True)> _
Public Class myControl
 Inherits System.Windows.Forms.UserControl

    ' GUID makes this class easy to be identified in the registery
    Const myControlGUID As String = "{D03FC169-6CA7-45ca-8399-E3636C14753A}"

    ''' <summary>
    ''' Late-bound entry object of the viewer; its calls are resolved at run time. It is Nothing
    ''' until LoadAssembly succeeds, and again after UnloadAssembly or viewer event 1.
    ''' </summary>
    Private objInstance As Object

    Public Event HandleEvent(ByVal EventID As Integer, ByVal EventParam As String)

    Private objAssembly As Reflection.Assembly
    ''' <summary>
    ''' Passed to the viewer only inside LoadAssembly, so setting WadoURL afterwards does not reach
    ''' a viewer that is already loaded.
    ''' </summary>
    Private strWadoUrl As String
    ''' <summary>
    ''' Used as a plain prefix for version.txt, update.txt and relative file names, so it must end
    ''' with a path separator such as a slash.
    ''' </summary>
    Private strUpdateURL As String
    Private iMinVersion As Integer


    ''' <summary>
    ''' Answers a probe from script. Input 2 gives 4. Input 3 gives 3 when no viewer is loaded and 6
    ''' when one is. Any other input comes back unchanged, so 7 gives 7.
    ''' </summary>
    Public Function Available(ByVal iInput As Integer) As Integer
        Helper.Log("Available start mit input " + iInput.ToString)
        Select Case iInput
            Case 2
                Return 4
            Case 3
                If objInstance Is Nothing Then
                    Return 3
                Else
                    Return 6
                End If
        End Select
        Return iInput

    End Function
    Sub ExecuteCommand(ByVal CommandID As Integer, ByVal CommandParam As String)
        Helper.Log("executeCommand " + CommandID.ToString + " with parameter " + CommandParam)
        ' Forwarded to the viewer's ExecuteFunction; with no viewer loaded, the command is
        ' dropped.
        If objInstance Is Nothing = False Then
            objInstance.ExecuteFunction(CommandID, CommandParam)

        End If
    End Sub
    Sub SetSettingValue(ByVal strKey As String, ByVal strValue As String)
        If objInstance Is Nothing = False Then
            objInstance.SetSettingValue(strKey, strValue)
        End If
    End Sub
    Function ExecuteFunction(ByVal CommandID As Integer, ByVal CommandParam As String) As String
        Return ""
    End Function

    Public Function CheckUpdate() As String
        Return CheckForUpdate()
    End Function

    Public Function PerformUpdate() As String
        Return PerformTheUpdate()
    End Function

    ''' <summary>
    ''' Offers an update only when UpdateURL is set, and the version check can only withdraw that
    ''' offer. If version.txt is missing locally, the server is not asked and the update is offered.
    ''' </summary>
    Private Function CheckForUpdate() As String
        Dim bUpdate As Boolean
        Try
            bUpdate = String.IsNullOrEmpty(UpdateURL) = False

            Dim strFilename As String = Helper.AbsolutePath("version.txt")
            Dim strServer As String = UpdateURL & "version.txt"
            If bUpdate And System.IO.File.Exists(strFilename) Then
                Dim strLocal As String = System.IO.File.ReadAllText(strFilename)
                Dim clWeb As New System.Net.WebClient()
                ' Uses the system proxy and authenticates to it with the logged-on user's
                ' credentials.
                clWeb.Proxy = System.Net.WebProxy.GetDefaultProxy()
                If clWeb.Proxy IsNot Nothing Then
                    clWeb.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials()
                End If
                Dim strServerValue As String = clWeb.DownloadString(strServer)
                ' Both version files must hold an integer, with surrounding whitespace allowed;
                ' anything else throws and ends as no update.
                Dim iLocal As Integer = Integer.Parse(strLocal)
                Dim iServer As Integer = Integer.Parse(strServerValue)
                ' The offer stands only if the local version is at most MinVersion and below the
                ' server's. With MinVersion 5 and server 6, local 4 or 5 keeps it, while local 6
                ' withdraws it.
                If (iLocal > MinVersion) OrElse (iLocal >= iServer) Then
                    bUpdate = False
                End If
            End If
            If bUpdate Then
                btnUpdate.Visible = True
                lblInfo.Visible = True
                ' Enlarges the control so the update button and label show in the host page.
                Me.Height = 40
                Me.Width = 1000
            End If
        Catch ex As Exception
            ' Any network or parse failure is logged and treated as no update, so script gets an
            ' empty string.
            Helper.Log(ex.ToString)
            bUpdate = False
        End Try

        If bUpdate Then
            Return "update"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Returns 0 when the viewer was created, 1 when loading or creation failed, and -1 when a
    ''' viewer is already loaded. WadoURL should be set before this call.
    ''' </summary>
    Public Function LoadAssembly() As Integer
        Dim iResult As Integer = 0
        If objInstance Is Nothing Then
            Try
                Dim strPath As String

                strPath = System.Reflection.Assembly.GetExecutingAssembly().Location

                strPath = System.IO.Path.GetDirectoryName(strPath)

                strPath = System.IO.Path.Combine(strPath, "ImageProWebViewer.dll")

                ' LoadFrom takes the viewer from the control's own folder, the same folder that
                ' PerformTheUpdate writes into.
                objAssembly = Reflection.Assembly.LoadFrom(strPath)

                ' True makes the type name match without regard to case; an unknown type yields
                ' Nothing, not an exception.
                objInstance = objAssembly.CreateInstance("ImageProWebViewer.Programm", True)
                If objInstance Is Nothing Then
                    iResult = 1
                Else
                    ' Gives the viewer a delegate back into this control, and the viewer raises
                    ' its events through it.
                    objInstance.SetImageProEvent(New EventHandler(AddressOf HandleImageProEvent))

                End If
                ' Also runs when creation failed; SetSettingValue then does nothing.
                SetSettingValue("WadoURL", strWadoUrl)

            Catch ex As Exception
                Helper.LogError(ex.ToString)
                iResult = 1

            End Try

        Else
            iResult = -1
        End If

        Return iResult
    End Function


    ''' <summary>
    ''' iParam must be a boxed Integer or the cast throws. Event 1 means the viewer closed, so the
    ''' reference is dropped: later commands are ignored and LoadAssembly can create a new instance.
    ''' </summary>
    Private Sub HandleImageProEvent(ByVal iParam As Object, ByVal e As EventArgs)
        Helper.Log("HandleImageproEvent start")
        Dim iEventID As Integer = CType(iParam, Integer)
        Select Case iEventID
            Case 1
                objInstance = Nothing
                Helper.Log(" HandleImageProEvent 1 schließen")
        End Select


        ' Script gets e.ToString, which is the message for StringEventArgs but the type name for a
        ' plain EventArgs.
        RaiseEvent HandleEvent(iEventID, e.ToString)
    End Sub
    ''' <summary>
    ''' Sends update status to script as event 0, reusing the viewer event path.
    ''' </summary>
    Private Sub HandleLogEvent(ByVal strLog As String)
        Dim param As New StringEventArgs(strLog)
        HandleImageProEvent(0, param)
    End Sub
    ''' <summary>
    ''' Sends command 2 to the viewer before dropping the reference. If that call throws, the error
    ''' is logged and the reference is kept.
    ''' </summary>
    Public Function UnloadAssembly() As Integer
        Helper.Log("UnloadAssembly start")
        If objInstance Is Nothing = False Then
            Try
                ExecuteCommand(2, "")
                objInstance = Nothing

            Catch ex As Exception
                Helper.LogError("UnloadAssembly ERROR: " + ex.ToString)
            End Try
        End If

    End Function
    Public Property WadoURL() As String
        Get
            Return strWadoUrl
        End Get
        Set(ByVal Value As String)
            strWadoUrl = Value
        End Set
    End Property
    Public Property UpdateURL() As String
        Get
            Return strUpdateURL
        End Get
        Set(ByVal Value As String)
            strUpdateURL = Value
        End Set
    End Property
    Public Property MinVersion() As Integer
        Get
            Return iMinVersion
        End Get
        Set(ByVal Value As Integer)
            iMinVersion = Value
        End Set
    End Property
#Region " Component registration "

    ' This function is used by the Class process to register or unregister our class 
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub RegisterClass(ByVal key As String)

        ' Called at COM registration with the class key, such as HKEY_CLASSES_ROOT\CLSID\{guid}.
        ' Any failure inside is swallowed, so no error leaves this method.
        Try
            System.IO.File.AppendAllText("c:\activexlog.log", "installing at " + Date.Now.ToString + Environment.NewLine)

            ' Register in the Component Categories
            Dim regkeyCat As Microsoft.Win32.RegistryKey
            Dim regkeyCLSID As Microsoft.Win32.RegistryKey
            Dim regkey As Microsoft.Win32.RegistryKey
            Dim InprocServer32 As Microsoft.Win32.RegistryKey

            Dim strKey As New System.Text.StringBuilder(key)
            ' Strips the root name so the rest of the key can be opened relative to ClassesRoot.
            strKey.Replace("HKEY_CLASSES_ROOT\", "")
            regkeyCLSID = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strKey.ToString, True)

            ' Control registration
            regkey = regkeyCLSID.CreateSubKey("Control")
            regkey.Close()

            ' Component Category
            regkeyCat = regkeyCLSID.CreateSubKey("Implemented Categories")
            regkeyCat.CreateSubKey("{7DD95801-9882-11CF-9FA9-00AA006C42C4}").Close() ' Registers this Class into the CATID_Control category
            regkeyCat.CreateSubKey("{7DD95802-9882-11CF-9FA9-00AA006C42C4}").Close() ' Register this Class into the CATID_PersistsToPropertyBag category
            regkeyCat.Close()

            InprocServer32 = regkeyCLSID.OpenSubKey("InprocServer32", True)
            ' CodeBase lets the runtime find this assembly by its file location when it is not in
            ' the global assembly cache.
            InprocServer32.SetValue("CodeBase", System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
            InprocServer32.Close()

            regkeyCLSID.Close()
        Catch e As Exception
        End Try

    End Sub

    ' This function is used by the Class process to register or unregister our class.
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub UnRegisterClass(ByVal key As String)

        ' Removes only the Control key and the CodeBase value; the False arguments stop a missing
        ' key or value from throwing. Implemented Categories stays in place.
        Try
            Dim regkeyCLSID As Microsoft.Win32.RegistryKey
            Dim strKey As New System.Text.StringBuilder(key)
            strKey.Replace("HKEY_CLASSES_ROOT\", "")

            regkeyCLSID = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(strKey.ToString, True)
            regkeyCLSID.DeleteSubKey("Control", False)
            Dim InprocServer32 As Microsoft.Win32.RegistryKey = regkeyCLSID.OpenSubKey("InprocServer32", True)
            InprocServer32.DeleteValue("CodeBase", False)
            InprocServer32.Close()
            regkeyCLSID.Close()
        Catch e As Exception
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Returns an empty string on success and ERROR on failure. Each line of update.txt has the
    ''' form file;url, and any further fields are ignored.
    ''' </summary>
    Private Function PerformTheUpdate() As String
        Dim bOK As Boolean = True
        Try

            Helper.Log("werde updateliste runterladen")
            lblInfo.Visible = False
            barProgress.Value = 0
            barProgress.Visible = True
            Dim clWeb As New System.Net.WebClient()
            clWeb.Proxy = System.Net.WebProxy.GetDefaultProxy()
            If clWeb.Proxy IsNot Nothing Then
                clWeb.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials()
            End If
            Dim strList As String = clWeb.DownloadString(UpdateURL & "update.txt")
            Helper.Log("updateliste: " + strList)
            ' Splitting on CR and LF separately, with empty entries removed, accepts both Windows
            ' and Unix line endings.
            Dim arrFiles() As String = strList.Split(System.Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            Dim listFilesToRemove As New List(Of String)
            Dim listNewFiles As New List(Of String)
            Dim bDo As Boolean = True
            For i As Integer = 0 To arrFiles.Length - 1
                Try
                    Dim strElement As String = arrFiles(i)
                    Helper.Log("versuche jetzt file " + strElement)
                    Dim arrElement() As String = strElement.Split(";"c)
                    If arrElement.Length >= 2 Then
                        Dim strFilename As String = arrElement(0)
                        Dim strUrlname As String = arrElement(1)
                        ' A URL starting with http, in any case, is used as given; anything else
                        ' is taken relative to UpdateURL.
                        If strUrlname.ToLower.StartsWith("http") Then

                        Else
                            strUrlname = UpdateURL + strUrlname
                        End If
                        Helper.Log("Download File " + strFilename + " von " + strUrlname)
                        Dim strLocalName As String = Helper.AbsolutePath(strFilename)
                        ' Every file of the update stays in the control's own folder.
                        If Not System.IO.Path.GetFullPath(strLocalName).StartsWith(Helper.AbsolutePath("") & System.IO.Path.DirectorySeparatorChar, StringComparison.Ordinal) Then
                            Throw New System.IO.IOException("Datei außerhalb des Programmordners: " & strFilename)
                        End If
                        Dim fiFile As New System.IO.FileInfo(strLocalName)
                        If fiFile.Exists Then
                            ' Read-only is cleared so that File.Delete can later remove the
                            ' backup.
                            If fiFile.IsReadOnly Then
                                fiFile.IsReadOnly = False
                            End If
                            ' The old file is renamed to .bup rather than overwritten, so it can
                            ' be restored if a later line fails.
                            fiFile.MoveTo(strLocalName & ".bup")
                            listFilesToRemove.Add(strLocalName & ".bup")
                        End If
                        clWeb.DownloadFile(strUrlname, strLocalName)
                        listNewFiles.Add(strLocalName)
                    Else
                        Helper.Log("DAS File hat ungültiges Format: " & strElement)
                    End If
                Catch ex As Exception
                    Helper.LogError(ex.ToString)
                    HandleLogEvent("Fehler beim Updaten (" + arrFiles(i) + "): " + ex.ToString)
                    bOK = False
                    ' The first failing line stops the loop, and the files handled so far are
                    ' rolled back below.
                    Exit For
                End Try
                ' Progress scales by lines done: with Maximum 100 and three lines it reads 33, 66,
                ' then 100.
                barProgress.Value = (barProgress.Maximum * (i + 1)) \ arrFiles.Length
            Next

            If bOK Then
                For Each delFile As String In listFilesToRemove
                    System.IO.File.Delete(delFile)
                Next
                lblInfo.Visible = False
                btnUpdate.Visible = False
                barProgress.Visible = False
                ' Collapses the control again once the update has finished.
                Me.Height = 0
                HandleLogEvent("Update erfolgreich durchgeführt")
            Else
                For Each delFile As String In listNewFiles
                    System.IO.File.Delete(delFile)
                Next
                For Each delFile As String In listFilesToRemove
                    ' Removing the last four characters strips .bup and returns each backup to its
                    ' original name.
                    System.IO.File.Move(delFile, delFile.Remove(delFile.Length - 4))
                Next
                lblInfo.Visible = True
                lblInfo.Text = "Das Update ist fehlgeschlagen. Versuchen Sie es bitte später nocheinmal oder deinstallieren und installieren Sie das ImageProWebViewerActiveX neu."
                btnUpdate.Visible = False
                barProgress.Visible = False
                HandleLogEvent("Update nicht erfolgreich")
            End If


        Catch ex As Exception
            ' Failures outside the per-line loop, such as not reaching update.txt, end here and
            ' skip the rollback and UI reset above.
            Helper.LogError(ex.ToString)
            bOK = False
        End Try
        If bOK Then
            Return ""
        Else
            Return "ERROR"
        End If

    End Function


    Private Sub myControl_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleDestroyed
        ' Sends the viewer its close command when the host destroys the control's window.
        UnloadAssembly()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        PerformTheUpdate()
    End Sub


End Class
End Namespace
