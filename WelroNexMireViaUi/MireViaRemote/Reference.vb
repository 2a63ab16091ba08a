' A SOAP web service client that sends dictation requests and temporary-file transfers to a remote
' endpoint, with each operation callable either blocking or asynchronously. `XrDictateRemote`
' takes its endpoint from application settings and switches default Windows credentials on only
' for a localhost endpoint on a high port, remembering whether the caller set them. Every
' operation packs its arguments into an object array for `Invoke` or `InvokeAsync` and reads the
' reply from the returned array, with the return value at index 0 and any `ByRef` outputs after
' it. Asynchronous calls finish in a private callback that wraps the results in a typed event-args
' object and raises the matching `Completed` event.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MireViaRemote
    
    ''' <summary>
    ''' Proxy for the dictation service; the binding attribute ties it to the SOAP binding name and
    ''' namespace that the service contract declares, so changing them breaks message matching on
    ''' the server.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="XrDictateRemoteSoap", [Namespace]:="http://tempuri.org/XRWebRemote/XRDictateRemote")>  _
    Public Class XrDictateRemote
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion callbacks, one per operation, each created the first time its async
        ''' method runs and reused for every later call of that operation.
        ''' </summary>
        Private DictateStateDescriptionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private HasDictateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDictateTmpFilenameOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDictateReadTmpFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDictateCloseTmpFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetDictateTmpFileNameOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetDictateWriteTmpFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetDictateCloseTmpFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen a credential setting (or the endpoint is not local);
        ''' while False, moving the URL off localhost turns default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Loads the endpoint from settings and decides the credential default from it, so a new
        ''' instance is ready to call without further setup.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowing Url property; the previous base URL is still unset
            ' here, so the setter's credential reset cannot fire.
            Me.Url = My.MySettings.Default.Recorder_MireViaRemote_XrDictateRemote
            ' For example, a localhost endpoint on port 8080 passes, while the same host on port
            ' 80 or any other host does not.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the line above, because the shadowing UseDefaultCredentials setter
                ' marks the choice as explicit and this resets it to "automatic".
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that repointing the proxy can also undo credentials that were
        ''' only switched on because the old endpoint was local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold: the old URL is local, the credentials were set
                ' automatically, and the new URL is not local; e.g. moving from localhost:8080 to
                ' a remote host clears them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so that the flag stays False and this
                    ' change is not counted as a caller's choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is recorded as explicit and
        ''' survives later URL changes.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised after the matching async method completes, success or failure; handlers read the
        ''' outcome from the typed event args.
        ''' </summary>
        Public Event DictateStateDescriptionCompleted As DictateStateDescriptionCompletedEventHandler
        
        Public Event HasDictateCompleted As HasDictateCompletedEventHandler
        
        Public Event GetDictateTmpFilenameCompleted As GetDictateTmpFilenameCompletedEventHandler
        
        Public Event GetDictateReadTmpFileCompleted As GetDictateReadTmpFileCompletedEventHandler
        
        Public Event GetDictateCloseTmpFileCompleted As GetDictateCloseTmpFileCompletedEventHandler
        
        Public Event SetDictateTmpFileNameCompleted As SetDictateTmpFileNameCompletedEventHandler
        
        Public Event SetDictateWriteTmpFileCompleted As SetDictateWriteTmpFileCompletedEventHandler
        
        Public Event SetDictateCloseTmpFileCompleted As SetDictateCloseTmpFileCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the parameters are sent as child elements of one wrapper
        ''' element named after the operation, in the order of the argument array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/DictateStateDescription", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DictateStateDescription(ByVal iDiaid As Integer, ByVal iUserid As Integer) As String
            ' The argument array order must match the parameter order the attribute maps, since
            ' the serializer pairs them by position.
            Dim results() As Object = Me.Invoke("DictateStateDescription", New Object() {iDiaid, iUserid})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload with no user state; passing Nothing means the call cannot be told
        ''' apart by userState in the completed event or in CancelAsync.
        ''' </summary>
        Public Overloads Sub DictateStateDescriptionAsync(ByVal iDiaid As Integer, ByVal iUserid As Integer)
            Me.DictateStateDescriptionAsync(iDiaid, iUserid, Nothing)
        End Sub
        
        Public Overloads Sub DictateStateDescriptionAsync(ByVal iDiaid As Integer, ByVal iUserid As Integer, ByVal userState As Object)
            ' Builds the delegate once and keeps it in the field, so repeated async calls do not
            ' allocate a new callback each time.
            If (Me.DictateStateDescriptionOperationCompleted Is Nothing) Then
                Me.DictateStateDescriptionOperationCompleted = AddressOf Me.OnDictateStateDescriptionOperationCompleted
            End If
            ' Returns at once; the reply later reaches OnDictateStateDescriptionOperationCompleted
            ' through the cached callback, with userState handed back unchanged.
            Me.InvokeAsync("DictateStateDescription", New Object() {iDiaid, iUserid}, Me.DictateStateDescriptionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback for the async call; arg is the framework's InvokeCompletedEventArgs
        ''' carrying the result array, any error, the cancel flag and userState.
        ''' </summary>
        Private Sub OnDictateStateDescriptionOperationCompleted(ByVal arg As Object)
            ' Tests the hidden backing delegate of the event, so no event-args object is built
            ' when nobody has subscribed.
            If (Not (Me.DictateStateDescriptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here; they travel in the event args and
                ' surface only when a handler reads Result.
                RaiseEvent DictateStateDescriptionCompleted(Me, New DictateStateDescriptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/HasDictate", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HasDictate(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer) As Boolean
            ' Three integers go out and a single Boolean comes back at index 0 of the reply array.
            Dim results() As Object = Me.Invoke("HasDictate", New Object() {patid, diaid, userid})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub HasDictateAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer)
            Me.HasDictateAsync(patid, diaid, userid, Nothing)
        End Sub
        
        Public Overloads Sub HasDictateAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal userState As Object)
            If (Me.HasDictateOperationCompleted Is Nothing) Then
                Me.HasDictateOperationCompleted = AddressOf Me.OnHasDictateOperationCompleted
            End If
            ' Same pattern as the other async methods: one cached callback, and the outcome
            ' arrives in HasDictateCompleted.
            Me.InvokeAsync("HasDictate", New Object() {patid, diaid, userid}, Me.HasDictateOperationCompleted, userState)
        End Sub
        
        Private Sub OnHasDictateOperationCompleted(ByVal arg As Object)
            If (Not (Me.HasDictateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HasDictateCompleted(Me, New HasDictateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Besides the returned string, four values come back through ByRef parameters; their
        ''' incoming values are also sent in the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/GetDictateTmpFilename", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDictateTmpFilename(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByRef iSize As Long, ByRef iSampleRate As Integer, ByRef iBits As Integer, ByRef iChannels As Integer) As String
            ' The current ByRef values are sent as well, so whatever the caller passes in goes out
            ' in the request before being replaced.
            Dim results() As Object = Me.Invoke("GetDictateTmpFilename", New Object() {patid, diaid, userid, iSize, iSampleRate, iBits, iChannels})
            ' The reply array holds the return value at index 0 and the ByRef outputs at 1 to 4 in
            ' parameter order; these assignments overwrite the caller's variables.
            iSize = CType(results(1),Long)
            iSampleRate = CType(results(2),Integer)
            iBits = CType(results(3),Integer)
            iChannels = CType(results(4),Integer)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The async form takes the four values ByVal, since it returns before the reply exists;
        ''' the outputs are read from the event args properties instead.
        ''' </summary>
        Public Overloads Sub GetDictateTmpFilenameAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal iSize As Long, ByVal iSampleRate As Integer, ByVal iBits As Integer, ByVal iChannels As Integer)
            Me.GetDictateTmpFilenameAsync(patid, diaid, userid, iSize, iSampleRate, iBits, iChannels, Nothing)
        End Sub
        
        Public Overloads Sub GetDictateTmpFilenameAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal iSize As Long, ByVal iSampleRate As Integer, ByVal iBits As Integer, ByVal iChannels As Integer, ByVal userState As Object)
            If (Me.GetDictateTmpFilenameOperationCompleted Is Nothing) Then
                Me.GetDictateTmpFilenameOperationCompleted = AddressOf Me.OnGetDictateTmpFilenameOperationCompleted
            End If
            ' All seven values are sent; the outputs arrive later through
            ' GetDictateTmpFilenameCompletedEventArgs at the same indexes as in the blocking call.
            Me.InvokeAsync("GetDictateTmpFilename", New Object() {patid, diaid, userid, iSize, iSampleRate, iBits, iChannels}, Me.GetDictateTmpFilenameOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDictateTmpFilenameOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDictateTmpFilenameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDictateTmpFilenameCompleted(Me, New GetDictateTmpFilenameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The byte array return is serialized as base64 text in the XML reply, which adds about
        ''' one third to its size on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/GetDictateReadTmpFile", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDictateReadTmpFile(ByVal strFilename As String, ByVal iOffset As Long, ByVal iCount As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Reads are addressed by file name, a 64-bit offset and a count, so a caller that
            ' reads in pieces advances iOffset by each chunk length, e.g. 0, 4096, 8192.
            Dim results() As Object = Me.Invoke("GetDictateReadTmpFile", New Object() {strFilename, iOffset, iCount})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetDictateReadTmpFileAsync(ByVal strFilename As String, ByVal iOffset As Long, ByVal iCount As Integer)
            Me.GetDictateReadTmpFileAsync(strFilename, iOffset, iCount, Nothing)
        End Sub
        
        Public Overloads Sub GetDictateReadTmpFileAsync(ByVal strFilename As String, ByVal iOffset As Long, ByVal iCount As Integer, ByVal userState As Object)
            If (Me.GetDictateReadTmpFileOperationCompleted Is Nothing) Then
                Me.GetDictateReadTmpFileOperationCompleted = AddressOf Me.OnGetDictateReadTmpFileOperationCompleted
            End If
            ' The byte array arrives later as GetDictateReadTmpFileCompletedEventArgs.Result.
            Me.InvokeAsync("GetDictateReadTmpFile", New Object() {strFilename, iOffset, iCount}, Me.GetDictateReadTmpFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDictateReadTmpFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDictateReadTmpFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDictateReadTmpFileCompleted(Me, New GetDictateReadTmpFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/GetDictateCloseTmpFile", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDictateCloseTmpFile(ByVal strFilename As String) As Boolean
            ' Only the file name is sent; the Boolean reply is the sole result.
            Dim results() As Object = Me.Invoke("GetDictateCloseTmpFile", New Object() {strFilename})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetDictateCloseTmpFileAsync(ByVal strFilename As String)
            Me.GetDictateCloseTmpFileAsync(strFilename, Nothing)
        End Sub
        
        Public Overloads Sub GetDictateCloseTmpFileAsync(ByVal strFilename As String, ByVal userState As Object)
            If (Me.GetDictateCloseTmpFileOperationCompleted Is Nothing) Then
                Me.GetDictateCloseTmpFileOperationCompleted = AddressOf Me.OnGetDictateCloseTmpFileOperationCompleted
            End If
            ' The outcome arrives through GetDictateCloseTmpFileCompleted; its event args type is
            ' what the handler receives.
            Me.InvokeAsync("GetDictateCloseTmpFile", New Object() {strFilename}, Me.GetDictateCloseTmpFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDictateCloseTmpFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDictateCloseTmpFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDictateCloseTmpFileCompleted(Me, New GetDictateCloseTmpFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no parameters and returns one string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/SetDictateTmpFileName", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDictateTmpFileName() As String
            ' New Object(-1) {} is an empty array in VB, so the request carries no parameter
            ' elements at all.
            Dim results() As Object = Me.Invoke("SetDictateTmpFileName", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SetDictateTmpFileNameAsync()
            Me.SetDictateTmpFileNameAsync(Nothing)
        End Sub
        
        Public Overloads Sub SetDictateTmpFileNameAsync(ByVal userState As Object)
            If (Me.SetDictateTmpFileNameOperationCompleted Is Nothing) Then
                Me.SetDictateTmpFileNameOperationCompleted = AddressOf Me.OnSetDictateTmpFileNameOperationCompleted
            End If
            ' Uses the same empty argument array as the blocking call; the string comes back in
            ' the completed event.
            Me.InvokeAsync("SetDictateTmpFileName", New Object(-1) {}, Me.SetDictateTmpFileNameOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetDictateTmpFileNameOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetDictateTmpFileNameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetDictateTmpFileNameCompleted(Me, New SetDictateTmpFileNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' arrData is sent as base64 text inside the request; iOffset is a Long, so offsets beyond
        ''' 2 GB can be expressed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/SetDictateWriteTmpFile", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDictateWriteTmpFile(ByVal strFilename As String, ByVal iOffset As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal arrData() As Byte) As Boolean
            ' A caller that sends a file in pieces passes each chunk with the running offset, e.g.
            ' a 4096-byte chunk at 0 and the next at 4096.
            Dim results() As Object = Me.Invoke("SetDictateWriteTmpFile", New Object() {strFilename, iOffset, arrData})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetDictateWriteTmpFileAsync(ByVal strFilename As String, ByVal iOffset As Long, ByVal arrData() As Byte)
            Me.SetDictateWriteTmpFileAsync(strFilename, iOffset, arrData, Nothing)
        End Sub
        
        Public Overloads Sub SetDictateWriteTmpFileAsync(ByVal strFilename As String, ByVal iOffset As Long, ByVal arrData() As Byte, ByVal userState As Object)
            If (Me.SetDictateWriteTmpFileOperationCompleted Is Nothing) Then
                Me.SetDictateWriteTmpFileOperationCompleted = AddressOf Me.OnSetDictateWriteTmpFileOperationCompleted
            End If
            ' The byte array is put into the request when it is sent, so the caller should leave
            ' it unchanged until the completed event fires.
            Me.InvokeAsync("SetDictateWriteTmpFile", New Object() {strFilename, iOffset, arrData}, Me.SetDictateWriteTmpFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetDictateWriteTmpFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetDictateWriteTmpFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetDictateWriteTmpFileCompleted(Me, New SetDictateWriteTmpFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends eight values, the file name among them, and gets back a single Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/XRWebRemote/XRDictateRemote/SetDictateCloseTmpFile", RequestNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", ResponseNamespace:="http://tempuri.org/XRWebRemote/XRDictateRemote", Use:=System.Web.Services.[Description].SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDictateCloseTmpFile(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal iState As Integer, ByVal strFilename As String, ByVal iSampleRate As Integer, ByVal iBits As Integer, ByVal iChannels As Integer) As Boolean
            ' The order here must match the operation's parameter order; swapping two Integer
            ' arguments would still compile but send the values under the wrong element names.
            Dim results() As Object = Me.Invoke("SetDictateCloseTmpFile", New Object() {patid, diaid, userid, iState, strFilename, iSampleRate, iBits, iChannels})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetDictateCloseTmpFileAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal iState As Integer, ByVal strFilename As String, ByVal iSampleRate As Integer, ByVal iBits As Integer, ByVal iChannels As Integer)
            Me.SetDictateCloseTmpFileAsync(patid, diaid, userid, iState, strFilename, iSampleRate, iBits, iChannels, Nothing)
        End Sub
        
        Public Overloads Sub SetDictateCloseTmpFileAsync(ByVal patid As Integer, ByVal diaid As Integer, ByVal userid As Integer, ByVal iState As Integer, ByVal strFilename As String, ByVal iSampleRate As Integer, ByVal iBits As Integer, ByVal iChannels As Integer, ByVal userState As Object)
            If (Me.SetDictateCloseTmpFileOperationCompleted Is Nothing) Then
                Me.SetDictateCloseTmpFileOperationCompleted = AddressOf Me.OnSetDictateCloseTmpFileOperationCompleted
            End If
            ' The Boolean result arrives in SetDictateCloseTmpFileCompleted.
            Me.InvokeAsync("SetDictateCloseTmpFile", New Object() {patid, diaid, userid, iState, strFilename, iSampleRate, iBits, iChannels}, Me.SetDictateCloseTmpFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetDictateCloseTmpFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetDictateCloseTmpFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetDictateCloseTmpFileCompleted(Me, New SetDictateCloseTmpFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call started with this userState; its completed event then
        ''' reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credential default: host "localhost"
        ''' in any letter case and a port of 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local, so the constructor and setter can call this
            ' before any URL is set.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, so such a value
            ' assigned to Url fails here before being stored.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Uri.Port gives the scheme's default when none is written, so "localhost" over plain
            ' HTTP yields 80 and is treated as not local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Typed result of an async DictateStateDescription call; it keeps the raw reply array and
    ''' exposes the string at index 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DictateStateDescriptionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Reply array from InvokeCompletedEventArgs; it may hold no usable values when the call
        ''' failed or was cancelled.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so the index below is only read for
                ' a successful reply.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is the operation's return value, matching the blocking
                ' DictateStateDescription.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result of an async HasDictate call; Result gives the Boolean at index 0 after the
    ''' error and cancel check.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HasDictateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' CType unboxes the Boolean that the deserializer stored in the reply array.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result of an async GetDictateTmpFilename call, exposing the returned string and the
    ''' four output values the blocking method writes to its ByRef parameters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDictateTmpFilenameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        ''' <summary>
        ''' Each property checks for error or cancellation on its own, so reading any one of them
        ''' from a failed call throws.
        ''' </summary>
        Public ReadOnly Property iSize() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Indexes 1 to 4 follow the ByRef parameter order of the blocking method: size,
                ' sample rate, bits, channels.
                Return CType(Me.results(1),Long)
            End Get
        End Property
        
        Public ReadOnly Property iSampleRate() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),Integer)
            End Get
        End Property
        
        Public ReadOnly Property iBits() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),Integer)
            End Get
        End Property
        
        Public ReadOnly Property iChannels() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(4),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result of an async GetDictateReadTmpFile call, holding the decoded bytes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDictateReadTmpFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' The array is handed out as stored in the reply array, so every read of Result
                ' returns that same array instance.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
End Namespace
