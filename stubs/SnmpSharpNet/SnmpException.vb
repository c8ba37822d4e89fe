' Stand-in for the SnmpSharpNet library: the one exception type that its calls throw.

Public Class SnmpException
    Inherits Exception

    Friend Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
