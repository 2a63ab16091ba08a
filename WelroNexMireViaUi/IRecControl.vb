' Exposes properties and methods to COM clients through IDispatch, each bound to a fixed DispId.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

<ComVisible(True)> _
<Guid("67953834-CDEB-457a-B072-53FC8CD1100E")> _
<System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface IRecControl

    <DispId(0)> Property Hallo() As String

    <DispId(2)> Sub SayHallo()
    ''' <summary>
    ''' DispIds, not declaration order, identify members to late-bound callers, so renumbering one
    ''' would break existing clients.
    ''' </summary>
    <DispId(1)> Sub EventDictateDone()

    <DispId(3)> Property WebServiceURL() As String

    <DispId(4)> Property UserID() As String

    <DispId(5)> Sub Init(ByVal patid As Int32, ByVal diaid As Int32)

    <DispId(6)> Sub EventRecordingStart()

    <DispId(7)> Sub EventRecordingStop()

    <DispId(8)> Sub WindowClose()

    <DispId(9)> Property StartHidden() As Int32

    <DispId(10)> Sub EventLog()

    <DispId(11)> Property LogText() As String

End Interface
