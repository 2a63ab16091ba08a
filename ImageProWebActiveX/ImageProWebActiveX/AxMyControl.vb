' Declares the members that script sees on the control as a dispatch-only (IDispatch) interface.
' myControl names it as its COM source interface, so script hosts bind its events by name at run
' time and do not need a fixed vtable layout.
Namespace ImageProWebActiveX
<System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface AxMyControl
    Sub ExecuteCommand(ByVal CommandID As Integer, ByVal CommandParam As String)
    Function ExecuteFunction(ByVal CommandID As Integer, ByVal CommandParam As String) As String
    ' The control's event reaches script clients through the method of the same name.
    Sub HandleEvent(ByVal EventID As Integer, ByVal EventParam As String)
    Property WadoURL() As String
    Property UpdateURL() As String
    Property MinVersion() As Integer
    Function LoadAssembly() As Integer
    Function UnloadAssembly() As Integer
    Sub SetSettingValue(ByVal strKey As String, ByVal strValue As String)
    Function CheckUpdate() As String
    Function PerformUpdate() As String
    Function Available(ByVal iInput As Integer) As Integer
End Interface
End Namespace
