''' <summary>
''' Carries one string in an EventArgs slot. ToString returns that string, which is how myControl
''' passes log and status text to script.
''' </summary>
Public Class StringEventArgs
    Inherits EventArgs

    Private strContent As String
    Public Property Content() As String
        Get
            Return strContent
        End Get
        Set(ByVal value As String)
            strContent = value
        End Set
    End Property
    Sub New(ByVal ContentParam As String)
        strContent = ContentParam
    End Sub

    Overrides Function ToString() As String
        Return strContent
    End Function
End Class
