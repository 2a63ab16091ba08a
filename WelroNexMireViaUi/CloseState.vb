''' <summary>
''' Close outcomes; Idle has no initializer, so it takes the value 3.
''' </summary>
Public Enum CloseState As Integer
    Cancel = 0
    Ready = 1
    ContinueLater = 2
    Idle
End Enum
